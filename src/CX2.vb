' Implements serial command exchange for a two-sensor gas detector (model string "CX-2") on top of
' BaseDevice. The constructor fixes the sensor counts and sizes every per-sensor buffer.
' MakeCmdStrAndSendCmdStr frames an ASCII command, sends it through Cradle with retries and
' validates the reply. SendStrReceiveBin does the same for binary replies. The alarm and density
' methods build on it: they parse 4-digit hex fields starting at reply offset 10 and scale them by
' m_Point.Read.Point, so those decimal-point entries must be loaded before values read or written
' here are meaningful.
Imports System.Threading
Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

#Region "Declare"

    ' For waitting CX sleep.
    Protected SeqCount As Integer


    ''' <summary>
    ''' Copied into LG_ALARM_RECORD by the constructor.
    ''' </summary>
    Protected Const LimitDataNumber As Integer = 360

    '! アラームマスクの時間(分)
    Protected Const ALARM_INTERVAL As Integer = 5

    ' チャンネルの定数
    Protected Const AlarmTrendLine As Integer = 181

    'USB通信用(2007.7.17)
    Protected m_ADValueAdd As StructureCommandResponse38

#Region "ログダウンロード"

    ''' <summary>
    ''' VB arrays are declared by upper bound, so GasLists(2) holds three entries and
    ''' GasEvents(2048) holds 2049.
    ''' </summary>
    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    Private GasLists(2) As GasIntervalListDataType
    Private tmpGasLists(2) As GasIntervalListDataType
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(2) As Long
    Private cntEvent As Integer
    Private curDate As DateTime
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long


    ''' <summary>
    ''' Starts False for every new instance.
    ''' </summary>
    Protected m_BumpVer As Boolean = False

#End Region

#Region "プレ演算データ"
    ' プレ演算データのデータ数
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long
#End Region

#Region "履歴データ"

    '履歴データ
    Dim GasDataHist(2, 512) As GasHistoryValuesType

#End Region

#Region "スナップショットデータ"

    'スナップショットデータ(3Ch)?
    Dim GasDatasSnap(2) As SnapValuesType

#End Region

    Protected m_ColdType As StructureCommandResponse4
    Protected m_AlarmPattern2 As StructureCommandResponse4
    Protected m_Vibration As StructureCommandResponse4
    Protected m_DispWarmUpTime As StructureCommandResponse4
    Protected m_WarmUpTime As StructureCommandResponse4

#End Region

#Region "変数"

    ''' <summary>
    ''' The identity counts are set first because every ReDim below sizes its array from
    ''' SensorCmdCount. ReDim x(SensorCmdCount - 1) gives indices 0 and 1, one slot per sensor.
    ''' </summary>
    Public Sub New()

        '----------------- Identity ----------------
        m_SensorCount = 2
        '' Write command count maybe different from sensor count in CX100
        m_SensorCmdCount = 2
        ' All three counts are 2 here, so the command loops below (1 To SensorCmdCount) walk
        ' exactly two reply fields.
        m_SensorDataCount = 2
        '' Identify mark.
        m_Model = "CX-2"
        '' Name of sensor.
        ReDim m_Sensor(m_SensorCmdCount - 1)

#Region "CX-2 Setup"


        ' Every read and write method scales by m_Point.Read.Point(index), so these entries need
        ' the device's decimal places before values are converted. m_Ratio and m_name below use a
        ' literal upper bound of 1, which matches SensorCmdCount - 1 only while the count stays 2.
        ReDim m_Point.Read.Point(SensorCmdCount - 1)


        ' 単位
        ReDim m_unit.Read.Data(SensorCmdCount - 1)

        ' ガスタイプ
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)

        ' Ratio
        ReDim m_Ratio.Read.Data(1)

        ' レンジ
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)

        ' ガス名
        ReDim m_name.Read.Data(1)

        ' デジット
        ReDim m_digit.Read.Data(SensorCmdCount - 1)

#End Region

#Region "CX-2 Calibration"

        ' Fixed upper bound 2 gives three entries regardless of SensorCmdCount, one per channel in
        ' the order the trailing comment lists.
        ReDim m_ZeroCalibration.Read.SensorValue(2) '上から順に1Ch測定値,2Ch測定値・・・

        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)


        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)

        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

