' Drives a GX-2012 gas detector through its cradle serial link with a text command protocol, and
' stores the replies in fields inherited from BaseDevice. The constructor fixes five sensors,
' sizes every per-sensor array and sets the flash memory map that the log readers rely on. Each
' Read, Write or Check method sets the timeout and calls MakeCmdStrAndSendCmdStr with a two-letter
' command and an R, W or C subcommand, then cuts fixed-width fields out of the reply from index
' 10. SendStrReceiveBin is the binary-reply variant and skips the header and checksum checks. All
' methods return 0 on success, a negative protocol code from the sender, or -9 on an exception.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Threading
Imports DockingE2.General
Imports DockingE2.BaseCommunication

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Sector Memory Size"
    ''' <summary>
    ''' Snapshot sector bounds are kept here rather than in BaseDevice and are set only by the
    ''' constructor: start &amp;H30000, end &amp;H3FF00, size &amp;H10000.
    ''' </summary>
    Protected SnapSectorSp As Long
    Protected SnapSectorEp As Long
    Protected SnapSectorSz As Long

#Region "GS CMD HC"
    'HcTable
#End Region
#End Region

#Region "GX2012"
    Protected m_ADValueAdd As StructureCommandResponse38
#End Region

#Region "Sector Interval"
    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' VB array declarations give the upper bound, so GasLists(5) holds six entries and
    ''' GasEvents(&amp;H800) holds 2049.
    ''' </summary>
    Private GasLists(5) As GasIntervalListDataType
    Private tmpGasLists(5) As GasIntervalListDataType
    Private GasEvents(&H800) As GasIntervalEventType
    Private TimeCount(5) As Long
    Private cntEvent As Integer
    Private curDate As Date
#End Region

#Region "Sector AlarmHead/AlarmTrend"
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long
#End Region

