' Core of the GX-2009 device class. The constructor fixes the model at four sensors, sizes the
' per-sensor arrays and sets the flash-region constants. Two transport routines frame commands and
' send them through Cradle with retries. A frame is STX, address 00, channel, command, comma,
' subcommand, comma, data, ETX, the CalculateSum checksum and a terminator.
' MakeCmdStrAndSendCmdStr checks the text reply's header, checksum and status character and serves
' the configuration methods. SendStrReceiveBin returns raw bytes without those checks. Both
' routines toggle g_MainForm.SetPortSignal around each send and report failures to g_AppLog and
' the main form log.
Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

    '#########################################################
    'Class GX2009
    '#########################################################

    Protected m_ADValueAdd As BaseCommunication.StructureCommandResponse38
    ''' <summary>
    ''' VB array declarations give the upper bound, so GasLists, tmpGasLists and TimeCount hold 6
    ''' entries each, and GasEvents holds 2049.
    ''' </summary>
    Private GasLists(5) As GasIntervalListDataType
    Private tmpGasLists(5) As GasIntervalListDataType
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(5) As Long
    Protected m_BumpVer As Boolean = False
    Private GasDatas(1024) As GasAlarmValuesType
    ''' <summary>
    ''' The history buffer is two-dimensional, 7 by 513 entries.
    ''' </summary>
    Private GasDataHist(6, 512) As GasHistoryValuesType
    Private GasDatasSnap(4) As SnapValuesType

    Public Sub New()
        ' The per-sensor arrays below are sized from SensorCmdCount. The configuration parsers
        ' loop from 1 to SensorCmdCount and index with i - 1, so these arrays must keep at least
        ' that many entries.
        m_SensorCount = 4
        m_SensorCmdCount = 4
        m_SensorDataCount = 4
        m_Model = "GX-2009"
        ReDim m_Sensor(m_SensorCmdCount - 1)
        ReDim m_Point.Read.Point(SensorCmdCount - 1)
        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)
        ' Some arrays use a literal upper bound of 3, which gives four entries to match the four
        ' sensors. These bounds must change with the sensor count.
        ReDim m_Ratio.Read.Data(3)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)
        ReDim m_name.Read.Data(3)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Read.SensorValue(3)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.judge(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.test(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.execDate(SensorCmdCount - 1)
        ' The station and user ID lists hold 128 entries each.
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
        ' The A/D values have 8 channels (upper bound 7), independent of the sensor count.
        ReDim m_ADValue.Read.Ch(7)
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
        ReDim m_ZeroFollower.keep.Sensor(SensorCmdCount - 1)
        m_BumpInterval.Read = -1
        m_battery.Read = 1
        m_BatteryErrorAlkali = 2460
        m_BatteryErrorNiMH = 2460
        IntervalSectorSp = 262144
        IntervalSectorEp = 327424
        IntervalSectorSz = 256
        ' For the calibration, event-alarm, event-trouble and power regions, Ep minus Sp equals
        ' Sz, which is 32768. For calibration, 491520 - 458752 = 32768.
        CalibrationSectorSp = 458752
        CalibrationSectorEp = 491520
        CalibrationSectorSz = 32768
        ' The alarm trend and alarm head constants cover the same range, 65536 to 176128, a span
        ' of 9 × 12288.
        AlarmTrendSectorSp = 65536
        AlarmTrendSectorEp = 176128
        AlarmTrendSectorSz = 12288
        AlarmTrendSectorGap = 384
        AlarmHeadSectorSp = 65536
        AlarmHeadSectorEp = 176128
        AlarmHeadSectorSz = 12288
        EventAlarmSectorSp = 327680
        EventAlarmSectorEp = 360448
        EventAlarmSectorSz = 32768
        EventTroubleSectorSp = 393216
        EventTroubleSectorEp = 425984
        EventTroubleSectorSz = 32768
        PowerSectorSp = 0
        PowerSectorEp = 32768
        PowerSectorSz = 32768
        LG_POWER_SZ = 256
        LG_CALIBRATION_SZ = 256
        LG_ALARM_EVENT_SZ = 256
        LG_TROUBLE_EVENT_SZ = 256
        LG_SNAP_REC_SZ = 256
        LG_ALARM_TREND_SZ = 16384
        LG_ALARM_HEAD_SZ = 256
        LG_ALARM_DATA_SZ = 16
        LG_ALARM_RECORD = 720
        ' FLASH_SIZE is 524288 bytes (512 KiB), and the highest region value above, 491520, lies
        ' below it.
        FLASH_SIZE = 524288
        IRDA_GETN = 512
    End Sub

#Region "Layer 3 (Private Subroutine or Fucntion)"
    '----------------------------------------------------------------------------------
    ' Function.......: MakeCmdStrAndSendCmdStr
    ' Description....: 
    '
    ' Parameter......: [cmd] - the command
    '                  [subcmd] - the sub command
    '                  [data] - the data string to be transmitted
    '
    ' Input..........: 
    '
    ' Output.........: [retStr] - the string replied from instrument
    '
    ' Return value...: 0 - successful
    '
    ' Note...........:
    '----------------------------------------------------------------------------------
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String,
                                            ByVal endStr As String, ByRef retStr As String,
                                            Optional ByVal chkPos As Int16 = 10, Optional ByVal chnl As String = "02") As Integer
        ' The frame is built once, and then each attempt sends it, validates the reply, and either
        ' exits or rebuilds the frame for the next try. The result is the last status: 0 success,
        ' -1 timeout, -2 checksum, -3 NAK, -4 header, -5 SUB, or another code from
        ' Cradle.SendCommand.
        Dim SendStr As String
        Dim i, rtn As Integer
        Dim tmpStr As String
        ' The address is fixed at 00, while the channel comes from chnl, which defaults to 02.
        Dim Adr As String = "00"
        'Header = Start of text (STX)+Adr.(00~31)+Address 
        SendStr = Chr(&H2) & Adr & chnl & cmd & "," & subcmd & "," & data & Chr(&H3)
        ' The checksum covers everything through ETX and is appended as text before endStr;
        ' ChechSum reads it back from the same position.
        SendStr = SendStr + CalculateSum(SendStr) & endStr
        i = 1
        While (True)
            ' With MaxRetry 3, attempts 1 to 3 are made. On the fourth pass, a message naming the
            ' last failure code is logged and that code is returned.
            If i > g_Setting.MaxRetry Then
                tmpStr = "Command " & cmd & " "
                Select Case rtn
                    Case -1
                        tmpStr &= "Timeout error"
                    Case -2
                        tmpStr &= "Check sum error"
                    Case -3
                        tmpStr &= "Response error"
                    Case -4
                        tmpStr &= "Header error"
                    Case Else
                        tmpStr &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpStr)
                GoTo MakeCmdStrAndSendCmdStr_Exit
            End If
            If i > 1 Then
                ' Each retry after the first is noted in the main form log with the port and
                ' attempt number.
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]")
            End If

            ' retStr is cleared before each attempt so the previous attempt's reply is not kept.
            retStr = ""
            g_MainForm.SetPortSignal = True  'set yellow signal
            rtn = Cradle.SendCommand(SendStr, retStr)
            g_MainForm.SetPortSignal = False  'clear yellow signal
            If rtn = -1 Then
                tmpStr = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpStr)
            End If
            If rtn = 0 Then
                ' Header checks require the reply to start with STX and its first 8 characters
                ' (STX, address, channel, command, comma) to equal the request's. A reply to
                ' another command or channel therefore becomes -4.
                If retStr.Length < 10 Then rtn = -4
                If retStr.Substring(0, 1) <> Chr(&H2) Then rtn = -4
                If retStr.Substring(0, 8) <> SendStr.Substring(0, 8) Then rtn = -4
            End If
            If rtn = 0 Then
                ' The checksum is checked only for a reply that passed the header checks.
                If ChechSum(retStr) = False Then rtn = -2
            End If
            If rtn = 0 Then
                ' The status character at chkPos (default 10, the first data character) gives -3
                ' for NAK (0x15) or -5 for SUB (0x1A). Callers with a different reply layout pass
                ' another chkPos.
                If retStr.Substring(chkPos, 1) = Chr(&H15) Then rtn = -3
                If retStr.Substring(chkPos, 1) = Chr(&H1A) Then rtn = -5
            End If
            If i > 1 Or rtn <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtn & " ]")
            End If

            ' A -5 ends the loop at once, as success does, so it is returned without a retry.
            If rtn = 0 Or rtn = -5 Then
                Exit While
            End If
            ' After a checksum error or an unlisted SendCommand code, the next frame sends NAK in
            ' place of the data. After a timeout, a NAK reply or a header error, the original
            ' frame is sent again.
            If rtn < 0 And rtn <> -1 And rtn <> -3 And rtn <> -4 Then
                SendStr = Chr(&H2) & Adr & chnl & cmd & "," & subcmd & "," & Chr(&H15) & Chr(&H3)
                SendStr = SendStr + CalculateSum(SendStr) & endStr
            Else
                SendStr = Chr(&H2) & Adr & chnl & cmd & "," & subcmd & "," & data & Chr(&H3)
                SendStr = SendStr + CalculateSum(SendStr) & endStr
            End If
            i = i + 1
        End While
MakeCmdStrAndSendCmdStr_Exit:
        MakeCmdStrAndSendCmdStr = rtn
    End Function

    '----------------------------------------------------------------------------------
    ' Function.......: SendStrReceiveBin
    ' Description....: 
    '
    ' Parameter......: [cmd] - the command
    '                  [subcmd] - the sub command
    '                  [data] - the data string to be transmitted
    '
    ' Input..........: 
    '
    ' Output.........: [retBin] - byte buffer array
    '
    ' Return value...: 0 - successful
    '
    ' Note...........:
    '----------------------------------------------------------------------------------
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String,
                                            ByVal endStr As String, ByRef retBin() As Byte, _
                                            ByVal bytelen As Integer) As Integer
        ' Framing and retry count match MakeCmdStrAndSendCmdStr, but the channel is fixed at 02
        ' and bytelen is passed to the binary overload of Cradle.SendCommand. No header, checksum
        ' or status check is made, so any code other than 0 leads to a retry.
        Dim SendStr As String
        Dim i, rtn As Integer
        Dim tmpStr As String
        Dim Adr As String = "00"
        Dim Cha As String = "02"
        'Header = Start of text (STX)+Adr.(00~31)+Address 
        SendStr = Chr(&H2) & Adr & Cha & cmd & "," & subcmd & "," & data & Chr(&H3)
        SendStr = SendStr + CalculateSum(SendStr) & endStr

        i = 1
        While (True)
            If i > g_Setting.MaxRetry Then
                tmpStr = "Command " & cmd & " "
                Select Case rtn
                    Case -1
                        tmpStr &= "Timeout error"
                    Case -2
                        tmpStr &= "Check sum error"
                    Case -3
                        tmpStr &= "Response error"
                    Case -4
                        tmpStr &= "Header error"
                    Case Else
                        tmpStr &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpStr)
                ' After MaxRetry failed attempts, the last code is logged and returned.
                Return rtn
            End If
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cha & " [ " & cmd & " " & subcmd & " (" & i & ") ]")
            End If
            g_MainForm.SetPortSignal = True  'set yellow signal
            rtn = Cradle.SendCommand(SendStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False  'clear yellow signal
            If rtn = -1 Then
                tmpStr = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpStr)
            End If
            If i > 1 Or rtn <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtn & " ]")
            End If
            If rtn = 0 Then
                Return rtn
            End If
            ' Each retry resends the unchanged request; this routine has no NAK variant.
            SendStr = Chr(&H2) & Adr & Cha & cmd & "," & subcmd & "," & data & Chr(&H3)
            SendStr = SendStr + CalculateSum(SendStr) & endStr

            i = i + 1
        End While

    End Function
    '----------------------------------------------------------------------------------
    ' Function.......: ChechSum
    ' Description....: 
    '                  
    ' Parameter......:
    '
    ' Input..........:
    '
    ' Output.........: 
    '
    ' Return value...:
    '
    ' Note...........:
    '----------------------------------------------------------------------------------  
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        ' The checksum of the reply through ETX is recalculated and compared as text with the two
        ' characters just before the final character.
        Dim sumStr, tmpStr As String
        ' InStr is 1-based, so using its position as a length includes the ETX, matching how the
        ' sender summed its frame.
        tmpStr = cmdStr.Substring(0, InStr(cmdStr, Chr(&H3)))
        ' The reply is assumed to end with exactly two checksum characters and a one-character
        ' terminator such as Chr(&H4).
        sumStr = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(tmpStr) = sumStr Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