#End Region

#Region "CX-2 Bump"

        '' Value of bump test.

        ReDim m_BumpResult.Read.judge(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.test(SensorCmdCount - 1)

        ReDim m_BumpResult.Read.execDate(SensorCmdCount - 1)

#End Region

#Region "CX-2 ID"

        ' Station and user ID lists have a fixed 128 entries (indices 0 to 127), independent of
        ' the sensor count.
        ReDim m_StationID.Read.List(127)

        ReDim m_UserID.Read.List(127)

#End Region

#Region "CX-2 Mix"

        ReDim m_GasCombination.Read.Sensor(SensorCmdCount - 1)
        ReDim m_GasCombination.keep.Sensor(SensorCmdCount - 1)                                                            '2/8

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

        '--------------------------------------------
        ' Response type for A/D value of sensor.
        ReDim m_ADValue.Read.Ch(7)

        ' Response type for calibration.

        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)      'Authorization of calibration.

        '' Value of last calibration.

        ReDim m_LastCalibration.Read.Before(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.After(SensorCmdCount - 1)

        ReDim m_LastCalibration.Read.CalDate(SensorCmdCount - 1)

        '' Value of last bump test.

        ReDim m_LastBump.Read.Before(SensorCmdCount - 1)
        ReDim m_LastBump.Read.After(SensorCmdCount - 1)

        ReDim m_LastBump.Read.CalDate(SensorCmdCount - 1)


        ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

        ReDim m_ZeroSuppress.Data(SensorCmdCount - 1)

        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)


        '-- MIX用 --'
        ReDim m_ZeroFollower.Read.Sensor(SensorCmdCount - 1)
        ReDim m_ZeroFollower.keep.Sensor(SensorCmdCount - 1)                                                            '2/8

        'バッテリー
        m_Battery.Read = 0


        'CX-2バッテリーしきい値
        '電圧値 = (16.0 - 0.0001R) / (1023 - 15) * D 
        '((16.0 - 0.0001R) / (1023 - 15)) * D = UsedVoltageThreshold
        '(16.0 - 0.0001R) / (1023 - 15) = 0.015873 ... 0.0001R = 0.1587085469 ... R = 1586.085469 ... (14bitA/D変換で1586)
        'また、A/Dコンバータ入力電圧3.3v、10kΩ:6.6kΩで12.87vとなる（既定値)	
        m_BatteryErrorAlkali = 1630
        ' Alkaline and NiMH cells share the same threshold on this model.
        m_BatteryErrorNiMH = 1630


        ' 自動校正間隔(h)
        m_CalibrationInterval.Read = g_Setting.CalibrationInterval

        ' 自動バンプ間隔(h)
        m_BumpInterval.Read = g_Setting.BumpTestInterval


        ' The alarm record limit for this model is LimitDataNumber (360).
        LG_ALARM_RECORD = LimitDataNumber

        ' 自動バンプ
        m_BumpFunc.Read = 0 '無効
