Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Constants"
    Private Const MaxGasSensorCount As Integer = 6

    Private Const LNG_OK As Integer = 0
    Private Const SDM_NO_ERROR As Integer = 0
    Private Const SDM_NACK_ERROR As Integer = -5
    Private Const SDM_INCORRECT_FORMAT As Integer = -9

    Private Const cRead As String = "R"
    Private Const cWrite As String = "W"
    ' The reply payload starts at character 10, where MakeCmdStrAndSendCmdStr also checks for
    ' ACK/NAK.
    Private Const cResCmdData As Integer = 10
    Private Const cResCmdLength As Short = 10
    Private Const sEOT As String = ChrW(4)

    ''' <summary>
    ''' Control characters of the command frames.
    ''' </summary>
    Private NotInheritable Class g_ASCII
        Public Const EOT As String = ChrW(4)
        Public Const ACK As String = ChrW(6)
    End Class

    Private NotInheritable Class clsModel
        ''' <summary>
        ''' Type 0 sensors report on the ratio scale (value * FullScale / Ratio(0)).
        ''' </summary>
        Public Enum enmSensorType
            DOUBLE_RATIO = 0
        End Enum
    End Class

    ''' <summary>
    ''' The DN reply of an EC sensor is on the ratio scale like DOUBLE_RATIO.
    ''' </summary>
    Private Enum EnumSensorType
        EC = 0
    End Enum

    Private Enum EnumOnOff
        OFF = 0
        [ON] = 1
    End Enum

    ''' <summary>
    ''' Log_Head Types of the power header; CheckDuplicate looks it up as Types 7.
    ''' </summary>
    Private Enum MachineTypeEnums
        enumBioCALEPower = 7
    End Enum

    ''' <summary>
    ''' The gas byte of an alarm event is "p" (112) for the first gas, as on the GX models.
    ''' </summary>
    Private Enum EnumEPGasNo
        PGNO = 112
    End Enum
#End Region

#Region "Variables"
    ' Commands the detector answered with NAK: they are not sent again.
    Private NAK_AF As Boolean
    Private NAK_BN As Boolean
    Private NAK_G1 As Boolean
    Private NAK_LA As Boolean
    Private NAK_LB As Boolean
    Private NAK_LJ As Boolean
    Private NAK_UA As Boolean
    Private NAK_UI As Boolean
    Private NAK_UW As Boolean

    ' Replies too short for the command: the value read is not valid and is not written back.
    Private m_invalidFF As Boolean
    Private m_invalidFL As Boolean
    Private m_invalidG1 As Boolean
    Private m_invalidGN As Boolean
    Private m_invalidHE As Boolean
    Private m_invalidLA As Boolean
    Private m_invalidLB As Boolean
    Private m_invalidLI As Boolean
    Private m_invalidLJ As Boolean
    Private m_invalidLO As Boolean
    Private m_invalidLP As Boolean

    ' Alarm work area of the flash (pages of the last sector).
    Public AlarmWorkSectorSp As Long
    Public AlarmWorkSectorEp As Long
    Public AlarmWorkSectorESp As Long
    Public AlarmWorkSectorSz As Long
#End Region

End Class
