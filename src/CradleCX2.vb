' Drives one "SDM-CX2" cradle and runs a background thread that watches it and the device docked
' in it. Each command method builds a frame through MakeCmdStrAndSendCmdStr, which adds STX, ETX,
' a checksum and the terminator, then sends, validates and retries, and returns the raw response.
' The caller slices that response from index 10 into inherited fields. Polling picks its mode from
' m_Polling: True runs ConfirmCommPort and CradleCheck on a timer, and False serves the device's
' Download, GoOff or ClearLogs status and then restores True. CradleCheck compares old and new
' device serial numbers to handle insertion, swap and removal, and counts failures into
' CradleStatus.
Imports DockingE2.General
Imports System
Imports System.Data
Imports System.Threading
Imports System.Threading.Thread
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Array
Imports System.Diagnostics
Imports System.Convert
Imports System.Management
Imports Microsoft.Win32

Public Class CradleCX2
    Inherits BaseCradle

    Protected m_ADValueAdd As BaseCommunication.StructureCommandResponse38

#Region "1. Methode for Cradle"

    ''' <summary>
    ''' Cradleを生成する.
    ''' </summary>
    ''' <param name="pt">ポート名.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pt As String)
        ' The base constructor runs first with the port name, and the cradle read below finishes
        ' before the polling thread exists, so no poll can overlap it.
        MyBase.New(pt)
        m_Model = "SDM-CX2"
        'LOG出力
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        'Cradleのデータをフラッシュメモリよりリードする.
        ReadCradle()
        'Cradleを加算する
        BaseCradle.m_Cnt = BaseCradle.m_Cnt + 1
        'ソレノイド個数をセットする
        m_SolenoidCount = 2
        ' m_Polling is set True before the thread starts, so Polling's first pass takes the
        ' timed-polling branch rather than the device-status branch.
        m_Polling = True        'Polling中
        m_PollingThread = New Thread(AddressOf Polling)
        ' A background thread does not keep the process alive at exit, and the loop in Polling
        ' never ends on its own.
        m_PollingThread.IsBackground = True
        ' The name carries m_Address so each cradle's thread can be told apart in a debugger.
        m_PollingThread.Name = "Polling" & m_Address
        m_PollingThread.Start()
    End Sub

    ''' <summary>
    ''' コマンド文字列を生成して、コマンドメッセージを送信する.
    ''' </summary>
    ''' <param name="cmd">コマンド.</param>
    ''' <param name="subcmd">サブコマンド.</param>
    ''' <param name="data">パラメータ.</param>
    ''' <param name="endStr">終端文字列.</param>
    ''' <param name="retStr">レスポンス文字列.</param>
    ''' <returns>0=良好, 0以外=エラー.</returns>
    ''' <remarks></remarks>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        ' STX opens every frame, and SUBCHR (0x1A) is looked for at response index 10, where it
        ' yields -5.
        Const STX As String = ChrW(2)
        Const SUBCHR As String = ChrW(&H1A)
        ' The address "00" and unit "01" are fixed. For cmd "RC" and subcmd "R", the characters
        ' before the data are STX 0 0 0 1 R C , R , which makes 10 characters, so data begins at
        ' index 10, the offset every caller slices from.
        Dim addr As String = "00"
        Dim unit As String = "01"
        Dim ret As Integer = 0
        Dim sndCmdStr, tmpErrStr As String
        Dim retry As Integer

        sndCmdStr = STX & addr & unit & cmd & "," & subcmd & "," & data & ETX      ' 送信コマンド文字列
        ' CalculateSum is taken over everything from STX through ETX, and the terminator (EOT for
        ' every caller here) goes after the sum.
        sndCmdStr = sndCmdStr & CalculateSum(sndCmdStr) & endStr
        ' Each pass sends once, so at most g_Setting.MaxRetry frames go out; with MaxRetry 3 those
        ' are passes 1, 2 and 3.
        For retry = 1 To g_Setting.MaxRetry           ' 1 + Maxリトライ数回送信する
            If retry > 1 Then
                ' Only repeat attempts are announced on log list level 2, before they are sent.
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
            End If

            ' retStr is ByRef and is cleared on each attempt, so a failed try never leaves an
            ' earlier response behind for the caller.
            retStr = ""             ' レスポンス文字列初期化
            ' The port-activity indicator is on only while SendCommand runs.
            g_MainForm.SetPortSignal = True '通信中の信号表示ON
            ret = SendCommand(sndCmdStr, retStr)    ' コマンド送信 
            g_MainForm.SetPortSignal = False '通信中の信号表示OFF

            ' A timeout is logged on every attempt, while the summary after the loop covers only
            ' the last result.
            If ret = -1 Then 'Timeout
                tmpErrStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpErrStr)
            End If
            If ret = 0 Then
                ' The response must be at least 10 characters, start with STX, and repeat the sent
                ' STX, address, unit, command and comma in its first 8 characters; any mismatch
                ' gives -4.
                If retStr.Length < 10 Then
                    ret = -4
                End If
                If retStr.Substring(0, 1) <> STX Then
                    ret = -4
                End If
                If retStr.Substring(0, 8) <> sndCmdStr.Substring(0, 8) Then
                    ret = -4
                End If
            End If
            ' The checksum is checked only when the header passed; a mismatch gives -2.
            If ret = 0 Then     ' radio dataの最後のチェックサムエラーチェック(マニュアルP8)
                If ChechSum(retStr) = False Then
                    ret = -2
                End If
            End If
            If ret = 0 Then
                ' Index 10 is the first data character: NAK there becomes -3 and SUBCHR becomes
                ' -5.
                If retStr.Substring(10, 1) = NAK Then
                    ret = -3
                End If
                If retStr.Substring(10, 1) = SUBCHR Then
                    ret = -5
                End If
            End If

            ' Attempts are logged to both the list and the debug log when they are retries or
            ' fail, so a first-try success stays quiet.
            If retry > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
            End If

            ' Success and -5 end the call at once; -5 is returned without a resend and without the
            ' error summary below.
            If ret = 0 Or ret = -5 Then    ' 再送しない.
                Return ret
            End If
            ' A -2 (checksum) or any other negative code except -1, -3 and -4 makes the next frame
            ' carry NAK in place of the data. A timeout, NAK response, header error or positive
            ' code resends the original data. For example, a -2 followed by a -1 sends data, then
            ' NAK, then data again.
            If ret < 0 And ret <> -1 And ret <> -3 And ret <> -4 Then   ' COMエラー＆TimeoutError以外
                sndCmdStr = STX & addr & unit & cmd & "," & subcmd & "," & NAK & ETX               '備考
                sndCmdStr = sndCmdStr & CalculateSum(sndCmdStr) & endStr
            Else
                sndCmdStr = STX & addr & unit & cmd & "," & subcmd & "," & data & ETX         ' 再送信コマンド文字列
                sndCmdStr = sndCmdStr & CalculateSum(sndCmdStr) & endStr
            End If
        Next

        ' This is reached only after every pass failed. The message uses the last attempt's code,
        ' and any code other than -1 to -4 is reported as a COM error.
        tmpErrStr = "Command " & cmd & " "
        Select Case ret
            Case -1
                tmpErrStr &= "Timeout error"
            Case -2
                tmpErrStr &= "Check sum error"
            Case -3
                tmpErrStr &= "Response error"
            Case -4
                tmpErrStr &= "Header error"
            Case Else
                tmpErrStr &= "COM error"
        End Select
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tmpErrStr)

        Return ret
    End Function

    ''' <summary>
    ''' チェックサムをチェックする.
    ''' </summary>
    ''' <param name="cmdStr">エラーチェックする文字列.</param>
    ''' <returns>True=正常、False=異常.</returns>
    ''' <remarks></remarks>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim str, sumstr As String
        Dim sum0 As Integer

        ' データのSTX～ETX文字列抽出(STX,ETX,SUMも)
        sum0 = InStr(cmdStr, ETX)
        ' InStr is 1-based, so its result used as a length keeps ETX. With ETX at index 12, InStr
        ' returns 13, and the 13 characters kept run from STX through ETX, the same span
        ' CalculateSum covered when sending.
        str = cmdStr.Substring(0, sum0)

        ' 受け取ったコマンドのSUMとデータのSUMをチェック(マニュアルP8)
        sumstr = cmdStr.Substring(cmdStr.Length - 3, 2)
        ' The received sum is the 2 characters just before the last one, which assumes exactly one
        ' terminator character follows the sum; for a 20-character response those are indexes 17
        ' and 18.
        If CalculateSum(str) = sumstr Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "2. Commandメソッド"

    ''' <summary>
    ''' Reads the display data (command EX, R) into m_InstrumentDisplayData, which CradleCheck hands
    ''' to the device's RefreshDisplay.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "EX"
            Const SubCmd As String = "R"
            Const Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            ' A nonzero Integer converts to True, so any error code from the send is passed
            ' straight back.
            If retry Then Return retry
            ' Keeps everything after the 10-character header minus the last 4 characters (ETX, two
            ' sum characters, terminator). A 20-character response yields indexes 10 to 15, which
            ' is 6 characters.
            m_InstrumentDisplayData = retStr.Substring(10, Len(retStr) - 14)
            Return 0                                    '良好
        Catch ex As Exception
            ' Any exception, such as a Substring past the end of a short response, is reported as
            ' -9; every command method here does the same.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes display data (command EX, W) and requires an ACK at index 10; the data defaults to
    ''' "01".
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim retStr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "EX"
            Const SubCmd As String = "W"
            Dim Data As String = dat
            retStr = ""
            retry = 1
            ' This outer loop resends when a validated response is not ACK. With MaxRetry 3 it
            ' tries 4 times and returns -5 after the fourth non-ACK, and each try can itself make
            ' up to MaxRetry sends.
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
                ' Transmission errors return at once; only the non-ACK case loops.
                If result Then Return result                  '0以外にてエラー
                If ACK = retStr.Substring(10, 1) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 電磁弁制御状態をリードする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            ' The field is cleared first, so a failed read leaves Nothing rather than an older
            ' value.
            m_ElectromagneticValveControl.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "BC"
            Const SubCmd As String = "R"
            Const Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            ' The whole response, frame characters included, is stored, not only the data field.
            m_ElectromagneticValveControl.Read = retStr     '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends valveOpenFlag with command BC, W and accepts the reply only when its data field echoes
    ''' the flag, resending up to MaxRetry+1 times before returning -5.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(valveOpenFlag As String) As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim retStr As String
        Try
            m_ElectromagneticValveControl.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "BC"
            Const SubCmd As String = "W"
            Dim Data As String = valveOpenFlag
            retStr = ""
            retry = 1
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
                If result Then Return result                  '0以外にてエラー
                ' The response at index 10 must repeat Data character for character; sending "10"
                ' needs "10" at indexes 10 and 11.
                If Data = retStr.Substring(10, Data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop
            m_ElectromagneticValveControl.Write = retStr     '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Asks the cradle what is docked (command RC, R) and stores the 7-character field at index 10,
    ''' trimmed. CradleCheck treats "NOTUSED" and "BUSY" as no device and anything else as a device
    ''' present; Polling also sends this command when the link has been idle.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            ' The field stays Nothing on failure. In VB string comparison Nothing equals neither
            ' "NOTUSED" nor "BUSY", which CradleCheck's error path relies on.
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "RC"
            Const SubCmd As String = "R"
            Const Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            m_DeviceConnectionConfirm.Read = retStr.Substring(10, 7).Trim       '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' LED状態を読む
    ''' </summary>
    ''' <param name="position"></param>
    ''' <returns>0=OK, 0以外=NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function CradleLEDRead(position As EnumLEDPosition) As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_CradleLED.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "RK"
            Const SubCmd As String = "R"
            ' The enum is implicitly converted to its numeric text, which becomes the data field.
            Dim Data As String = position
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            ' One status character at index 10 is stored, and CradleCheck compares it with
            ' EnumLED.BLINK_ORANGE.
            m_CradleLED.Read = retStr.Substring(10, 1)  '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sets one LED with data "position,led" (command RK, W) and loops until the cradle echoes that
    ''' data, up to MaxRetry+1 tries before returning -5.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(Led As EnumLED, position As EnumLEDPosition) As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim retStr As String
        Try
            m_CradleLED.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "RK"
            Const SubCmd As String = "W"
            ' Both enums become their numeric text: a position of value 1 and an LED of value 3
            ' would give "1,3".
            Dim Data As String = position & "," & Led
            retStr = ""
            retry = 1
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
                If result Then Return result                  '0以外にてエラー
                ' The whole "position,led" text must come back starting at index 10.
                If Data = retStr.Substring(10, Data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop
            m_CradleLED.Read = retStr.Substring(10, 1)  '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 診断用ポンプ状態を読む
    ''' </summary>
    ''' <returns>0=OK, 0以外=NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_BalvePompCradle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "BP"
            Const SubCmd As String = "R"
            Dim Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            ' One pump-state character at index 10 is kept, with spaces trimmed.
            m_BalvePompCradle.Read = retStr.Substring(10, 1).Trim   '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 診断用ポンプ状態を書く
    ''' </summary>
    ''' <param name="value">書く値.</param>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function BalvePompCradleWrite(value As Integer) As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_BalvePompCradle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "BP"
            Const SubCmd As String = "W"
            ' The Integer is implicitly converted to its decimal text, so 0 is sent as "0".
            Dim Data As String = value
            retStr = ""
            ' The frame is sent once with no echo check, unlike the other write commands here, and
            ' the first reply data character is stored as the current state.
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            m_BalvePompCradle.Read = retStr.Substring(10, 1).Trim   '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' シリアル番号をリードする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function SerialNumberRead() As Integer
        Dim retry As Integer
        Dim cmd, subCmd, dat, ret As String
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            cmd = "IN"
            subCmd = "R"
            dat = ""
            ret = ""
            retry = MakeCmdStrAndSendCmdStr(cmd, subCmd, dat, EOT, ret)
            If retry Then Return retry                  '0以外にてエラー
            ' An all-blank 20-character serial is replaced by 20 dashes, so Read is not left
            ' Nothing after a successful call; Polling re-reads the cradle only while such a value
            ' is Nothing.
            If ret.Substring(10, 20).Trim = "" Then             ' 本体のシリアル番号が無いとき、
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = ret.Substring(10, 20)         '成功の時、ret = シリアル番号
            End If
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' シリアル番号をライトする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim cmd, subCmd, dat, ret As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            cmd = "IN"
            subCmd = "W"
            ' The serial is padded to the 20-character width SerialNumberRead expects, so the echo
            ' comparison covers all 20. A longer serial is sent unchanged and compared at its own
            ' length.
            dat = sno.PadRight(20)
            ret = ""
            retry = 1
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(cmd, subCmd, dat, EOT, ret)
                If result Then Return result                  '0以外にてエラー
                If dat = ret.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop

            ' The stored value is the cradle's echo, not sno.
            m_SerialNumber.Read = ret.Substring(10, 20)         '成功の時、ret = シリアル番号
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' ROM番号をリードする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function RomNumberRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)

            Const Cmd As String = "VP"
            Const SubCmd As String = "R"
            Const Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            ' Takes the 5-character field at index 10, trimmed.
            m_RomNumber.Read = retStr.Substring(10, 5).Trim     '成功の時、文字列抽出
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' SUMチェックをリードする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function SUMValueRead() As Integer
        Dim retry As Integer
        Dim cmd, subCmd, dat, ret As String
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            cmd = "VS"
            subCmd = "R"
            dat = ""
            ret = ""
            retry = MakeCmdStrAndSendCmdStr(cmd, subCmd, dat, EOT, ret)
            If retry Then Return retry                  '0以外にてエラー
            ' The cradle may answer ACK instead of a value. Then "----" is stored so Read is not
            ' Nothing; otherwise the 4 characters at index 10 are stored.
            If ret.Substring(10, 1) <> ACK Then            ' SUM値をセットする
                m_SUMValue.Read = ret.Substring(10, 4)
            Else                                        ' ACKの時
                m_SUMValue.Read = "----"
            End If

            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 充電状手をリードする.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ChargeStateRead() As Integer
        Dim retry As Integer
        Dim retStr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "JB"
            Const SubCmd As String = "R"
            Const Data As String = ""
            retStr = ""
            retry = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
            If retry Then Return retry                  '0以外にてエラー
            ' The previous state is saved before it is overwritten so callers can compare old and
            ' new. If parsing below throws, LastState has already moved while State keeps its old
            ' value.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(retStr.Substring(10, 1))
            ' State is the digit at index 10, index 11 is skipped, and indexes 12 to 15 are read
            ' as hexadecimal through the "&H" prefix, so "012C" gives 300. A non-numeric field
            ' throws and returns -9.
            m_ChargeState.Sec = CInt("&H" & retStr.Substring(12, 4))
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' チャージスタートを指示する.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ChargeStart() As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim retStr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "JB"
            Const SubCmd As String = "S"
            Const Data As String = ""
            retStr = ""
            retry = 1
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
                If result Then Return result                  '0以外にてエラー
                ' With Data empty, the echo comparison takes zero characters and always matches,
                ' so the loop ends after the first successful send.
                If Data = retStr.Substring(10, Data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' チャージストップを指示する.
    ''' </summary>
    ''' <returns>0 = OK, 0以外　=　NG.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ChargeStop() As Integer
        Dim retry As Integer
        Dim result As Integer
        Dim retStr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA          ' Communication Timeout (Long)
            Const Cmd As String = "JB"
            Const SubCmd As String = "E"
            Const Data As String = ""
            retStr = ""
            retry = 1
            Do                                          ' 1 + Maxリトライ数回送信する
                result = MakeCmdStrAndSendCmdStr(Cmd, SubCmd, Data, EOT, retStr)
                If result Then Return result                  '0以外にてエラー
                ' As in ChargeStart, the empty echo always matches, so one successful exchange is
                ' enough.
                If Data = retStr.Substring(10, Data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop
            Return 0                                    '良好
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "3. Polling"

    ''' <summary>
    ''' This is the thread body started by the constructor. It loops for the life of the process and
    ''' ends only when an exception reaches the outer Catch.
    ''' </summary>
    Friend Sub Polling()
        Dim retry As Integer
        Dim str As String
        Dim Downloading As Boolean
        Dim nextDateTime As Date

        ' Waits 3 seconds before the first pass.
        Sleep(3000)
        Try
            ' Starting at Now makes the first timed poll happen on the first pass.
            nextDateTime = Now                 ' pollingタイム
            Do While True
                ' True selects timed polling. False means a device operation is pending, and the
                ' Else branch serves it.
                If m_Polling = True Then      ' Pollingモード
                    If Now >= nextDateTime Then  'タイムアウトの時,Pollingする
                        ' CradleCheck runs only when this port is still found under the USB
                        ' device's registry entry, and the next poll time is set either way.
                        If ConfirmCommPort() Then
                            ' The cradle is re-read while serial, ROM or SUM value is still
                            ' Nothing, as after a failed read; the dash placeholders from the read
                            ' methods count as present.
                            If Me.SerialNumber.Read Is Nothing OrElse Me.RomNumber.Read Is Nothing OrElse Me.SUMValue.Read Is Nothing Then
                                Me.ReadCradle()
                            End If
                            Me.CradleCheck()
                        End If
                        ' The interval is measured from the end of this pass, so a slow
                        ' CradleCheck pushes the next poll later.
                        nextDateTime = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else                        ' 個別コマンドモード
                    ' Device's status is read on each pass. If Device is Nothing or the status
                    ' matches none of the branches, m_Polling stays False.
                    If Not Device Is Nothing Then       ' デバイスつながっているとき
                        ' Download: both LEDs blink, then DownloadLogs runs. Any exception is
                        ' discarded, and Finally returns m_Polling to True.
                        If (Device.Status = BaseDevice.EnumStatus.Download) Then    ' ダウンロード中のとき
                            Try
                                g_MainForm.RefreshDeviceList()
                                ' CradleランプLED青(.BLINK_ORANGE),ブレス(.BUMP)ランプLED青(.BLINK_ORANGE)点滅
                                retry = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                ' LED failures are reported on the list but do not stop the
                                ' download.
                                If retry Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, str)
                                End If
                                retry = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If retry Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, str)
                                End If
                                Device.DownloadLogs()
                            Catch ex As Exception

                            Finally
                                m_Polling = True
                            End Try
                        ElseIf (Device.Status = BaseDevice.EnumStatus.GoOff) Then   ' 電源を消すとき
                            Try
                                ' Only a successful PowerOffWrite removes the device from
                                ' g_Cradles, clears Device and turns both LEDs off; a failure just
                                ' logs, and Device stays in place.
                                retry = Device.PowerOffWrite()
                                If retry Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, str)
                                Else
                                    ' デバイス切断しました
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Me.Device.SerialNo))
                                    g_MainForm.WriteLogList(1, str)
                                    g_Cradles.RemoveDeviceByID(Me.Device.ID)
                                    Me.Device = Nothing
                                    g_MainForm.RefreshDeviceList()
                                    ' LED消灯
                                    retry = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                    If retry Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                        g_MainForm.WriteLogList(1, str)
                                    End If
                                    retry = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)    ' ブレスLED消灯
                                    If retry Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                        g_MainForm.WriteLogList(1, str)
                                    End If
                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf (Device.Status = BaseDevice.EnumStatus.ClearLogs) Then   ' ダウンロードOK,ログクリア要求のとき
                            Try
                                ' CradleランプLED青(.BLINK_ORANGE),ブレス(.BUMP)ランプLED青(.BLINK_ORANGE)点滅
                                retry = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If retry Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, str)
                                End If
                                retry = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If retry Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, str)
                                End If
                                str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Me.Device.SerialNo))
                                g_MainForm.WriteLogList(1, str)
                                ' Sends the log clear after both LEDs are set blinking and the
                                ' start message is logged.
                                retry = Device.DataLogClearExec()       'クリア確認.
                                ' If the clear command fails, the status becomes Standby, so the
                                ' wait loop below exits on its first check.
                                If retry Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Me.Device.SerialNo))
                                    g_MainForm.WriteLogList(1, str)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If

                                ' Checks CheckComplete("XC") once a second. On completion it logs,
                                ' sets auto power-off WaitingTimeForAutoPowerOff seconds ahead,
                                ' sets Standby and lights both LEDs orange. The loop ends only
                                ' when the status is no longer ClearLogs.
                                Do While True
                                    Downloading = Device.CheckComplete("XC")
                                    If Downloading Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Me.Device.SerialNo))
                                        g_MainForm.WriteLogList(1, str)      ' ダウンロード正常終了しました.
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                        ' LEDオレンジライト&ブレスのLEDオレンジライト
                                        retry = Me.CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
                                        If retry Then
                                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                            g_MainForm.WriteLogList(1, str)
                                        End If
                                        retry = Me.CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
                                        If retry Then
                                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.SerialNumber.Read)
                                            g_MainForm.WriteLogList(1, str)
                                        End If
                                    End If
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then
                                        Exit Do
                                    End If
                                    Thread.Sleep(1000)
                                Loop
                            Catch ex As Exception

                            Finally
                                m_Polling = True
                            End Try
                        End If

                        ' In this mode, once 58 seconds pass since the last send, a
                        ' connection-confirm command goes out. The log shows the idle time and
                        ' characters 1 to 9 of LastCommand, the header after STX, such as
                        ' "0001RC,R,".
                        If Me.LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(Me.LastSendTime).ToString & " " & Me.LastCommand.Substring(1, 9))
                            retry = Me.DeviceConnectionConfirmRead()
                        End If
                    End If

                End If
                ' Paces the loop at about 10 passes per second in both modes.
                Thread.Sleep(100)
            Loop
        Catch ex As Exception
            ' Any exception that escapes ends the loop and with it the thread, so polling for this
            ' cradle stops after this log.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Cradleから通信文を受け取る.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CradleCheck()
        Dim ret As Integer
        Dim statusTmp As EnumErrString
        Dim str As String
        ' deviceTmp snapshots Device once, so the pass works on one object even if Device is
        ' reassigned. tmp holds the probe device created below with ID -1.
        Dim deviceTmp As BaseDevice = Nothing
        Dim tmp As CX2 = Nothing
        Dim cradleTmp As BaseCradle = Nothing
        Dim tmpDeviceSno As String = ""
        Dim tmpNewSno As String = ""
        Dim deviceConnectionConfirmR As String = ""
        Try
            ' デバイスあり & status=Download
            If Device IsNot Nothing Then
                deviceTmp = Device
                tmpDeviceSno = deviceTmp.SerialNo
                ' During a download the device's Model stands in for the confirm result, so no RC
                ' command is sent and the pass goes straight to the device path.
                If deviceTmp.Status = BaseDevice.EnumStatus.Download Then
                    deviceConnectionConfirmR = deviceTmp.Model
                Else
                    deviceConnectionConfirmR = ""
                End If
            Else
                deviceTmp = Nothing
                tmpDeviceSno = ""
                deviceConnectionConfirmR = ""
            End If

            ' The error string is reset at the start of every pass; the duplicate-serial path sets
            ' it again.
            statusTmp = Me.CradleErrString
            Me.CradleErrString = EnumErrString.Standby    ' とりあえずエラー解除

            ' EnablePolling 0 ends the pass here and at each later check, and Exit Sub inside Try
            ' still runs the Finally block.
            If EnablePolling = 0 Then Exit Sub
            If deviceConnectionConfirmR = "" Then                     ' デバイス未登録の時、
                ret = DeviceConnectionConfirmRead()             ' デバイス登録があるか調べる
                If ret Then
                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                    ' Err.Raise throws into the Catch Exception block below, which re-checks the
                    ' connection and may count the failure.
                    Err.Raise(vbObjectError + 513, , str)
                End If
                deviceConnectionConfirmR = DeviceConnectionConfirm.Read
            End If

            ' デバイス未登録でない時
            If (deviceConnectionConfirmR = "NOTUSED") = False And (deviceConnectionConfirmR = "BUSY") = False Then
                If EnablePolling = 0 Then Exit Sub
                ' A fresh CX2 is built on each pass as a probe, and its ID -1 lets the Catch
                ' blocks remove it from g_Cradles.
                tmp = New CX2
                tmp.Cradle = Me
                tmp.ID = -1
                tmp.datetimeTmp = Now()
                ' Reads the docked device's serial number through this cradle.
                ret = tmp.SerialNumberRead()       ' CradleにデバイスがつながってるかRead

                If ret Then
                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address)
                    Err.Raise(vbObjectError + 513, , str)
                End If

                cradleTmp = g_Cradles.cradleByDeviceSerialNo(tmp.SerialNumber.Read)
                ' If a cradle on a different port already holds this serial, the probe is dropped,
                ' Device is cleared and the pass ends with DuplicateSerialNo.
                If cradleTmp IsNot Nothing AndAlso cradleTmp.PortName <> PortName Then
                    ' 既にリストにあるシリアルナンバーと同じであればnewを解除してエラー
                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(tmp.SerialNumber.Read))
                    g_MainForm.WriteLogList(1, str)
                    tmp = Nothing
                    Me.Device = tmp
                    cradleTmp = Nothing
                    Me.CradleErrString = EnumErrString.DuplicateSerialNo
                    g_MainForm.RefreshDeviceList()
                    Err.Raise(vbObjectError + 513, , str)
                Else
                    ' デバイスにエラーがなければシリアルナンバーを得る
                    tmp.SerialNo = tmp.SerialNumber.Read
                    tmpNewSno = tmp.SerialNumber.Read
                End If

                If EnablePolling = 0 Then Exit Sub          ' デバイスの確認中に他の処理が入っていたら終了
                ' Three cases by serial: no previous device but a new serial means first
                ' insertion, two different serials mean a swap handled by deleting the old object,
                ' and equal serials mean the same device, downloading or idle.
                If tmpDeviceSno = "" And tmpNewSno <> "" Then    ' 初めてデバイスが挿されたとき,
                    ' The probe becomes the cradle's Device, and the cradle's display data, when
                    ' readable, is copied to it before Prepare_read.
                    Me.Device = tmp
                    ret = Me.InstrumentDisplayRead
                    If ret = 0 Then
                        tmp.RefreshDisplay(m_InstrumentDisplayData)
                    End If
                    tmp.Prepare_read()
                ElseIf tmpDeviceSno <> "" And tmpNewSno <> "" And tmpNewSno <> tmpDeviceSno Then
                    ' 挿してあったデバイスが抜かれて違うデバイスが挿されたとき,
                    Me.Delete_object(tmpDeviceSno)
                ElseIf tmpDeviceSno <> "" And tmpNewSno <> "" And tmpNewSno = tmpDeviceSno Then
                    ' 何も操作をしていない場合、同じデバイスなのでDo nothing.

                    tmp = Nothing
                    ' The download path runs only in timed polling mode; otherwise the idle path
                    ' does battery and auto power-off handling.
                    If m_Polling And deviceTmp.Status = BaseDevice.EnumStatus.Download Then  ' その他のコマンド実行中でなければ
                        ' Elapsed time since deviceTmp.datetimeTmp is logged as mm:ss from only
                        ' the minute and second components, so 3725 seconds shows as "02:05".
                        Dim timeLag As TimeSpan = Now.Subtract(deviceTmp.datetimeTmp)
                        g_AppLog.WriteLine(AppLog.EnumLogMode.COMMAND, "Download GX->DM (" + deviceTmp.SerialNo + ") " & _
                                            Format(timeLag.Minutes, "00") & ":" & Format(timeLag.Seconds, "00"))

                        ' The pump write of 0 goes first, and a failure aborts the download
                        ' through the Catch path.
                        ret = deviceTmp.BalvePompWrite(0)
                        If ret <> 0 Then
                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address)
                            Err.Raise(vbObjectError + 513, , str)
                        End If

                        ret = InstrumentDisplayRead()
                        If ret = 0 Then
                            deviceTmp.RefreshDisplay(m_InstrumentDisplayData)
                        End If

                        'ダウンロード実行.
                        ret = deviceTmp.getAllParameter()             ' ログデータを読む
                        ' A nonzero result from reading the logs aborts the pass with the old
                        ' serial in the message.
                        If ret Then
                            ' Device.getAllParameter()中に抜けた!
                            ' どこかでCommErrorが起きたがExceptionがthrowされなかった.
                            ' 他にexceptionがthrowされたかもしれない
                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), tmpDeviceSno)
                            Err.Raise(vbObjectError + 513, , str)
                        Else

                            ' Logs are cleared only when the device reports Downloaded and
                            ' ClearLogAfterStored is set. The status is ClearLogs during the clear
                            ' and becomes Standby after the completion wait.
                            If deviceTmp.Downloaded And g_Setting.ClearLogAfterStored Then
                                ' 自動データ登録(データログクリアー)のとき クリアコマンドを送る.
                                str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), tmpNewSno)
                                g_MainForm.WriteLogList(1, str)
                                deviceTmp.Status = BaseDevice.EnumStatus.ClearLogs

                                ret = deviceTmp.DataLogClearExec()       'クリア確認.
                                If ret Then
                                    str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), deviceTmp.SerialNo)
                                    g_MainForm.WriteLogList(1, str)    'デバイスのLogのクリアに失敗しました
                                Else
                                    ' Polls CheckComplete("XC") once a second with no time limit
                                    ' on this polling thread, before AutoCheck runs.
                                    Do While True
                                        If deviceTmp.CheckComplete("XC") Then
                                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), deviceTmp.SerialNo)
                                            g_MainForm.WriteLogList(1, str)      ' ダウンロード正常終了しました.
                                            Exit Do
                                        End If
                                        Thread.Sleep(1000)
                                    Loop
                                    deviceTmp.Status = BaseDevice.EnumStatus.Standby
                                End If

                            End If

                            AutoCheck(deviceTmp)         '自動診断する
                        End If

                        ' A completed download restores STS_NORMAL unless the cradle is in
                        ' STS_FAILURE, and clears the error count.
                        If CradleStatus <> BaseCradle.EnumStatus.STS_FAILURE Then
                            CradleStatus = BaseCradle.EnumStatus.STS_NORMAL     '正常
                        End If
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                    Else
                        If Me.EnablePolling = 0 Then Exit Sub         ' デバイスの確認中に他の処理が入っていたら終了
                        ' For the same idle device, battery and charge handling runs first and
                        ' auto power-off second, each skipped once EnablePolling reads 0.
                        BatteryCheck(deviceTmp)  ' バッテリーチェック、充電モード
                        If EnablePolling = 0 Then Exit Sub            ' テスト実行中ならexit
                        AutoPowerOff(deviceTmp)   '自動パワーオフ
                        If EnablePolling = 0 Then Exit Sub            ' テスト実行中ならexit
                    End If
                End If

            Else        ' デバイスがつながっていないCradle.
                ' With nothing docked, a remembered serial means the device was removed, so its
                ' object is deleted and the cradle reset to normal.
                If tmpDeviceSno <> "" Then
                    Delete_object(tmpDeviceSno)
                    Me.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL     '正常
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                Else
                    g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
                End If
                ' Both LEDs are turned off only when BUMP and then CAL read blinking orange; CAL
                ' is read only if BUMP blinks.
                CradleLEDRead(EnumLEDPosition.BUMP)
                If CradleLED.Read = EnumLED.BLINK_ORANGE Then       ' 点滅のとき、
                    CradleLEDRead(EnumLEDPosition.CAL)
                    If CradleLED.Read = EnumLED.BLINK_ORANGE Then
                        Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)     ' CradleランプLED消灯
                        Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)    ' ブレスLED消灯
                    End If
                End If
            End If

            ' A pass that gets here without an exception clears an earlier STS_ERROR.
            If CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                CradleStatus = BaseCradle.EnumStatus.STS_NORMAL     '正常
                CradleErrorCount = 0
                g_MainForm.RefreshDeviceList()
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleCX2")
            End If
        Catch ex As ThreadAbortException        ' ThreadAbortException =Threadをアボートするとき・Threadエラーが起きた時
            ' On thread abort only the probe is removed; the runtime rethrows ThreadAbortException
            ' at the end of this block.
            If tmp IsNot Nothing Then
                g_Cradles.RemoveDeviceByID(-1)            'ダミーデバイスを消す
                tmp = Nothing
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            If tmp IsNot Nothing Then
                g_Cradles.RemoveDeviceByID(-1)            'ダミーデバイスを消す
                tmp = Nothing
            End If

            ' A pass stopped for another operation is logged but not counted as a failure.
            If EnablePolling = 0 Then Exit Sub

            ' LastCommand is saved and restored around the confirm command, so the command that
            ' failed stays recorded.
            str = LastCommand
            ret = DeviceConnectionConfirmRead()       ' Cradle接続確認コマンド.
            deviceConnectionConfirmR = DeviceConnectionConfirm.Read
            LastCommand = str
            ' A device still docked counts as a failure. A failed confirm leaves Read Nothing,
            ' which matches neither word and so also counts. Otherwise the devices are set to
            ' Standby.
            If (deviceConnectionConfirmR = "NOTUSED") = False And (deviceConnectionConfirmR = "BUSY") = False Then
                Me.CradleErrorCount += 1
            Else
                If deviceTmp IsNot Nothing Then deviceTmp.Status = BaseDevice.EnumStatus.Standby
                If tmp IsNot Nothing Then tmp.Status = BaseDevice.EnumStatus.Standby
            End If

        Finally
            ' Once failures exceed TimeOutB, the cradle becomes STS_ERROR and the count is held at
            ' TimeOutB+1; with TimeOutB 3 the fourth counted failure trips it. This check runs on
            ' every pass, so the message repeats while the count stays above TimeOutB.
            If Me.CradleErrorCount > g_Setting.TimeOutB Then
                Me.CradleErrorCount = g_Setting.TimeOutB + 1            ' インクリメントしない...
                str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort)
                g_MainForm.WriteLogList(1, str)
                Me.CradleStatus = BaseCradle.EnumStatus.STS_ERROR    '本体未接続
                g_MainForm.RefreshDeviceList()
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleCX2")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' ポートナンバーを再確認する.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function ConfirmCommPort() As Boolean
        'USBデバイスのポートナンバーを再確認する.
        Dim s As String
        ' The result stays False unless a matching PortName is found; an exception leaves it as it
        ' was when thrown.
        Dim ret As Boolean = False
        Dim pnp_id As String
        Dim i, idx As Integer
        Dim pnp_id2 As String
        Dim RegPath As String = ""
        Dim hklm As RegistryKey
        Dim rValueNames As String()
        s = ""

        Try
            ' UsbRegistryLock serializes this enumeration and registry read with any other code
            ' holding the same lock.
            SyncLock UsbRegistryLock
                For Each queryObj As String In UsbDependents()
                    pnp_id = queryObj.ToUpper
                    ' InStr is 1-based and returns 0 when the text is absent, so If idx holds only
                    ' when the marker appears.
                    idx = InStr(pnp_id, "\VID_23B1&PID_0005\")
                    If idx Then
                        ' The kept text starts one character past the end of the 19-character
                        ' marker, and its last character is dropped: with the marker at position
                        ' 6, the text starts at position 26. The result is the instance key used
                        ' in the registry path.
                        pnp_id2 = Mid(pnp_id, idx + Len("\VID_23B1&PID_0005\") + 1)
                        pnp_id2 = Mid(pnp_id2, 1, Len(pnp_id2) - 1)
                        ' The port assigned to that instance is read from its Device Parameters
                        ' key.
                        RegPath = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0005\\" & pnp_id2 & "\Device Parameters"
                        hklm = Registry.LocalMachine.OpenSubKey(RegPath)
                        If Not hklm Is Nothing Then
                            rValueNames = hklm.GetValueNames()
                            For i = 0 To rValueNames.GetUpperBound(0)
                                ' A match is an equal registry PortName and this cradle's
                                ' m_CommPort; every instance is checked, and one match is enough.
                                If rValueNames(i) = "PortName" Then
                                    s = hklm.GetValue(rValueNames(i))
                                    If m_CommPort = s Then
                                        ret = True
                                    End If
                                End If
                            Next
                            hklm.Close()
                        End If
                    End If
                Next
            End SyncLock

        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
        Catch ex As ManagementException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            ' A management query failure is also written to the list, using message Message000.
            s = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, s)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        ' A port that is not found is only logged at debug level, and Polling skips CradleCheck
        ' for that pass.
        If ret = False Then
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & m_Address & " Not found ???")
        End If

        Return ret

    End Function


#End Region

End Class