#End Region
    End Sub

    ''' <summary>
    ''' Sends one framed command and returns Cradle's success code, -5 for a reply flagged with
    ''' character 26, or the last failing code once the retries run out. The reply text comes back
    ''' through retStr. chkPos is the reply index checked for the error flag characters; the default
    ''' 10 is the first data character. Every read and write method below calls this.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, _
                                           Optional ByVal chkPos As Short = 10, Optional ByVal chnl As String = "02") As Integer

        Dim errmsg As String
        Dim i As Integer
        Dim retCode As Integer
        Dim device As String
        Dim sendStr As String
        Dim cmdstr As String

        retCode = 0

        ' The device address is fixed at "00"; only the channel varies through chnl.
        device = "00"

        ' STX, address, channel, command, comma, subcommand, comma, data, ETX. For cmd "A1",
        ' subcmd "R" and empty data, the frame is STX "0002A1,R," ETX.
        cmdstr = Chr(&H2) & device & chnl & cmd & "," & subcmd & "," & data & Chr(&H3)

        ' The checksum covers STX through ETX and is followed by the caller's terminator (Chr(4)
        ' in every call in this file).
        sendStr = cmdstr & CalculateSum(cmdstr) & endStr


        ' Attempts are counted from 1. The branch below gives up once i exceeds MaxRetry, so at
        ' most MaxRetry sends occur. If MaxRetry is below 1, the loop returns the initial 0
        ' without sending.
        i = 1
        Do
            If i > g_Setting.MaxRetry Then
                ' Over retry time.
                errmsg = "Command " & cmd & " "
                Select Case retCode
                    Case -1
                        errmsg &= "Timeout error"
                    Case -2
                        errmsg &= "Check sum error"
                    Case -3
                        errmsg &= "Response error"
                    Case -4
                        errmsg &= "Header error"
                    Case Else
                        errmsg &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errmsg)
                ' The code returned is the one from the last attempt, and the message above is
                ' chosen from it.
                Return retCode
            Else
                ' Keep sleep initilazied.
                If i > 1 Then
                    g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") ]")
                End If

                ' Cleared before each attempt so a failed try cannot leave a stale reply for the
                ' checks below.
                retStr = ""
                ' The port signal flag is raised only for the duration of the SendCommand call.
                g_MainForm.SetPortSignal = True
                retCode = Cradle.SendCommand(sendStr, retStr)
                g_MainForm.SetPortSignal = False

                '-1のときの処理を追加(2011/11/22)
                If retCode = Cls_Cradle.COMM_TIMEOUT Then
                    errmsg = "Command " & cmd & " Timeout error"
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errmsg)
                End If

                If retCode = Cls_Cradle.COMM_SUCCEED Then
                    ' A reply must be at least 10 characters long. It must also repeat the first 8
                    ' characters of the request: STX, "00", channel, two-letter command and comma.
                    ' For "A1" on channel "02" that is STX "0002A1,". Otherwise it is a header
                    ' error (-4).
                    If retStr.Length < 10 Then
                        retCode = -4
                    ElseIf Not retStr.Substring(0, 1) = Chr(2) Then
                        retCode = -4
                    ElseIf Not retStr.Substring(0, 8) = cmdstr.Substring(0, 8) Then
                        retCode = -4
                    End If
                End If
                If retCode = Cls_Cradle.COMM_SUCCEED Then
                    ' Checked only after the header passes, so a reply fails on the first check
                    ' that fails, in the order header, checksum, flag.
                    If Not ChechSum(retStr) Then
                        retCode = -2
                    End If
                End If
                If retCode = Cls_Cradle.COMM_SUCCEED Then
                    ' The character at chkPos is the first data field. Code 21 there turns a
                    ' framed, checksummed reply into -3, and code 26 into -5.
                    If retStr.Substring(chkPos, 1) = Chr(21) Then
                        retCode = -3
                    End If
                    '-----↓↓↓------追加したコードr1803 ３カ月点検シーケンスChrコードのエラー処理新規----↓↓↓------------
                    If retStr.Substring(chkPos, 1) = Chr(26) Then
                        retCode = -5
                    End If
                    '-----↑↑↑------追加したコードr1803 ３カ月点検シーケンスChrコードのエラー処理新規----↑↑↑------------
                End If
                ' Every retry and every failure is written to the main form's log list; a
                ' first-try success is not.
                If i > 1 Or retCode <> Cls_Cradle.COMM_SUCCEED Then
                    g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(retCode) & " ]")
                End If

                ' -5 ends the loop immediately like success, so callers see it without retries.
                ' For any other negative code except timeout, -3 and -4 (for example checksum
                ' error -2), the next attempt replaces the data with character 21. Timeout, -3, -4
                ' and non-negative codes resend the original data.
                If ((retCode = Cls_Cradle.COMM_SUCCEED) Or (retCode = -5)) Then
                    Return retCode
                    'BSL-35 
                ElseIf (retCode < 0 AndAlso retCode <> Cls_Cradle.COMM_TIMEOUT And retCode <> -3 And retCode <> -4) Then
                    '-----↓↓↓------追加したコードr1803 ３カ月点検シーケンスChrコードのエラー処理新規----↓↓↓------------
                    sendStr = Chr(2) & device & chnl & cmd & "," & subcmd & "," & Chr(21) & Chr(3)

                    '"00NPW,1,2(55)"で送信Failの場合、"00NPW,1,2,21(40)Chr(3,55)"→"00NPW,1,21(28)Chr(3,55)"に変換して送信
                    sendStr = sendStr & CalculateSum(sendStr) & endStr

                Else
                    '"00NPW,1,2(40)Chr(3,55)"で送信Failの場合、"00NPW,1,2(30)(Chr(3,55)"で送信
                    sendStr = Chr(2) & device & chnl & cmd & "," & subcmd & "," & data & Chr(3)

                    ' Rebuilds the same frame as the first attempt.
                    sendStr = sendStr & CalculateSum(sendStr) & endStr
                End If
            End If
            '-----↑↑↑------追加したコードr1803 ３カ月点検シーケンスChrコードのエラー処理新規----↑↑↑------------
            i = i + 1
        Loop

    End Function

    ''' <summary>
    ''' A binary-reply counterpart of MakeCmdStrAndSendCmdStr: same framing on fixed channel "02"
    ''' and the same retry limit. It does no header, checksum or flag validation, because Cradle
    ''' fills retBin with bytelen bytes and only its return code is judged. Any non-success code
    ''' triggers a resend of the identical frame.
    ''' </summary>
    Public Overloads Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer

        Dim errmsg As String
        Dim i As Integer
        Dim retCode As Integer
        Dim device As String
        Dim sendStr As String
        Dim cmdstr As String
        Dim chnl As String

        retCode = 0

        device = "00"
        chnl = "02"

        cmdstr = Chr(&H2) & device & chnl & cmd & "," & subcmd & "," & data & Chr(&H3)
        sendStr = cmdstr & CalculateSum(cmdstr) & endStr

        i = 1
        Do
            If i > g_Setting.MaxRetry Then
                ' Over retry time.
                errmsg = "Command " & cmd & " "
                Select Case retCode
                    Case -1
                        errmsg &= "Timeout error"
                    Case -2
                        errmsg &= "Check sum error"
                    Case -3
                        errmsg &= "Response error"
                    Case -4
                        errmsg &= "Header error"
                    Case Else
                        errmsg &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errmsg)
                Return retCode
            Else
                ' Keep sleep initilazied.
                If i > 1 Then
                    ' This retry line shows the channel string where the later result line shows
                    ' Cradle.CommPort.
                    g_MainForm.WriteLogList(2, "#" & chnl & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") ]")
                End If

                g_MainForm.SetPortSignal = True
                retCode = Cradle.SendCommand(sendStr, retBin, bytelen)
                g_MainForm.SetPortSignal = False

                If retCode = Cls_Cradle.COMM_TIMEOUT Then
                    errmsg = "Command " & cmd & " Timeout error"
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errmsg)
                End If
                If ((i > 1) Or (retCode <> Cls_Cradle.COMM_SUCCEED)) Then
                    g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(retCode) & " ]")
                End If

                If retCode = Cls_Cradle.COMM_SUCCEED Then
                    Return retCode
                Else
                    ' Rebuilt from the same inputs, so each retry sends exactly the first frame.
                    cmdstr = Chr(&H2) & device & chnl & cmd & "," & subcmd & "," & data & Chr(&H3)
                    sendStr = cmdstr & CalculateSum(cmdstr) & endStr
                End If
            End If
            i = i + 1
        Loop

    End Function

    ''' <summary>
    ''' Recomputes the checksum over the reply up to and including the first ETX and compares it
    ''' with the two characters just before the final one. This assumes a one-character terminator
    ''' follows the checksum. For STX "0002A1,R,..." ETX "xy" EOT, s1 ends at ETX and s2 is "xy".
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean

        Dim s1 As String
        Dim s2 As String

        ' InStr is 1-based, so its position equals the length needed to include the ETX itself.
        ' With no ETX it returns 0 and s1 is empty.
        s1 = cmdStr.Substring(0, InStr(cmdStr, Chr(3)))
        ' Skips the last character (the terminator) and takes the two before it.
        s2 = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(s1) = s2 Then
            Return True
        End If

        Return False

    End Function

#End Region

#Region "コマンド送信と受信"

#Region "Read"

#Region "ガス濃度"

#Region "プレ演算データ読込"
    ''' <summary>
    ''' Reads the current value of each sensor with command "DN","R". Each 4-digit hex field is
    ''' scaled by the sensor's decimal places into m_NowDensityValue.Read. Returns -5 when the first
    ''' data character is code 6, and -9 if parsing or indexing throws.
    ''' </summary>
    Public Overrides Function NowDensityValueRead() As Integer

        Try

            ' Each method here sets the shared m_CommTimeOut before talking to the device.
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim subcmdstr As String
            Dim datastr As String
            Dim retStr As String
            Dim retcode As Integer

            cmdstr = "DN"
            subcmdstr = "R"
            datastr = ""
            retStr = ""

            retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

            If retcode <> Cls_Cradle.COMM_SUCCEED Then
                Return retcode
            End If

            Dim j As Integer
            Dim tmpVal As Short
            Dim tmpStr As String

            ' response check
            If retStr.Substring(10, 1) <> Chr(6) Then

                '' Get each sensor value
                For j = 1 To SensorCmdCount

                    ' Fields are 4 hex digits plus a comma, so sensor 1 sits at 10..13 and sensor
                    ' 2 at 15..18.
                    tmpStr = retStr.Substring(10 + (j - 1) * 5, 4).Trim

                    If tmpStr <> "*****" Then
                        ' Hex parsing into Short treats the 4 digits as 16-bit two's complement:
                        ' "00FA" gives 250, and values from "8000" up come out negative.
                        tmpVal = Short.Parse(tmpStr, System.Globalization.NumberStyles.HexNumber)
                        ' Divides by 10 per decimal place: 250 with Point 1 gives 25.0, and with
                        ' Point 2 gives 2.5.
                        m_NowDensityValue.Read.SensorValue(j - 1) = tmpVal * (0.1 ^ m_Point.Read.Point(j - 1))
                    Else
                        ' Stores a fixed marker value in place of a reading.
                        m_NowDensityValue.Read.SensorValue(j - 1) = 56797
                    End If
                Next
            Else
                ' A code-6 first data character is reported as -5, and no values are stored.
                Return -5
            End If

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            ' Any exception, such as a reply too short for the Substring calls, is reported as -9.
            Return -9
        End Try


    End Function