#Region "Sector AlarmData"
    ''' <summary>
    ''' Upper bounds again: 1025 alarm entries, and a history grid of 7 by 513.
    ''' </summary>
    Private GasDatas(&H400) As GasAlarmValuesType
    Private mDataCount As Long
    Private GasDataHist(6, &H200) As GasHistoryValuesType
#End Region

#Region "Sector Snapshot"
    Private GasDatasSnap(4) As SnapValuesType
#End Region

#Region "CMD Define"

#Region "CMD -> OB"
    Protected m_BumpReminder As StructureCommandResponse4 'OB
#End Region
#Region "CMD -> PD"
    Protected m_BumpPeriodCheckMethod As StructureCommandResponse4 'PD
#End Region
#Region "CMD -> SS"
    Protected m_STEL_TWAFunction As StructureCommandResponse4 'SS
#End Region
#Region "CMD -> AF"
    Protected m_AlarmFunction As StructureCommandResponse4 'AF
#End Region
#Region "CMD -> HT"
    'PCA
    Protected m_HcTableNo As StructureCommandResponse4 'HT
    ''' <summary>
    ''' Filled in by the constructor with five entries, each holding two-element Name, FullScale,
    ''' Digit, Unit and Ratio arrays.
    ''' </summary>
    Protected m_HcTable As StructureCommandResponse39 'HT
    Protected m_SPENo As StructureCommandResponse9 'HS
#End Region

#Region "CMD -> MP"
    Protected m_DispPeakBar As StructureCommandResponse4 'MP
#End Region
#Region "CMD -> PA"
    Protected m_ppmAuto As StructureCommandResponse4 'PA
#End Region
#Region "CMD -> CR"
    Protected m_Customize As StructureCommandResponse4 'CR
#End Region
#Region "CMD -> SY"
    Protected m_ShDryAir As StructureCommandResponse4 'SY
#End Region
#End Region


#Region "Device Properties"

    Private m_CalLimitChekALL As Short
    Private m_BumpLimitChekALL As Short
    Private m_PumpOffDisplay As Short
#End Region


    ''' <summary>
    ''' The order matters here: the three sensor counts are set first because every later ReDim
    ''' sizes from SensorCmdCount - 1 = 4, which gives five entries per sensor array.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_SensorCount = 5
        MyBase.m_SensorCmdCount = 5
        MyBase.m_SensorDataCount = 5
        MyBase.m_Model = "GX-2012"
        ReDim MyBase.m_Sensor(MyBase.m_SensorCmdCount - 1)
        ReDim MyBase.m_Point.Read.Point(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_unit.Read.Data(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_SensorType.Read.Type(((MyBase.SensorCmdCount - 1)))
        ' Some arrays use fixed bounds instead of the sensor count: Ratio and zero-calibration
        ' readings get 5 entries, name gets 9, AD channels 7, and the station and user ID lists
        ' 128 each, which matches the 0 To 127 loop in StationIDRead.
        ReDim MyBase.m_Ratio.Read.Data(4)
        ReDim MyBase.m_FullScale.Read.Data(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_name.Read.Data(8)
        ReDim MyBase.m_digit.Read.Data(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_ZeroCalibration.Read.SensorValue(4)
        ReDim MyBase.m_ZeroCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_ZeroCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_GasCalibration.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_GasCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_ZeroCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_BumpResult.Read.judge(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_BumpResult.Read.result(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_BumpResult.Read.test(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_BumpResult.Read.execDate(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_StationID.Read.List(127)
        ReDim MyBase.m_UserID.Read.List(127)

        ReDim MyBase.m_GasCombination.Read.Sensor(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_GasCombination.keep.Sensor(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_FirstAlarm.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_FirstAlarm.Write.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_SecondAlarm.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_SecondAlarm.Write.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_STELAlarm.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_STELAlarm.Write.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_TWAAlarm.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_TWAAlarm.Write.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_AutoCALDensity.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_AutoCALDensity.Write.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_NowDensityValue.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_KeepValue.Read.SensorValue(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_ADValue.Read.Ch(6)
        ReDim MyBase.m_GasCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_GasCalibration.Write.SensorIsOK(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastCalibration.Read.Before(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastCalibration.Read.After(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastCalibration.Read.CalDate(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastBump.Read.Before(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastBump.Read.After(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_LastBump.Read.CalDate(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_AllGasData.Read.GasName(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_AllGasData.Read.Unit(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_AllGasData.Read.FullScale(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_AllGasData.Read.Digit(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_ZeroSuppress.Data(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_AutoCALDensity.Write.SensorValue(((MyBase.SensorCmdCount - 1)))

        ReDim MyBase.m_ZeroFollower.Read.Sensor(((MyBase.SensorCmdCount - 1)))
        ReDim MyBase.m_ZeroFollower.keep.Sensor(((MyBase.SensorCmdCount - 1)))

        ' Five HC table entries, each with two slots per attribute.
        ReDim m_HcTable.Read(4)
        Dim cnt As Integer
        For cnt = 0 To m_HcTable.Read.Length - 1
            ReDim m_HcTable.Read(cnt).Name((1))
            ReDim m_HcTable.Read(cnt).FullScale((1))
            ReDim m_HcTable.Read(cnt).Digit((1))
            ReDim m_HcTable.Read(cnt).Unit((1))
            ReDim m_HcTable.Read(cnt).Ratio((1))
        Next

        MyBase.m_FlowError = 2000
        MyBase.m_BatteryErrorAlkali = 3380
        MyBase.m_BatteryErrorNiMH = 3440

        ' Flash map for the base class log readers, given as start address, end address and sector
        ' size. For example, the interval log covers &H40000 to &H4FF00 in 256-byte sectors.
        MyBase.IntervalSectorSp = &H40000
        MyBase.IntervalSectorEp = &H4FF00
        MyBase.IntervalSectorSz = &H100

        MyBase.CalibrationSectorSp = &H70000
        MyBase.CalibrationSectorEp = &H78000
        MyBase.CalibrationSectorSz = &H8000

        ' Alarm trend and alarm head share the same range, &H10000 to &H2B000 in &H3000 sectors,
        ' and differ only in record sizes and the trend gap.
        MyBase.AlarmTrendSectorSp = &H10000
        MyBase.AlarmTrendSectorEp = &H2B000
        MyBase.AlarmTrendSectorSz = &H3000
        MyBase.AlarmTrendSectorGap = &H180

        MyBase.AlarmHeadSectorSp = &H10000
        MyBase.AlarmHeadSectorEp = &H2B000
        MyBase.AlarmHeadSectorSz = &H3000

        MyBase.EventAlarmSectorSp = &H50000
        MyBase.EventAlarmSectorEp = &H58000
        MyBase.EventAlarmSectorSz = &H8000

        MyBase.EventTroubleSectorSp = &H60000
        MyBase.EventTroubleSectorEp = &H68000
        MyBase.EventTroubleSectorSz = &H8000

        SnapSectorSp = &H30000
        SnapSectorEp = &H3FF00
        SnapSectorSz = &H10000

        MyBase.PowerSectorSp = &H0
        MyBase.PowerSectorEp = &H8000
        MyBase.PowerSectorSz = &H8000

        MyBase.LG_POWER_SZ = &H100
        MyBase.LG_CALIBRATION_SZ = &H100
        MyBase.LG_ALARM_EVENT_SZ = &H100
        MyBase.LG_TROUBLE_EVENT_SZ = &H100
        MyBase.LG_SNAP_REC_SZ = &H100
        MyBase.LG_ALARM_TREND_SZ = &H4000
        MyBase.LG_ALARM_HEAD_SZ = &H100
        MyBase.LG_ALARM_DATA_SZ = &H10
        MyBase.LG_ALARM_RECORD = &H2D0


        ' Total flash size of &H80000 bytes (512 KiB) and the IrDA transfer block of &H200 bytes.
        MyBase.FLASH_SIZE = &H80000
        MyBase.IRDA_GETN = &H200


    End Sub
    ''' <summary>
    ''' Sends one framed text command and checks the reply, retrying up to g_Setting.MaxRetry times.
    ''' The frame is STX, "00", "02", cmd, ",", subcmd, ",", data, ETX, a two-character sum from
    ''' CalculateSum and then endStr. Results: 0 for OK, -1 for timeout (from Cradle.SendCommand),
    ''' -2 for a checksum mismatch, -3 when the status character at chkPos is NAK, -4 for a bad
    ''' header and -5 when it is SUB. retStr holds the reply from the last attempt.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 10) As Integer

        Dim HB As String = "00"
        Dim MB As String = "02"
        Dim cmdStr As String = ""
        Dim cntRetry As Integer
        Dim ret As Integer
        Dim result As Integer
        Dim errFlag As Integer
        Dim logMsg As String

        ' For cmd "SZ", subcmd "R" and empty data, the frame is STX "0002SZ,R," ETX, followed by
        ' the sum and endStr.
        cmdStr = Chr(&H2) & HB & MB & cmd & "," & subcmd & "," & data & Chr(&H3)
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        For cntRetry = 1 To g_Setting.MaxRetry

            If cntRetry > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & cntRetry & ") ]")
            End If
            retStr = ""
            ' SetPortSignal is raised only while the cradle exchange is in progress.
            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False
            If ret = -1 Then
                logMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, logMsg)
            End If
            If ret = 0 Then
                ' The first 8 characters of the reply (STX, "00", "02", the two-letter command and
                ' the comma) must echo the request, so a reply to some other command is marked -4.
                If retStr.Length < 10 Then ret = -4
                If retStr.Substring(0, 1) <> Chr(&H2) Then ret = -4
                If retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then ret = -4
            End If
            If ret = 0 Then
                If ChechSum(retStr) = False Then ret = -2
            End If
            If ret = 0 Then
                ' chkPos defaults to 10, which is the first character after "cmd,subcmd," for
                ' two-letter commands and one-letter subcommands.
                If retStr.Substring(chkPos, 1) = Chr(&H15) Then ret = -3
                If retStr.Substring(chkPos, 1) = Chr(&H1A) Then ret = -5
            End If
            If (cntRetry > 1) Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & cntRetry & ") -> " & ret & " ]")
            End If
            ' SUB (-5) also ends the retries at once and is returned as the result, so callers see
            ' it as a final answer rather than something to retry.
            If (ret = 0) Or (ret = -5) Then
                result = ret
                Exit For
            Else
                ' errFlag is set only for negative codes other than -1, that is, a protocol-level
                ' failure rather than a timeout.
                If (ret >= 0 OrElse ret = -1) Then
                    errFlag = 0
                Else
                    errFlag = 1
                End If
                ' Under Option Strict Off, True is -1, so 1 And True is nonzero. The NAK-data
                ' frame is therefore sent only for codes such as -2 (checksum). A timeout, NAK
                ' (-3) or header error (-4) resends the original frame.
                If ((errFlag And (ret <> -3)) And (ret <> -4)) Then
                    cmdStr = Chr(&H2) & HB & MB & cmd & "," & subcmd & "," & Chr(&H15) & Chr(&H3)
                    cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
                Else
                    cmdStr = Chr(&H2) & HB & MB & cmd & "," & subcmd & "," & data & Chr(&H3)
                    cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
                End If
            End If
        Next
        ' The loop counter only passes MaxRetry when no attempt hit Exit For, so this branch logs
        ' the last failure code and returns it.
        If cntRetry > g_Setting.MaxRetry Then
            logMsg = "Command " & cmd & " "
            Select Case ret
                Case -1
                    logMsg = logMsg & "Timeout error"
                Case -2
                    logMsg = logMsg & "Check sum error"
                Case -3
                    logMsg = logMsg & "Response error"
                Case -4
                    logMsg = logMsg & "Header error"
                Case Else
                    logMsg = logMsg & "COM error"
            End Select
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, logMsg)
            result = ret
        End If

        Return result

    End Function

    ''' <summary>
    ''' Binary-reply counterpart of MakeCmdStrAndSendCmdStr. It uses the same frame and retry count,
    ''' but reads bytelen bytes into retBin and trusts the return code of Cradle.SendCommand alone,
    ''' with no header, checksum or status check. Each retry resends the identical frame.
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, _
                                      ByVal data As String, ByVal endStr As String, _
                                      ByRef retBin As Byte(), ByVal bytelen As Integer) As Integer
        Dim HB As String = "00"
        Dim MB As String = "02"
        Dim cmdStr As String = ""
        Dim cntRetry As Integer
        Dim ret As Integer
        Dim result As Integer
        Dim logMsg As String

        cmdStr = Chr(&H2) & HB & MB & cmd & "," & subcmd & "," & data & Chr(&H3)
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        For cntRetry = 1 To g_Setting.MaxRetry

            If cntRetry > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & cntRetry & ") ]")
            End If
            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(cmdStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            If ret = -1 Then
                logMsg = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, logMsg)
            End If
            If (cntRetry > 1) Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & cntRetry & ") -> " & ret & " ]")
            End If
            If ret = 0 Then
                result = ret
                Exit For
            End If

            ' The rebuilt frame is identical to the first one.
            cmdStr = Chr(&H2) & HB & MB & cmd & "," & subcmd & "," & data & Chr(&H3)
            cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        Next
        If cntRetry > g_Setting.MaxRetry Then
            logMsg = "Command " & cmd & " "
            Select Case ret
                Case -1
                    logMsg = logMsg & "Timeout error"
                Case -2
                    logMsg = logMsg & "Check sum error"
                Case -3
                    logMsg = logMsg & "Response error"
                Case -4
                    logMsg = logMsg & "Header error"
                Case Else
                    logMsg = logMsg & "COM error"
            End Select
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, logMsg)
            result = ret
        End If
        Return result

    End Function

    ''' <summary>
    ''' Checks a reply's sum: body runs from the start up to and including ETX (InStr is 1-based, so
    ''' its result works as the length). The expected sum is the two characters before the final
    ''' character, which is the one-character terminator. For example, in a 20-character reply the
    ''' sum sits at indexes 17 and 18.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean

        Dim body As String
        Dim sum As String

        body = cmdStr.Substring(0, InStr(cmdStr, Chr(&H3)))
        sum = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(body) = sum Then
            Return True
        Else
            Return False
        End If

    End Function

#Region "TC,RC,PD"

    ''' <summary>
    ''' Reads the zero-calibration values (SZ R). Each sensor has an 8-character hex field at stride
    ''' 9 starting at index 10, so sensor 3 is read from indexes 28 to 35.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim cntSensor As Integer
        Dim data As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            cmdstr = "R"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

            If ret <> 0 Then
                Return ret
            End If

            For cntSensor = 1 To SensorCmdCount
                data = retStr.Substring(10 + (cntSensor - 1) * 9, 8).Trim
                ' "DDDDDDDD" marks a sensor with no value and is stored as -100.0, which keeps it
                ' apart from any real reading that Hex2Single would produce.
                If data = "DDDDDDDD" Then
                    m_ZeroCalibration.Read.SensorValue(cntSensor - 1) = -100.0F
                Else
                    m_ZeroCalibration.Read.SensorValue(cntSensor - 1) = Hex2Single(data)
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Triggers zero calibration (SZ W) with no data. Only the send result is checked, and the
    ''' per-sensor outcome is fetched later by ZeroCalibrationCheck.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            cmdstr = "W"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

            If ret <> 0 Then
                Return ret
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Fetches the per-sensor zero-calibration outcome (SZ C) as one character per sensor from
    ''' index 10, with no separators.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim cntSensor As Integer
        Dim data As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            cmdstr = "C"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

            If ret <> 0 Then
                Return ret
            End If

            For cntSensor = 1 To SensorCmdCount
                ' The stored value is inverted: the device's "1" becomes 0 and "0" becomes 1. Any
                ' other character leaves that sensor's previous entry unchanged.
                If retStr.Substring(10 + (cntSensor - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(cntSensor - 1) = 0
                ElseIf retStr.Substring(10 + (cntSensor - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(cntSensor - 1) = 1
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "GS  CMD"

    ''' <summary>
    ''' Reads the span-calibration values (S1 R) with the same 8-character hex, stride-9 layout as
    ''' the zero readings.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim cntSensor As Integer
        Dim data As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "S1"
            cmdstr = "R"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

            If ret <> 0 Then
                Return ret
            End If

            ' When ACK stands in the first data position, no values follow. The method still
            ' returns 0, and SensorValue keeps whatever it held before.
            If retStr.Substring(10, 1) <> Chr(&H6) Then
                For cntSensor = 1 To SensorCmdCount
                    data = retStr.Substring(10 + (cntSensor - 1) * 9, 8).Trim
                    If data = "DDDDDDDD" Then
                        m_GasCalibration.Read.SensorValue(cntSensor - 1) = -100.0F
                    Else
                        m_GasCalibration.Read.SensorValue(cntSensor - 1) = Hex2Single(data)
                    End If
                Next
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer

    End Function

    ''' <summary>
    ''' Sends span calibration (S1 W) with caller-built data passed through unchanged. The
    ''' per-sensor flags come back at stride 2 (a flag and a separator) from index 10, so sensor 5
    ''' is read at index 18. They use the same inverted 1/0 mapping as ZeroCalibrationCheck.
    ''' </summary>
    Public Overloads Function GasCalibrationWrite(ByVal dat As String) As Integer
        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim cntSensor As Integer
        Dim data As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "S1"
            cmdstr = "W"
            data = dat
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

            If ret <> 0 Then
                Return ret
            End If

            For cntSensor = 1 To SensorCmdCount
                If retStr.Substring(10 + (cntSensor - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(cntSensor - 1) = 0
                ElseIf retStr.Substring(10 + (cntSensor - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(cntSensor - 1) = 1
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationCheck() As Integer

    End Function

#End Region

#Region "SI"

    ''' <summary>
    ''' Reads the 20-character serial number (IN R) at index 10. m_SerialNumber.Read is cleared
    ''' first, so a failed read leaves Nothing instead of a stale value.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String

        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            cmdstr = "R"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)
            If ret <> 0 Then
                Return ret
            End If
            ' An all-blank serial number is replaced by 20 dashes so callers always get a visible
            ' 20-character value.
            If retStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(10, 20)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes the serial number (IN W), padded to 20 characters. The device echoes what it stored,
    ''' and the write is repeated until the echo matches the padded data.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String
        Dim retVal As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            cmdstr = "W"
            data = sno.PadRight(20)
            Dim retStr As String = ""
            retVal = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)
                If ret <> 0 Then
                    Return ret
                End If
                If data = retStr.Substring(10, data.Length) Then
                    Exit Do
                End If
                ' retVal counts mismatched echoes. With MaxRetry = 3, the fourth mismatch returns
                ' -5, so at most MaxRetry + 1 writes are sent, and each one has its own inner
                ' retries in MakeCmdStrAndSendCmdStr.
                If retVal > g_Setting.MaxRetry Then
                    Return -5
                End If
                retVal = retVal + 1
            Loop
            ' On success the stored value is refreshed from the confirmed echo, so a later read
            ' needs no extra round trip.
            m_SerialNumber.Read = retStr.Substring(10, 20)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "HN"

    ''' <summary>
    ''' Reads the 20-character manufacture number (HN R) at index 10. Unlike SerialNumberRead, a
    ''' blank value is stored as it is.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String

        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "HN"
            cmdstr = "R"
            data = ""
            Dim retStr As String = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)
            If ret <> 0 Then
                Return ret
            End If
            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Writes the manufacture number (HN W) with the same pad-to-20, echo-compare loop and -5 limit
    ''' as SerialNumberWrite.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String
        Dim retVal As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "HN"
            cmdstr = "W"
            data = sno.PadRight(20)
            Dim retStr As String = ""
            retVal = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)
                If ret <> 0 Then
                    Return ret
                End If
                If data = retStr.Substring(10, data.Length) Then
                    Exit Do
                End If
                If retVal > g_Setting.MaxRetry Then
                    Return -5
                End If
                retVal = retVal + 1
            Loop
            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "XS"

    ''' <summary>
    ''' Reads all 128 station ID slots with one XS R command each, passing the slot index as 4-digit
    ''' hex. For example, slot 127 is sent as "007F".
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim cmdstr As String
        Dim data As String
        Dim cntID As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "XS"
            cmdstr = "R"
            data = ""
            Dim retStr As String = ""

            For cntID = 0 To 127
                data = Hex(cntID).PadLeft(4, "0"c)
                retStr = ""
                ret = MakeCmdStrAndSendCmdStr(cmd, cmdstr, data, Chr(&H4), retStr)

                ' The first failed slot aborts the loop with its code, leaving the earlier slots
                ' filled and the later ones as they were.
                If ret <> 0 Then
                    Return ret
                End If
                ' The 16-character ID starts at index 15, past the first five characters of the
                ' data area that follow index 10.
                m_StationID.Read.List(cntID) = retStr.Substring(15, 16)
            Next

            Return 0

        Catch ex As Exception
            ' Unlike the other methods in this class, this one logs the exception message and
            ' stack trace before returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function

#End Region


End Class
