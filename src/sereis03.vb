' Drives a single-sensor gas instrument over a cradle serial link with a text protocol that is
' framed and checksummed, and keeps what it reads in inherited per-sensor structures. The
' constructor sizes those arrays and fixes the flash sector layout and record sizes.
' MakeCmdStrAndSendCmdStr builds each framed command, retries it and checks the echoed header,
' checksum and NAK/SUB status. SendStrReceiveBin does the same for raw binary replies. The
' calibration, serial, manufacture-number and station-ID overrides each send one command code
' through MakeCmdStrAndSendCmdStr and slice fixed character offsets out of the reply, starting at
' position 10.
Option Explicit On
Option Strict On

Imports DockingE2.General.AppLog.EnumLogMode
Partial Public Class sereis03 : Inherits BaseDevice

    ''' <summary>
    ''' Snapshot sector start, end and size; the constructor sets all three to zero.
    ''' </summary>
    Protected SnapSectorSp As Long
    Protected SnapSectorEp As Long
    Protected SnapSectorSz As Long
    ''' <summary>
    ''' Extra AD-value response, separate from the inherited m_ADValue that the constructor sizes.
    ''' </summary>
    Protected m_ADValueAdd As StructureCommandResponse38

    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' Upper bound 1, so each of these two-slot arrays holds indexes 0 and 1.
    ''' </summary>
    Private GasLists(1) As GasIntervalListDataType
    Private tmpGasLists(1) As GasIntervalListDataType
    ''' <summary>
    ''' Upper bound 2048 gives 2049 event slots; cntEvent, mEventCount and mUnitEventCount are the
    ''' counters kept beside it.
    ''' </summary>
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(1) As Long
    Private cntEvent As Integer
    Private curDate As Date
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long

    ''' <summary>
    ''' Upper bound 1024 gives 1025 alarm-value slots, with mDataCount alongside as its count.
    ''' </summary>
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long
    ''' <summary>
    ''' Two rows (0..1) of 513 history entries (0..512).
    ''' </summary>
    Private GasDataHist(1, 512) As GasHistoryValuesType
    Private GasDatasSnap(1) As SnapValuesType

    Protected m_AlarmPattern2 As StructureCommandResponse4
    Protected m_AutoStopTime As StructureCommandResponse4
    Protected m_AutoResetTime As StructureCommandResponse4
    Protected m_PasswordProtection As StructureCommandResponse20
    Protected m_BumpReminder As StructureCommandResponse4
    Protected m_BumpPeriodCheckMethod As StructureCommandResponse4


    Protected m_BuzzerSelection As StructureCommandResponse4
    Protected m_SPENo As StructureCommandResponse9
    Protected m_spanAllowDisp As StructureCommandResponse4
    Protected m_AfterFail As StructureCommandResponse4
    Protected m_StartDate As StructureCommandResponse9
    Protected m_TWAisAmount As StructureCommandResponse4
    Protected m_AutoWakeUP As StructureCommandResponse4
    Protected m_AutoWakeUpTime As StructureCommandResponse9
    Protected m_AutoCalTime As StructureCommandResponse4

    Protected m_AlarmTest As StructureCommandResponse4

    Private m_PumpOffDisplay As Short


    ''' <summary>
    ''' Fixes the sensor counts at 1, then sizes every per-sensor read/write array before any
    ''' command method can index into it.
    ''' </summary>
    Sub New()
        m_SensorCount = 1
        m_SensorCmdCount = 1
        m_SensorDataCount = 1

        m_Model = "03-Series"

        ' With an upper bound of SensorCmdCount - 1, each array gets one slot per sensor command,
        ' so the parsing loops that run i from 1 to SensorCmdCount can write at index i - 1.
        ReDim m_Sensor(m_SensorCmdCount - 1)

        ReDim m_Point.Read.Point(SensorCmdCount - 1)
        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)
        ' Ratio and name data use a fixed upper bound of 1 instead of the sensor count, so they
        ' always have two slots.
        ReDim m_Ratio.Read.Data(1)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)
        ReDim m_name.Read.Data(1)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)

        ReDim m_ZeroCalibration.Read.SensorValue(1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_BumpResult.Read.Judge(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.test(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.execDate(SensorCmdCount - 1)

        ' Station and user ID lists get a fixed 128 entries (0..127), whatever the sensor count.
        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(127)

        ReDim m_GasCombination.Read.Sensor(SensorCmdCount - 1)
        ReDim m_GasCombination.keep.Sensor(SensorCmdCount - 1)

        ReDim m_FirstAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_FirstAlarm.Write.SensorValue(SensorCmdCount - 1)

        ReDim m_SecondAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_SecondAlarm.Write.SensorValue(SensorCmdCount - 1)

        ReDim m_STELAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_STELAlarm.Write.SensorValue(SensorCmdCount - 1)

        ReDim m_TWAAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_TWAAlarm.Write.SensorValue(SensorCmdCount - 1)

        ReDim m_AutoCALDensity.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)


        ReDim m_NowDensityValue.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_KeepValue.Read.SensorValue(SensorCmdCount - 1)
        ' AD channel array has a fixed upper bound of 6, which gives seven channels.
        ReDim m_ADValue.Read.Ch(6)

        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.Before(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.After(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.CalDate(SensorCmdCount - 1)
        ReDim m_LastBump.Read.Before(SensorCmdCount - 1)
        ReDim m_LastBump.Read.After(SensorCmdCount - 1)
        ReDim m_LastBump.Read.CalDate(SensorCmdCount - 1)

        ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)
        ReDim m_ZeroSuppress.Data(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_ZeroFollower.Read.Sensor(SensorCmdCount - 1)
        ReDim m_ZeroFollower.Keep.Sensor(SensorCmdCount - 1)
        m_battery.Read = 0

        ' Flow and battery error thresholds are device constants kept in inherited fields for code
        ' elsewhere to compare against.
        m_FlowError = 2000
        m_BatteryErrorAlkali = 2060
        m_BatteryErrorNiMH = 2060

        ' Interval records span sectors 6144 to 20672 in units of 64.
        IntervalSectorSp = 6144
        IntervalSectorEp = 20672
        IntervalSectorSz = 64
        CalibrationSectorSp = &H6500 '0x6500
        CalibrationSectorEp = &H6500

        ' 10 * 256 = 2560; the alarm-event and trouble-event sizes below reuse this value.
        CalibrationSectorSz = 10 * 256

        AlarmTrendSectorSp = 512
        AlarmTrendSectorEp = 2816

        ' 9 * 256 = 2304 for the alarm trend area.
        AlarmTrendSectorSz = 9 * 256
        AlarmTrendSectorGap = 496

        ' The alarm head area is given exactly the same start, end and size as the alarm trend
        ' area.
        AlarmHeadSectorSp = AlarmTrendSectorSp
        AlarmHeadSectorEp = AlarmTrendSectorEp
        AlarmHeadSectorSz = AlarmTrendSectorSz
        EventAlarmSectorSp = &H5100
        EventAlarmSectorEp = &H5100
        EventAlarmSectorSz = CalibrationSectorSz
        EventTroubleSectorSp = &H5B00
        EventTroubleSectorEp = &H5B00
        EventTroubleSectorSz = CalibrationSectorSz

        ' Snapshot and power areas start and end at 0; only the power area is given a nonzero size
        ' (512).
        SnapSectorSp = 0
        SnapSectorEp = 0
        SnapSectorSz = 0
        PowerSectorSp = 0
        PowerSectorEp = 0
        PowerSectorSz = 512
        ' Per-record byte sizes for each log type. Most are 128, power records are 16 and alarm
        ' data entries are 4.
        LG_POWER_SZ = 16
        LG_CALIBRATION_SZ = 128
        LG_ALARM_EVENT_SZ = 128
        LG_TROUBLE_EVENT_SZ = 128
        LG_SNAP_REC_SZ = 128
        LG_ALARM_HEAD_SZ = 128


        LG_ALARM_DATA_SZ = 4
        LG_ALARM_RECORD = 360
        FLASH_SIZE = 32768
        IRDA_GETN = 64
    End Sub


    ''' <summary>
    ''' Sends one framed text command and returns the status of the last attempt. The frame is STX +
    ''' "00" + chnl + cmd + "," + subcmd + "," + data + ETX + two-character sum + endStr. For
    ''' example, cmd "SZ" and subcmd "R" on channel "02" give STX"0002SZ,R,"ETX. A reply counts as
    ''' good only if it passes header, checksum and status-byte checks. Any other result is retried
    ''' up to g_Setting.MaxRetry times.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 10, Optional ByVal chnl As String = "02") As Integer
        Dim sAddr As String = "00"
        ' The address is fixed at "00". Only the channel can be changed by callers.
        Dim sendStr As String = STX + sAddr + chnl + cmd + "," + subcmd + "," + data + ETX

        sendStr = sendStr + CalculateSum(sendStr) + endStr
        Dim ret As Integer
        Dim i As Integer
        ' When MaxRetry is reached without success, the loop ends and falls through to the error
        ' logging below.
        For i = 1 To g_Setting.MaxRetry
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" + Cradle.CommPort + " [ " + cmd + " " + subcmd + " (" + CStr(i) + ") ]")
            End If
            retStr = ""
            ' SetPortSignal is raised only while the cradle exchange is in progress.
            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(sendStr, retStr)
            g_MainForm.SetPortSignal = False
            If ret = RTN_ERR_TIMEOUT Then
                Dim msg As String = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, msg)
            End If
            If ret = RTN_SUCCESS Then
                ' The echo must be at least 10 characters long and start with STX.
                If retStr.Length < 10 Then
                    ret = RTN_ERR_HEADER
                End If
                If retStr.Substring(0, 1) <> STX Then
                    ret = RTN_ERR_HEADER
                End If
                ' The first 8 characters (STX, address, channel, two-letter command, first comma)
                ' must match what was sent. This rejects replies to a different command.
                If retStr.Substring(0, 8) <> sendStr.Substring(0, 8) Then
                    ret = RTN_ERR_HEADER
                End If
            End If
            If ret = RTN_SUCCESS Then
                If ChechSum(retStr) = False Then
                    ret = RTN_ERR_CHECKSUM
                End If
            End If
            If ret = RTN_SUCCESS Then
                ' chkPos defaults to 10, the first character after "STX00cc XX,s," for a
                ' one-letter subcommand. A NAK there is a device rejection. SUB_ yields -5, which
                ' is returned at once without any retry.
                If retStr.Substring(chkPos, 1) = NAK Then
                    ret = RTN_ERR_RESPONSE
                End If
                If retStr.Substring(chkPos, 1) = SUB_ Then
                    ret = -5
                End If
            End If
            ' Every retried attempt and every failed attempt is logged with its attempt number and
            ' result code.
            If i > 1 Or ret <> RTN_SUCCESS Then
                g_MainForm.WriteLogList(2, "#" + Cradle.CommPort + " [ " + cmd + " " + subcmd + " (" + CStr(i) + ") -> " + CStr(ret) + " ]")
            End If
            If ret = RTN_SUCCESS Or ret = -5 Then
                Return ret
            ElseIf ret < 0 And ret <> RTN_ERR_TIMEOUT And ret <> RTN_ERR_RESPONSE And ret <> RTN_ERR_HEADER Then
                sendStr = STX + sAddr + chnl + cmd + "," + subcmd + "," + NAK + ETX

                sendStr = sendStr + CalculateSum(sendStr) + endStr
            Else
                sendStr = STX + sAddr + chnl + cmd + "," + subcmd + "," + data + ETX
                sendStr = sendStr + CalculateSum(sendStr) + endStr
            End If
        Next i

        ' Reached only when every attempt failed. The last code is mapped to a readable message in
        ' the application log, and that code is returned to the caller.
        Dim msg1 As String = "Command " & cmd & " "
        Select Case ret
            Case RTN_ERR_TIMEOUT
                msg1 += "Timeout error"
            Case RTN_ERR_CHECKSUM
                msg1 += "Check sum error"
            Case RTN_ERR_RESPONSE
                msg1 += "Response error"
            Case RTN_ERR_HEADER
                msg1 += "Header error"
            Case Else
                msg1 += "COM error"
        End Select
        g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, msg1)

        Return ret
    End Function

    ''' <summary>
    ''' Binary counterpart of MakeCmdStrAndSendCmdStr. It uses the same text frame on fixed channel
    ''' "02", but expects bytelen raw bytes back in retBin. The reply gets no header, checksum or
    ''' NAK check, so only the status returned by Cradle.SendCommand decides between success and
    ''' retry.
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin As Byte(), ByVal bytelen As Integer) As Integer
        Dim sAddr As String = "00"
        Dim sChnl As String = "02"
        Dim sendStr As String = STX + sAddr + sChnl + cmd + "," + subcmd + "," + data + ETX
        sendStr = sendStr + CalculateSum(sendStr) + endStr

        Dim ret As Integer
        Dim i As Integer
        For i = 1 To g_Setting.MaxRetry
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" + sChnl + " [ " + cmd + " " + subcmd + " (" + CStr(i) + ") ]")
            End If
            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(sendStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            If ret = RTN_ERR_TIMEOUT Then
                Dim msg As String = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, msg)
            End If
            If i > 1 Or ret <> RTN_SUCCESS Then
                g_MainForm.WriteLogList(2, "#" + Cradle.CommPort + " [ " + cmd + " " + subcmd + " (" + CStr(i) + ") -> " + CStr(ret) + " ]")
            End If
            If ret = RTN_SUCCESS Then
                Return ret
            Else
                ' Every failed attempt resends the identical frame; there is no NAK variant here.
                sendStr = STX + sAddr + sChnl + cmd + "," + subcmd + "," + data + ETX
                sendStr = sendStr + CalculateSum(sendStr) + endStr
            End If

        Next i

        Dim msg1 As String = "Command " & cmd & " "
        Select Case ret
            Case RTN_ERR_TIMEOUT
                msg1 += "Timeout error"
            Case RTN_ERR_CHECKSUM
                msg1 += "Check sum error"
            Case RTN_ERR_RESPONSE
                msg1 += "Response error"
            Case RTN_ERR_HEADER
                msg1 += "Header error"
            Case Else
                msg1 += "COM error"
        End Select
        g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, msg1)
        Return ret

    End Function

    ''' <summary>
    ''' Checks a reply's checksum. InStr is 1-based, so the prefix length equals ETX's position, and
    ''' the hashed text runs up to and including ETX, matching how the send side appends the sum
    ''' after ETX. The expected sum is the two characters just before the final terminator. For a
    ''' 20-character reply, that means indexes 17 and 18, with index 19 being the terminator.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim proced As String = cmdStr.Substring(0, InStr(cmdStr, ETX))
        Dim sum As String = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(proced) = sum Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Reads zero-calibration values. Each sensor has an 8-character hex field, every 9 characters
    ''' starting at 10, so sensor 1 is at 10..17 and sensor 2 would start at 19. A field of
    ''' "DDDDDDDD" is stored as -100; any other field is converted with Hex2Single.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer
        Try
            ' Every command method sets m_CommTimeOut to TimeOutA before sending.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If
            For i As Integer = 1 To SensorCmdCount
                Dim val As String = retStr.Substring(10 + (i - 1) * 9, 8).Trim
                If val = "DDDDDDDD" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -100
                Else
                    m_ZeroCalibration.Read.SensorValue(i - 1) = Hex2Single(val)
                End If
            Next
            Return RTN_SUCCESS
        Catch ex As Exception
            ' Any exception, including a Substring past the end of a short reply, becomes -9.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the zero-calibration execute command. Success depends only on the transport and frame
    ''' checks; nothing in the reply is parsed.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If
            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Result flags are one character per sensor with no separator, starting at 10. The mapping is
    ''' inverted: "1" stores 0 in SensorIsOK and "0" stores 1. Any other character leaves the
    ''' previous value in place.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim subcmd As String = "C"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            For i As Integer = 1 To SensorCmdCount
                If retStr.Substring(10 + (i - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = CInt(0)
                ElseIf retStr.Substring(10 + (i - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If

            Next

            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads span-calibration values in the same 9-character-per-sensor layout as
    ''' ZeroCalibrationRead.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S1"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            ' An ACK in the first data position means no values follow. Success is still returned,
            ' and the stored values keep whatever they held before.
            If retStr.Substring(10, 1) <> ACK Then
                For i As Integer = 1 To SensorCmdCount
                    Dim val As String = retStr.Substring(10 + (i - 1) * 9, 8).Trim
                    If val = "DDDDDDDD" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -100
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = Hex2Single(val)
                    End If
                Next
            End If
            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Only isExec(0) is sent, converted by Bool2OneZero, so any further elements in the array are
    ''' ignored.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S1"
            Dim subcmd As String = "W"
            Dim data As String = g_ClsStringHandler.Bool2OneZero(isExec(0))
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            ' Flags are spaced two characters apart (a flag plus a separator), at 10, 12 and so
            ' on. They use the same inverted 1→0 / 0→1 mapping as ZeroCalibrationCheck.
            For i As Integer = 1 To SensorCmdCount

                If retStr.Substring(10 + (i - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = CInt(0)
                ElseIf retStr.Substring(10 + (i - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If

            Next


            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The body is empty, so this returns the Integer default of 0 without talking to the device.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck() As Integer

    End Function

    ''' <summary>
    ''' Clears the stored serial number first, so a failed read leaves it as Nothing. The serial
    ''' number is a 20-character field at position 10, and an all-blank field is replaced by 20
    ''' dashes.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "IN"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            If retStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(10, 20)
            End If

            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the serial number and confirms it by its echo. PadRight widens the value to 20
    ''' characters but never truncates it, so a longer value is sent whole and compared at its full
    ''' length. Each pass through the Do loop already has the transport retries inside
    ''' MakeCmdStrAndSendCmdStr.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "IN"
            Dim subcmd As String = "W"
            Dim data As String = sno.PadRight(20)

            Dim count As Integer = 1
            Dim retStr As String = ""
            Do
                Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)

                If ret <> RTN_SUCCESS Then
                    Return ret
                End If

                ' A mismatched echo causes a resend. Because the check uses count > MaxRetry,
                ' MaxRetry = 3 allows passes 1 through 4, and a mismatch on pass 4 returns -5.
                If data = retStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf count > g_Setting.MaxRetry Then
                    Return -5
                End If
                count += 1
            Loop
            ' On a match, the stored value is taken from the device's echo rather than from sno.
            m_SerialNumber.Read = retStr.Substring(10, 20)
            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the 20-character manufacture number at position 10. Unlike SerialNumberRead, a blank
    ''' field is stored as is, with no dash placeholder.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer

        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HN"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pad, send, compare-echo and resend loop as SerialNumberWrite, and returns -5
    ''' once count passes MaxRetry.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HN"
            Dim subcmd As String = "W"
            Dim data As String = sno.PadRight(20)

            Dim count As Integer = 1
            Dim retStr As String = ""
            Do
                Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)

                If ret <> RTN_SUCCESS Then
                    Return ret
                End If

                If data = retStr.Substring(10, data.Length) Then
                    Exit Do
                ElseIf count > g_Setting.MaxRetry Then
                    Return -5
                End If
                count += 1
            Loop
            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return RTN_SUCCESS
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Stores the 16-character station ID from position 10 into m_Station. This is the only method
    ''' here that logs the exception message and stack trace before returning -9.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XS"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(cmd, subcmd, data, ChrW(4), retStr)
            If ret <> RTN_SUCCESS Then
                Return ret
            End If

            m_Station = retStr.Substring(10, 16)
            Return RTN_SUCCESS
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