#End Region

#Region "低警報"
    ''' <summary>
    ''' Reads the first alarm level with "A1","R". Each hex field is passed to CheckToGasValuePoint
    ''' with the sensor's decimal places, and the result is stored in m_FirstAlarm.Read.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim subcmdstr As String
            Dim datastr As String
            Dim retStr As String
            Dim retcode As Integer

            cmdstr = "A1"
            subcmdstr = "R"
            datastr = ""
            retStr = ""

            retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

            If retcode <> Cls_Cradle.COMM_SUCCEED Then
                Return retcode
            End If

            Dim j As Integer

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                ' The "&H" prefix turns the 4 digits into a VB hex literal string for the
                ' conversion helper.
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                m_FirstAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Writes the first alarm levels with "A1","W" and confirms that the device echoed them. On
    ''' success, m_FirstAlarm.Read is refreshed from the echoed reply, so it holds what the device
    ''' returned rather than the input array. sensorValue needs at least SensorCmdCount entries.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim retry As Integer
            Dim j As Integer
            Dim datastr As String
            Dim i As Integer
            Dim retcode As Integer
            Dim retStr As String
            Dim sepStr As String
            Dim valStr As String
            Dim subcmdstr As String

            cmdstr = "A1"
            subcmdstr = "W"
            datastr = ""
            sepStr = ""

            '' Make data of each sensor value
            For i = 0 To SensorCmdCount - 1
                ' Each value is formatted for sending with its sensor's decimal places, and the
                ' values are joined by commas in sensor order.
                valStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                datastr = datastr & sepStr & valStr
                sepStr = ","
            Next

            retStr = ""
            retry = 1
            Do
                retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

                If retcode <> Cls_Cradle.COMM_SUCCEED Then
                    Return retcode
                End If

                ' The echoed data from offset 10 must match the sent data exactly. A reply shorter
                ' than that makes Substring throw, which returns -9.
                If datastr = retStr.Substring(10, datastr.Length) Then
                    Exit Do
                End If

                ' Mismatches are retried. With MaxRetry 3 the command is sent four times (retry 1
                ' to 4) before -5 is returned, and each send can itself retry inside
                ' MakeCmdStrAndSendCmdStr.
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                ' Parses the confirmed echo with the same offsets as FirstAlarmRead.
                m_FirstAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try

    End Function
#End Region

#Region "高警報"
    ''' <summary>
    ''' Same flow as FirstAlarmRead with command "A2", filling m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim subcmdstr As String
            Dim datastr As String
            Dim retStr As String
            Dim retcode As Integer

            cmdstr = "A2"
            subcmdstr = "R"
            datastr = ""
            retStr = ""

            retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

            If retcode <> Cls_Cradle.COMM_SUCCEED Then
                Return retcode
            End If

            Dim j As Integer

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                m_SecondAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Same echo-verified write as FirstAlarmWrite with command "A2". On success,
    ''' m_SecondAlarm.Read holds the echoed values.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim retry As Integer
            Dim j As Integer
            Dim datastr As String
            Dim i As Integer
            Dim retcode As Integer
            Dim retStr As String
            Dim sepStr As String
            Dim valStr As String
            Dim subcmdstr As String

            cmdstr = "A2"
            subcmdstr = "W"
            datastr = ""
            sepStr = ""

            '' Make data of each sensor value
            For i = 0 To SensorCmdCount - 1
                valStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                datastr = datastr & sepStr & valStr
                sepStr = ","
            Next

            retStr = ""
            retry = 1
            Do
                retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

                If retcode <> Cls_Cradle.COMM_SUCCEED Then
                    Return retcode
                End If

                If datastr = retStr.Substring(10, datastr.Length) Then
                    Exit Do
                End If

                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                m_SecondAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

