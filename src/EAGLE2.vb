' Drives an EAGLE2 unit through the cradle's serial link and keeps its per-sensor settings in
' arrays inherited from BaseDevice. The constructor sizes those arrays and sets the byte layout of
' the unit's flash memory. Each request frame is STX, header "00", sensor "02", the command, a
' comma, the sub-command, a comma, the data, ETX, a checksum and an end string.
' MakeCmdStrAndSendCmdStr builds and checks text replies, and SendStrReceiveBin takes raw bytes;
' both retry up to g_Setting.MaxRetry times. The read and write methods call them after setting
' m_CommTimeOut, and return 0 on success, the link code on failure, or -9 on an exception.
Imports System.Math
Imports DockingE2.General
Partial Public Class EAGLE2
    Inherits DockingE2.BaseDevice

    '/* *************************************************************************
    '   Variable declaration
    '************************************************************************* */
#Region " 1. Constant refinement "

    ''' <summary>
    ''' GasBase and GasLists hold the current interval log data; the tmp copies have the same shapes
    ''' and sit beside them as a second set.
    ''' </summary>
    Dim GasBase As GasIntervalBaseInfoType
    Dim tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' Each per-sensor array here has MaxGasSensorCount slots (bound MaxGasSensorCount - 1), one
    ''' fewer than the command arrays sized in New.
    ''' </summary>
    Dim GasLists(MaxGasSensorCount - 1) As GasIntervalListDataType
    Dim tmpGasLists(MaxGasSensorCount - 1) As GasIntervalListDataType
    ''' <summary>
    ''' VB array bounds are upper indices, so GasEvents holds 2049 entries, GasDatas 1025 and
    ''' GasDataHist 7 by 513.
    ''' </summary>
    Dim GasEvents(2048) As GasIntervalEventType
    Dim TimeCount(MaxGasSensorCount - 1) As Long

    ' Event-Event-Event
    Dim cntEvent As Integer

    ' Data
    Dim curDate As Date
    ''' <summary>
    ''' Path used when binary dumps are written to disk.
    ''' </summary>
    Dim mBinDumpPath As String

    ''' <summary>
    ''' Event and data counters that go with the GasEvents and GasDatas buffers.
    ''' </summary>
    Dim mUnitEventCount As Long
    Dim mEventCount As Long
    Dim GasDatas(1024) As GasAlarmValuesType
    Dim mDataCount As Long
    Dim GasDataHist(6, 512) As GasHistoryValuesType

#End Region

#Region "새로운 명령 상수 추가"


    '//* *************************************************************************
    '//   Variable declaration
    '//************************************************************************* */


#Region " 1. Command and sub-commands, constants ************************************************************************************************************** "

    'Inert신규추가
    Protected m_InertOnoff As BaseCommunication.StructureCommandResponse4
    ''' <summary>
    ''' Two Single values kept beside m_InertOnoff.
    ''' </summary>
    Protected m_Inert1st, m_Inert2nd As Single

    'CAT신규추가 3900
    Protected m_isCATOther As Short

#End Region


#End Region


    '==================================================================================================
    ' Name      : EAGLE2
    ' Call      : Child of Base
    ' Parameter : none
    ' Return    : none
    ' Reference : none
    ' Note      : create EAGLE2 calibration station action class
    ' History   : 2013-02-08, First create.
    '           :
    '==================================================================================================
    Public Sub New()
        '
        m_SensorCount = MaxGasSensorCount
        ' Command replies carry one more slot than there are sensors, so every per-sensor command
        ' array is sized SensorCmdCount - 1 (MaxGasSensorCount slots in all).
        m_SensorCmdCount = MaxGasSensorCount + 1
        m_SensorDataCount = MaxGasSensorCount

        ' Model string reported for this device class.
        m_Model = "EAGLE2"

        ReDim m_Sensor(m_SensorCmdCount - 1)
        ReDim m_Point.Read.Point(SensorCmdCount - 1)
        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)
        ' A few arrays use fixed bounds instead of SensorCmdCount, such as m_Ratio (5 slots) and
        ' m_name (9 slots).
        ReDim m_Ratio.Read.Data(4)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)
        ReDim m_name.Read.Data(8)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)

        ' The zero-calibration read array has a fixed bound of 8 (9 slots), while its write flags
        ' follow SensorCmdCount.
        ReDim m_ZeroCalibration.Read.SensorValue(8)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ' The station ID list has 128 entries and the user ID list 32.
        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(31)

        ReDim m_GasCombination.Read.Sensor(SensorCmdCount - 1)
        ReDim m_GasCombination.keep.Sensor(SensorCmdCount - 1)

        ' Every alarm level keeps separate Read and Write arrays, so values read from the unit
        ' stay apart from values staged for writing.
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
        ' The A/D value table has 26 channels (bound 25), independent of the sensor count.
        ReDim m_ADValue.Read.Ch(25)

        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ' Last calibration and last bump each keep before and after readings plus a date per
        ' sensor slot.
        ReDim m_LastCalibration.Read.Before(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.After(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.CalDate(SensorCmdCount - 1)

        ReDim m_LastBump.Read.Before(SensorCmdCount - 1)
        ReDim m_LastBump.Read.After(SensorCmdCount - 1)
        ReDim m_LastBump.Read.CalDate(SensorCmdCount - 1)

        'AllGasData
        ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

        ReDim m_ZeroSuppress.Data(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)

        ' Zero-follower settings, like gas combination, have a Read copy and a keep copy.
        ReDim m_ZeroFollower.Read.Sensor(SensorCmdCount - 1)
        ReDim m_ZeroFollower.keep.Sensor(SensorCmdCount - 1)

        ReDim m_MEZeroSpan.Data(4)

        ' Conversion tables are fixed in size: 5 user, 30 predefined and 35 info entries.
        ReDim m_UserConv.Read(4)
        ReDim m_PreDefConv.Read(29)
        ReDim m_ConvInfo.Read(34)
        ' m_PIDtable has 17 entries; the loop below gives each field of every entry two slots
        ' (bound 1).
        ReDim m_PIDtable.Read(16)

        For fd_i As Object = 0 To m_PIDtable.Read.Length - 1
            ReDim m_PIDtable.Read(fd_i).Point(1)
            ReDim m_PIDtable.Read(fd_i).FullScale(1)
            ReDim m_PIDtable.Read(fd_i).Unit(1)
            ReDim m_PIDtable.Read(fd_i).Digit(1)
            ReDim m_PIDtable.Read(fd_i).Warn(1)
            ReDim m_PIDtable.Read(fd_i).Alarm(1)
            ReDim m_PIDtable.Read(fd_i).Stel(1)
            ReDim m_PIDtable.Read(fd_i).Twa(1)
            ReDim m_PIDtable.Read(fd_i).AutoCal(1)
            ReDim m_PIDtable.Read(fd_i).Factor(1)
        Next

        ' IR Autorange
        m_IRAutoRange.Read.AutoRange = 0
        ' The IR auto-range arrays each have 4 slots, and AutoRange starts at 0.
        ReDim m_IRAutoRange.Read.changeDenst(3)
        ReDim m_IRAutoRange.Read.IR_HiFullScale(3)
        ReDim m_IRAutoRange.Read.IR_HiPoint(3)
        ReDim m_IRAutoRange.Read.IR_HiUnit(3)
        ReDim m_IRAutoRange.Read.SubAutoRange(3)
        ReDim m_IRAutoRange.Read.PIDLowRange(3)


        ReDim m_LongName.Read.Data(6)

        ReDim m_CATAlarm.Read.SensorValue(4)

        'M140에서는 사용하지 않는다 하였으나, 사용할수도있다하여 일단 정의
        m_FlowError = 1650
        m_BatteryErrorAlkali = 1740
        m_BatteryErrorNiMH = 1840
        ' Define Offset, Size
        IntervalSectorSp = 0
        IntervalSectorEp = 3014656
        IntervalSectorSz = 65536
        CalibrationSectorSp = 3080192
        CalibrationSectorEp = 3145728
        CalibrationSectorSz = 65536
        AlarmTrendSectorSp = 3211264
        AlarmTrendSectorEp = 3801088
        AlarmTrendSectorSz = 65536
        AlarmTrendSectorGap = 27008
        ' The alarm head area uses the same offsets as the alarm trend area above.
        AlarmHeadSectorSp = 3211264
        AlarmHeadSectorEp = 3801088
        AlarmHeadSectorSz = 65536
        EventAlarmSectorSp = 3866624
        EventAlarmSectorEp = 3932160
        EventAlarmSectorSz = 65536
        EventTroubleSectorSp = 3997696
        EventTroubleSectorEp = 4063232
        EventTroubleSectorSz = 65536
        ' The alarm work and power areas use 8192-byte blocks near the end of the 4194304-byte
        ' flash.
        AlarmWorkSectorSp = 4145152
        AlarmWorkSectorEp = 4153344
        AlarmWorkSectorESp = 4177920
        AlarmWorkSectorSz = 8192

        PowerSectorSp = 4161536
        PowerSectorEp = 4169728
        PowerSectorSz = 8192

        ' These are record sizes in bytes. For example, 8192 / 16 = 512 power records fit in a
        ' power block, and 65536 / 256 = 256 calibration records fit in a calibration block.
        LG_POWER_SZ = 16
        LG_CALIBRATION_SZ = 256
        LG_ALARM_EVENT_SZ = 256
        LG_TROUBLE_EVENT_SZ = 256
        LG_SNAP_REC_SZ = 0
        ' The trend size equals LG_ALARM_RECORD times LG_ALARM_DATA_SZ: 720 * 16 = 11520.
        LG_ALARM_TREND_SZ = 11520
        LG_ALARM_HEAD_SZ = 512
        LG_ALARM_DATA_SZ = 16
        LG_ALARM_RECORD = 720

        ' 4194304 bytes is 64 blocks of 65536. IRDA_GETN sets how many bytes are fetched per
        ' transfer.
        FLASH_SIZE = 4194304
        IRDA_GETN = 1024
        '

        m_BumpFunc.Read = 0

    End Sub

    ''' <summary>
    ''' Sends one framed text command and returns 0, -5, or the last failing code once the retries
    ''' run out. The reply goes back through retStr, and chkPos is the index of the reply character
    ''' tested for a status byte.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 10) As Integer
        Dim hdr As String = "00"
        Dim Sensor As String = "02"
        Dim sendString As String
        Dim errMsg As String

        Dim rtnCode As Integer '' errorcode
        Dim i As Integer

        ' Example: cmd "IT", subcmd "R", empty data gives STX "0002IT,R," ETX, followed by
        ' CalculateSum over that text and then endStr.
        sendString = STX & hdr & Sensor & cmd & "," & subcmd & "," & data & ETX
        sendString += CalculateSum(sendString) & endStr

        i = 1
        Do
            ' Attempts are counted from 1, so at most MaxRetry sends are made. The error message
            ' is built from whatever code the last attempt left.
            If i > g_Setting.MaxRetry Then
                errMsg = "Command " & cmd & " "
                Select Case rtnCode
                    Case -1
                        errMsg += "Timeout error"
                    Case -2
                        errMsg += "Check sum error"
                    Case -3
                        errMsg += "Response error"
                    Case -4
                        errMsg += "Header error"
                    Case Else
                        errMsg += "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
                MakeCmdStrAndSendCmdStr = rtnCode
                Exit Do
            End If
            ' Only retries are logged here; the first attempt is logged below only if it fails.
            If i > 1 Then g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]")

            ' retStr is cleared before each attempt, so a failed attempt leaves no stale reply
            ' behind.
            retStr = ""
            ' SetPortSignal is raised only for the length of the send.
            g_MainForm.SetPortSignal = True
            rtnCode = Cradle.SendCommand(sendString, retStr)
            g_MainForm.SetPortSignal = False
            If rtnCode = -1 Then
                errMsg = "Command " & cmd & " " & "Timeout error in " & Cradle.CommPort
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
                'RetString should include header, sensor type, command code value and Checksum
            End If
            If rtnCode = 0 Then
                ' A reply shorter than 10 characters can't reach the data field, which starts at
                ' index 10.
                If retStr.Length < 10 Then rtnCode = -4

                If Not (retStr.Substring(0, 1) = STX) Then rtnCode = -4

                ' The first 8 characters are STX, "00", "02", the 2-letter command and a comma.
                ' They must match the request, so a reply to a different command gets -4.
                If Not (retStr.Substring(0, 8) = sendString.Substring(0, 8)) Then rtnCode = -4
            End If

            ' RetString should include header, sensor type, command code value and Checksum

            If rtnCode = 0 Then
                ' The checksum is tested only when the header passed.
                If Not ChechSum(retStr) Then
                    rtnCode = -2
                End If
            End If
            If rtnCode = 0 Then

                ' 0x15 at chkPos gives -3 and 0x1A gives -5. With chkPos 10 this is the first data
                ' character.
                If retStr.Substring(chkPos, 1) = Chr(&H15) Then
                    rtnCode = -3
                End If
                If retStr.Substring(chkPos, 1) = Chr(&H1A) Then
                    rtnCode = -5
                End If
            End If
            If i > 1 Or Not (rtnCode = 0) Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtnCode & " ]")
            End If

            ' -5 ends the loop the same way as success, with no retry, and the caller receives -5.
            If rtnCode = 0 Or rtnCode = -5 Then
                MakeCmdStrAndSendCmdStr = rtnCode
                Exit Do
            Else
                ' After a checksum failure (-2) or any other negative code except -1, -3 and -4,
                ' the next frame repeats command and sub-command but carries a single 0x15 as its
                ' data. Timeouts, status 0x15 replies, header mismatches and positive codes resend
                ' the original frame.
                If (rtnCode < 0 AndAlso Not (rtnCode = -1)) And Not (rtnCode = -3) And Not (rtnCode = -4) Then
                    sendString = STX & hdr & Sensor & cmd & "," & subcmd & "," & Chr(&H15) & ETX
                    sendString += CalculateSum(sendString) & endStr
                Else
                    sendString = STX & hdr & Sensor & cmd & "," & subcmd & "," & data & ETX
                    sendString += CalculateSum(sendString) & endStr
                End If
            End If

            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Works like MakeCmdStrAndSendCmdStr, but the reply is read into retBin, bytelen bytes long.
    ''' No header, checksum or status byte is checked.
    ''' </summary>
    Private Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin As Byte(), ByVal bytelen As Integer) As Integer
        Dim hdr As String = "00"
        Dim Sensor As String = "02"
        Dim sendString As String
        Dim errMsg As String

        Dim rtnCode As Integer, i As Integer '' errorcode

        sendString = STX & hdr & Sensor & cmd & "," & subcmd & "," & data & ETX
        sendString += CalculateSum(sendString) & endStr

        i = 1
        Do
            If i > g_Setting.MaxRetry Then
                errMsg = "Command " & cmd & " "
                Select Case rtnCode
                    Case -1
                        errMsg += "Timeout error"
                    Case -2
                        errMsg += "Check sum error"
                    Case -3
                        errMsg += "Response error"
                    Case -4
                        errMsg += "Header error"
                    Case Else
                        errMsg += "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
                SendStrReceiveBin = rtnCode
                Exit Do
            End If
            If i > 1 Then g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]")

            g_MainForm.SetPortSignal = True
            rtnCode = Cradle.SendCommand(sendString, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            If rtnCode = -1 Then
                errMsg = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errMsg)
                'RetString should include header, sensor type, command code value and Checksum
            End If

            If i > 1 Or Not (rtnCode = 0) Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & rtnCode & " ]")
            End If

            ' Only a zero code from Cradle ends the loop early. Every other code resends an
            ' identical frame until MaxRetry is passed.
            If rtnCode = 0 Then
                SendStrReceiveBin = rtnCode
                Exit Do
            Else
                sendString = STX & hdr & Sensor & cmd & "," & subcmd & "," & data & ETX
                sendString += CalculateSum(sendString) & endStr
            End If
            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Recomputes the checksum over the reply up to and including ETX. InStr is 1-based, so its
    ''' result is the length that keeps ETX. The result is compared with the two characters just
    ''' before the reply's last character.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim afterETX As String, EscartETX As String
        ' The reply is assumed to end with ETX, two checksum characters and one end character. For
        ' "...ETX" "AB" EOT, the check reads "AB".
        afterETX = cmdStr.Substring(0, InStr(cmdStr, ETX))
        EscartETX = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(afterETX) = EscartETX Then
            ChechSum = True
        Else
            ChechSum = False
        End If
    End Function

#Region "2. Share Public Function"

    ''' <summary>
    ''' Reads one sensor-type code per command slot into m_SensorType.Read.Type.
    ''' </summary>
    Public Overrides Function GasSensorTypeRead() As Integer
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retStr As String
        Dim i As Integer, tmp As String


        Try
            ' The timeout is set before the send, so it applies to this exchange.
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send CMD-Packet, and receive RES-Packet
            cmd = "IT"
            subcmd = "R"
            data = ""
            retStr = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If Not (rtnCode = 0) Then
                GasSensorTypeRead = rtnCode
                Exit Function
            End If

            ' Data starts at index 10 with one character per slot and a comma after each, so slot
            ' i is at 10 + (i - 1) * 2. For data "3,@,0", slots 1 to 3 read 3, 16 and 0.
            For i = 1 To SensorCmdCount
                tmp = retStr.Substring(10 + (i - 1) * 2, 1)
                If Not tmp = "@" Then
                    ' A hex digit gives 0 to 15, while "@" stands for 16, which has no single hex
                    ' digit.
                    m_SensorType.Read.Type(i - 1) = CInt("&H" & tmp)
                Else
                    m_SensorType.Read.Type(i - 1) = 16
                End If
            Next
            ' Good!!
            GasSensorTypeRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasSensorTypeRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes a sensor type per command slot, then checks that the unit echoes the same data before
    ''' updating m_SensorType.Read.Type from the echo.
    ''' </summary>
    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim rtnStr As String
        Dim i As Integer
        Dim tmp As String, loopCnt As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' Send CMD-Packet, and receive RES-Packet
            cmd = "IT"
            subcmd = "W"
            data = ""
            rtnStr = ""
            tmp = ""

            For i = 0 To SensorCmdCount - 1
                ' 16 is sent as "@" because Hex(16) is "10". One character per field keeps the
                ' fixed 2-character stride the reply is parsed with.
                If sensorValue(i) = 16 Then
                    data += tmp & "@"
                Else
                    data += tmp & Hex(sensorValue(i))
                End If
                tmp = ","
            Next

            loopCnt = 1
            ' Each pass is a full MakeCmdStrAndSendCmdStr call with its own retries. A link
            ' failure returns right away with that code. An echo that differs from data triggers
            ' another pass, and -5 is returned only after MaxRetry + 1 mismatched echoes.
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, rtnStr)
                If Not (rtnCode = 0) Then
                    GasSensorTypeWrite = rtnCode
                    Exit Function
                End If

                ' The echo is compared character for character, starting where the reply's data
                ' field begins.
                If data = rtnStr.Substring(10, data.Length) Then
                    Exit Do
                End If
                If loopCnt > g_Setting.MaxRetry Then
                    GasSensorTypeWrite = -5
                    Exit Function
                End If
                loopCnt += 1
            Loop
            ' The stored types come from the echoed reply, not from sensorValue, so the array
            ' reflects what the unit reported.
            For i = 1 To SensorCmdCount
                tmp = rtnStr.Substring(10 + (i - 1) * 2, 1)
                If Not (tmp = "@") Then
                    m_SensorType.Read.Type(i - 1) = CInt("&H" & tmp) '2
                Else
                    m_SensorType.Read.Type(i - 1) = 16
                End If
            Next
            ' Good!!
            GasSensorTypeWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasSensorTypeWrite = -9
        End Try

    End Function


    ''' <summary>
    ''' Reads one gas point per command slot as a single hex digit into m_Point.Read.Point, using
    ''' the same 10 + 2 * (i - 1) layout as GasSensorTypeRead. No "@" case is handled here.
    ''' </summary>
    Public Overrides Function GasPointRead() As Integer
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retStr As String
        Dim i As Integer, tmp As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send CMD-Packet, and receive RES-Packet
            cmd = "GP"
            subcmd = "R"
            data = ""
            retStr = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If Not (rtnCode = 0) Then
                GasPointRead = rtnCode
                Exit Function
            End If

            For i = 1 To SensorCmdCount
                tmp = retStr.Substring(10 + (i - 1) * 2, 1)
                m_Point.Read.Point(i - 1) = CInt("&H" & tmp) '2

            Next
            ' Good!!
            GasPointRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasPointRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes gas points as hex digits, repeats until the echo matches, then refreshes
    ''' m_Point.Read.Point from the reply.
    ''' </summary>
    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim rtnStr As String
        Dim i As Integer, tmp As String, loopCnt As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' Send CMD-Packet, and receive RES-Packet
            cmd = "GP"
            subcmd = "W"
            data = ""
            rtnStr = ""
            tmp = ""

            For i = 0 To SensorCmdCount - 1
                ' Each value is converted with Hex, so 10 to 15 go out as "A" to "F", keeping one
                ' character per field.
                data += tmp & Hex(sensorValue(i))
                tmp = ","
            Next

            loopCnt = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, rtnStr)
                If Not (rtnCode = 0) Then
                    GasPointWrite = rtnCode
                    Exit Function
                End If

                ' As in GasSensorTypeWrite, the echoed data must equal what was sent. Otherwise
                ' the write is repeated, and -5 comes back after MaxRetry + 1 mismatches.
                If data = rtnStr.Substring(10, data.Length) Then
                    Exit Do
                End If
                If loopCnt > g_Setting.MaxRetry Then
                    GasPointWrite = -5
                    Exit Function
                End If
                loopCnt += 1
            Loop

            For i = 1 To SensorCmdCount
                tmp = rtnStr.Substring(10 + (i - 1) * 2, 1)
                m_Point.Read.Point(i - 1) = CInt("&H" & tmp) '2
            Next

            ' Good!!
            GasPointWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            GasPointWrite = -9
        End Try

    End Function

    'US

    Public Overrides Function ZeroSuppressRead() As Integer
        ' Reads zero-suppress values ("US" command) into m_ZeroSuppress.Data, one per command
        ' slot.
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim retStr As String
        Dim i As Integer, tmp As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' Send CMD-Packet, and receive RES-Packet
            cmd = "US"
            subcmd = "R"
            data = ""
            retStr = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)
            If Not (rtnCode = 0) Then
                ZeroSuppressRead = rtnCode
                Exit Function
            End If

            For i = 1 To SensorCmdCount
                ' Each field character is trimmed before it is tested, and "@" is stored as 16, as
                ' in the sensor-type read.
                tmp = retStr.Substring(10 + (i - 1) * 2, 1).Trim
                If tmp = "@" Then
                    m_ZeroSuppress.Data(i - 1) = 16
                Else
                    m_ZeroSuppress.Data(i - 1) = CInt("&H" & tmp)
                End If
            Next
            ' Good!!
            ZeroSuppressRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            ZeroSuppressRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Writes zero-suppress values and checks the echo, then refreshes m_ZeroSuppress.Data from it.
    ''' </summary>
    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
        Dim rtnCode As Integer
        Dim cmd As String
        Dim subcmd As String
        Dim data As String
        Dim rtnStr As String
        Dim i As Integer, tmp As String, loopCnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' Send CMD-Packet, and receive RES-Packet
            cmd = "US"
            subcmd = "W"
            data = ""
            tmp = ""
            ' Slot 0 comes from sensorValue(0), and slot 1 is always sent as "@" whatever
            ' sensorValue(1) holds. Values are joined with & directly, not passed through Hex.
            data += tmp & sensorValue(0)
            tmp = ","
            data += tmp & "@"


            ' Slots 2 to SensorCmdCount - 1 follow, each after a comma.
            For i = 2 To SensorCmdCount - 1
                data += tmp & sensorValue(i)
            Next

            rtnStr = ""

            loopCnt = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, rtnStr)
                If Not (rtnCode = 0) Then
                    ZeroSuppressWrite = rtnCode
                    Exit Function
                End If

                ' The echo check and its -5 result after MaxRetry + 1 mismatches work as in the
                ' other write methods.
                If data = rtnStr.Substring(10, data.Length) Then
                    Exit Do
                End If
                If loopCnt > g_Setting.MaxRetry Then
                    ZeroSuppressWrite = -5
                    Exit Function
                End If
                loopCnt += 1
            Loop


            ' Parsing matches ZeroSuppressRead, with "@" mapped back to 16.
            For i = 1 To SensorCmdCount
                tmp = rtnStr.Substring(10 + (i - 1) * 2, 1).Trim
                If tmp = "@" Then
                    m_ZeroSuppress.Data(i - 1) = 16
                Else
                    m_ZeroSuppress.Data(i - 1) = CInt("&H" & tmp) '2
                End If
            Next

            ' Good!!
            ZeroSuppressWrite = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            ZeroSuppressWrite = -9
        End Try

    End Function
#End Region

End Class