#Region "STEL"
    ''' <summary>
    ''' Same flow as FirstAlarmRead with command "AS", filling m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim subcmdstr As String
            Dim datastr As String
            Dim retStr As String
            Dim retcode As Integer

            cmdstr = "AS"
            subcmdstr = "R"
            datastr = ""
            retStr = ""

            retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

            If retcode <> Cls_Cradle.COMM_SUCCEED Then
                Return retcode
            End If

            Dim j As Integer

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                m_STELAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Same echo-verified write as FirstAlarmWrite with command "AS". On success, m_STELAlarm.Read
    ''' holds the echoed values.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim retry As Integer
            Dim j As Integer
            Dim datastr As String
            Dim i As Integer
            Dim retcode As Integer
            Dim retStr As String
            Dim sepStr As String
            Dim valStr As String
            Dim subcmdstr As String

            cmdstr = "AS"
            subcmdstr = "W"
            datastr = ""
            sepStr = ""

            '' Make data of each sensor value
            For i = 0 To SensorCmdCount - 1
                valStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                datastr = datastr & sepStr & valStr
                sepStr = ","
            Next

            retStr = ""
            retry = 1
            Do
                retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

                If retcode <> Cls_Cradle.COMM_SUCCEED Then
                    Return retcode
                End If

                If datastr = retStr.Substring(10, datastr.Length) Then
                    Exit Do
                End If

                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                ' Unlike the other parses here, the field is trimmed before the "&H" prefix is
                ' applied.
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4).Trim
                m_STELAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try

    End Function
#End Region

#Region "TWA"
    ''' <summary>
    ''' Same flow as FirstAlarmRead with command "AW", filling m_TWAAlarm.Read. A communication
    ''' failure returns the code from MakeCmdStrAndSendCmdStr, and a parse failure returns -9.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmdstr As String
            Dim subcmdstr As String
            Dim datastr As String
            Dim retStr As String
            Dim retcode As Integer

            cmdstr = "AW"
            subcmdstr = "R"
            datastr = ""
            retStr = ""

            retcode = MakeCmdStrAndSendCmdStr(cmdstr, subcmdstr, datastr, Chr(4), retStr)

            If retcode <> Cls_Cradle.COMM_SUCCEED Then
                Return retcode
            End If

            Dim j As Integer

            '' Get each sensor value
            For j = 1 To SensorCmdCount

                Dim tmpVal As String
                tmpVal = "&H" & retStr.Substring(10 + (j - 1) * 5, 4)
                m_TWAAlarm.Read.SensorValue(j - 1) = g_ClsOther.CheckToGasValuePoint(tmpVal, m_Point.Read.Point(j - 1))

            Next

            Return Cls_Cradle.COMM_SUCCEED

        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#End Region

#End Region

#End Region

End Class
