' Carries out request/response commands with the cradle over a text protocol. Each command method
' sets the shared m_CommTimeOut from g_Setting.TimeOutA, builds a two-letter command code, a mode
' letter (R, W, S or E) and a data field, and passes them to MakeCmdStrAndSendCmdStr; the reply is
' then read back through cmdStr. Replies are mostly parsed from character index 10 onward, as an
' ACK (Chr(6)) check, an echo of the sent data, or fixed-width fields. Parsed values go into
' member fields that the properties here return. Most command methods return 0 on success, pass a
' nonzero sender code through unchanged, return -5 (or -3) when the device does not confirm, and
' return -9 when an exception is caught.
Option Strict Off
Option Explicit On
Partial Public Class CradleGX3R
	Inherits BaseCradle
    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Private Function Cmd2Ip(ByVal data As String) As String
        Dim str As String = ""
        Dim FIELD As Array
        Try
            FIELD = Split(data, ",")
            str = CStr(Val(FIELD(0))) + "." + CStr(Val(FIELD(1))) + "." + _
                    CStr(Val(FIELD(2))) + "." + CStr(Val(FIELD(3)))

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return str
    End Function
    '---------------------------------------------------------------------------
    Private Function Ip2Cmd(ByVal data As String) As String
        Dim str As String = ""
        Dim FIELD As Array
        Try
            FIELD = Split(data, ".")
            str = CStr(FIELD(0)).PadLeft(3, "0"c) + "," + CStr(FIELD(1)).PadLeft(3, "0"c) + "," + _
                    CStr(FIELD(2)).PadLeft(3, "0"c) + "," + CStr(FIELD(3)).PadLeft(3, "0"c)

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return str
    End Function
    '---------------------------------------------------------------------------
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        ' InStr is 1-based while Substring takes a length, so the length equals the Chr(3)
        ' position and the slice runs from the start up to and including Chr(3). With no Chr(3),
        ' InStr gives 0 and the slice is empty.
        Dim sum As String = cmdStr.Substring(0, InStr(cmdStr, Chr(3)))
        ' The received checksum is the two characters just before the final character; for a
        ' 20-character reply that is indices 17 and 18. There is no Try here, so a reply shorter
        ' than three characters throws to the caller.
        Dim Check As String = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(sum) = Check Then
            Return True
        Else
            Return False
        End If
    End Function
    '---------------------------------------------------------------------------
    Public ReadOnly Property isPCDisp() As Boolean
        Get
            ' True only after the last PCDisp call asked for start mode and received an ACK.
            Return m_PCDisp
        End Get
    End Property
    '---------------------------------------------------------------------------
    Friend Function PCDisp(ByVal mode As Boolean) As Integer
        Try
            ' Cleared before sending, so any failure, exception or non-ACK reply leaves the flag
            ' False.
            m_PCDisp = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "PC"
            Dim wr As String
            If mode = True Then
                ' S requests the start and E the end of the mode; the data field is empty in both
                ' cases.
                wr = "S"
            Else
                wr = "E"
            End If
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Index 10 is the first payload character of the reply. An ACK there is the only
            ' success case; anything else returns -5 with the flag already cleared.
            If cmdStr.Substring(10, 1) = Chr(6) Then
                If mode = True Then
                    m_PCDisp = True
                Else
                    m_PCDisp = False
                End If
                Return 0
            End If
            Return -5
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V3
    '     内容:リ゙ェクター起動時異状発生物質取得
    '     引数:RS,W,data（２）,CR
    '   戻り値：RS,R,セレクトボタン1,セレクトボタン2,CR
    '---------------------------------------------------------------------------
    Friend Function ReGet() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "RS"
            Dim wr As String
            wr = "W"
            Dim data As String = ""
            Dim cmdStr As String = ""

            ' Sends RS with mode W and an empty data field; only an ACK at reply index 10 counts
            ' as success.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            If cmdStr.Substring(10, 1) = Chr(6) Then
                Return 0
            End If
            ' -3 is returned here for a missing ACK, where the other ACK checks in this file use
            ' -5.
            Return -3
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '===========================================================================
    '   コマンド：V4
    '      内容：LCDディスプレイ表示内容を読み込み
    '      注釈：1行11文字固定表示　3行
    '            　改行コードは、CRコントロールキャラクタ（0D）
    '   戻り値：
    '          正常：EX,ディスプレイ内容（33文字）,CR
    '          異常：空文字列
    '===========================================================================
    Friend Overrides Function InstrumentDisplayRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "EX"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            '---------------------------------------------------------------------------
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Drops the first 10 and the last 4 characters of the reply. A 47-character reply
            ' leaves 33 characters, the three 11-character display lines noted above. A reply
            ' shorter than 14 characters gives a negative length, throws, and returns -9.
            m_InstrumentDisplayData = cmdStr.Substring(10, Len(cmdStr) - 14)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '===========================================================================
    '   コマンド：V5
    '      内容：リフレッシュモードへの移行、ディスプレイの画面更新
    '   戻り値：
    '          正常：なし
    '          異常：SE,ER,ERRORCode,CR 
    '===========================================================================
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "EX"
            Dim wr As String
            wr = "W"
            ' The optional argument defaults to "01" when the caller gives none.
            Dim data As String = dat
            Dim cmdStr As String = ""
            '---------------------------------------------------------------------------
            Dim cnt As Integer = 1
            Dim ret As Integer
            ' Each pass resends the same request. With MaxRetry = 2, the check runs at cnt 1, 2
            ' and 3, so three sends are made before -5 is returned when no ACK arrives; with
            ' MaxRetry = 0 only one send is made.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                If Chr(6) = cmdStr.Substring(10, 1) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt = cnt + 1
            Loop
            ' The 500 ms pause runs only after an ACK, so the caller is held for that time before
            ' it can issue its next command.
            Threading.Thread.Sleep(500)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V7
    '     内容:電磁弁制御読込
    '     引数:SV,R,,CR
    '   戻り値:
    '          正常：SV,R,"Valve open flag",CR
    '          異常：SE,ERR,ERRORCode,CR 
    '                 "Valve open flag" 0:CLOSE 1:OPEN
    '---------------------------------------------------------------------------
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Try
            ' Cleared first, so a failed exchange leaves Nothing rather than the previous reply.
            m_ElectromagneticValveControl.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "SV"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' The whole raw reply is stored, not only the flag field, so readers of Read must
            ' locate the flag in it themselves.
            m_ElectromagneticValveControl.Read = cmdStr
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V8
    '     内容:電磁弁制御書込
    '     引数:SV,W,data（1)<CR>
    '               (1)：0 : Close  1：Open
    '   戻り値:
    '          正常：SV,W,<CR>
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Try
            ' Cleared first, so Write holds a reply only after a confirmed exchange.
            m_ElectromagneticValveControl.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "SV"
            Dim wr As String
            wr = "W"
            Dim data As String = valveOpenFlag
            Dim cmdStr As String = ""

            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                ' Success means the device echoed the sent data: the reply slice at index 10, as
                ' long as data, must match exactly. Sending "1" needs "1" at index 10. A reply too
                ' short for the slice throws and returns -9.
                If data = cmdStr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt = cnt + 1
            Loop
            ' As with the read, the full raw reply is kept rather than the echoed field.
            m_ElectromagneticValveControl.Write = cmdStr
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V9
    '     内容:リ゙ェクターの接続確認
    '     引数:RC,R,,CR
    '   戻り値:
    '           正常：RC,R,data(8),CR
    '           異常：SE,ER,エラーコード,CR
    '---------------------------------------------------------------------------
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Try
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "RC"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Unlike the other replies, this field starts at index 17. Eight characters are taken
            ' and their padding is trimmed.
            m_DeviceConnectionConfirm.Read = cmdStr.Substring(17, 8).Trim
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    ' ＬＥＤ位置変換
    '---------------------------------------------------------------------------
    Private Function PosChange(ByVal position As EnumLEDPosition) As EnumLEDPosition3R
        Dim name As EnumLEDPosition3R
        ' A value outside the five listed cases leaves name at the zero value of
        ' EnumLEDPosition3R, so the request goes out for that position instead of failing.
        Select Case position
            Case EnumLEDPosition.POWER
                name = EnumLEDPosition3R.POWER
            Case EnumLEDPosition.COPY
                name = EnumLEDPosition3R.COPY
            Case EnumLEDPosition.CAL
                name = EnumLEDPosition3R.CAL
            Case EnumLEDPosition.BUMP
                name = EnumLEDPosition3R.BUMP
            Case EnumLEDPosition.ALARM
                name = EnumLEDPosition3R.ALARM
        End Select
        Return name
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W1
    '     内容:LED制御
    '     引数:RK,R,position,CR
    '   戻り値:
    '          正常：RK,R,code,CR
    '               code : 0 : OFF 1:Green 2:Red
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "RK"
            Dim wr As String
            wr = "R"
            ' The enum from PosChange becomes text through the implicit conversion Option Strict
            ' Off permits, giving its numeric value.
            Dim data As String = PosChange(position)
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Only the first payload character is used. A non-digit makes CShort throw, returning
            ' -9 with Read left at 0.
            m_CradleLED.Read = CShort(cmdStr.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W1
    '     内容:LED制御
    '     引数:RK,W,position,color<CR>
    '               position : 0:POWER 1:COPY 2:CAL 3:BUMP 4:ALARM
    '               color    : 0 : OFF 1:Green 2:Red 3:Green & Red(橙色)
    '   戻り値:
    '          正常：RK,W,color,CR
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "RK"
            Dim wr As String
            wr = "W"
            ' Data has the form position,color: position 2 with color 1 gives "2,1", and the echo
            ' check below compares all three characters.
            Dim data As String = PosChange(position) & "," & CStr(Led)
            Dim cmdStr As String = ""

            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                If data = cmdStr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt = cnt + 1
            Loop
            ' After a matching echo, index 10 holds the first character of data, and that
            ' character is what Read receives.
            m_CradleLED.Read = CShort(cmdStr.Substring(10, 1))
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W8
    '     内容:バルブポンプ制御読込
    '     引数:BP,R,,CR
    '   戻り値:
    '          正常：BP,R,"open flag",CR
    '          異常：SE,ERR,ERRORCode,CR 
    '                 "0:CLOSE 1:OPEN"
    '---------------------------------------------------------------------------
    Public Overrides Function BalvePompCradleRead() As Integer
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "BP"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Trim turns a blank field into an empty string, which CInt rejects, so a blank reply
            ' returns -9 with Read left at 0.
            m_BalvePompCradle.Read = CInt(cmdStr.Substring(10, 1).Trim)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W8
    '     内容:バルブポンプ制御書込
    '     引数:BP,W,data（1)<CR>
    '               (1)：0 : Close  1：Open
    '   戻り値:
    '          正常：BP,W,<CR>
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "BP"
            Dim wr As String
            wr = "W"
            Dim data As String = CStr(value)
            Dim cmdStr As String = ""

            ' This write is sent once with no echo comparison or retry; only a nonzero sender code
            ' or an exception reports failure.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            m_BalvePompCradle.Read = CInt(cmdStr.Substring(10, 1).Trim)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V11
    '     内容:Serial No.取得
    '     引数:IN,R,,CR
    '   戻り値：
    '          正常：IN,R,data(20),CR
    '          異常：SE,ER,エラーコード,CR
    '---------------------------------------------------------------------------
    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "IN"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' Twenty characters are taken from index 10. An all-blank field is replaced by twenty
            ' dashes, so callers still get a 20-character value; a non-blank field is kept
            ' untrimmed.
            If cmdStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = cmdStr.Substring(10, 20)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try


    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V11
    '     内容:Serial No.書込
    '     引数:IN,Ｗ,data（20）,CR
    '   戻り値：
    '          正常：IN,W,data（20）,CR
    '          異常：SE,ER,エラーコード,CR
    '   ※２０文字固定　後、空白埋め
    '---------------------------------------------------------------------------
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "IN"
            Dim wr As String
            wr = "W"
            ' PadRight widens to 20 but never truncates, so a longer serial is sent whole and the
            ' echo check compares its full length. A Nothing argument throws and returns -9.
            Dim data As String = sno.PadRight(20)
            Dim cmdStr As String = ""
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                If data = cmdStr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                cnt = cnt + 1
            Loop
            ' The confirmed echo updates the cached serial directly, so no separate read is needed
            ' after a write.
            m_SerialNumber.Read = cmdStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V12
    '     内容:ROM番号取得
    '     引数:VP,R,,CR
    '   戻り値：
    '          正常：VP,R,data(5),CR
    '          異常：SE,ER,エラーコード,CR
    '---------------------------------------------------------------------------
    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "VP"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' The five-character field is trimmed, so a shorter ROM number padded with spaces is
            ' stored without them.
            m_RomNumber.Read = cmdStr.Substring(10, 5).Trim
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:V12
    '     内容:SUM値取得
    '     引数:VS,R,,CR
    '   戻り値：
    '          正常：VS,R,data(4),CR
    '          異常：SE,ER,エラーコード,CR
    '---------------------------------------------------------------------------
    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "VS"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' An ACK as the first payload character means no value came back, stored as four
            ' dashes; otherwise the four characters from index 10 are stored untrimmed.
            If cmdStr.Substring(10, 1) <> Chr(6) Then
                m_SUMValue.Read = cmdStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W13
    '     内容:充電状態読込
    '     引数:JB,R,,CR
    '   戻り値:
    '          正常：JB,R,state,time,CR
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function ChargeStateRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "JB"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' The previous state is saved before being overwritten, so comparing LastState with
            ' State shows whether it changed between two successive reads.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CType(cmdStr.Substring(10, 1), Integer)
            '時間の取得
            m_ChargeState.Sec = CType("&H" + cmdStr.Substring(12, 4), Integer)
            Return 0

        Catch ex As Exception
            ' Unlike most command methods here, this one logs the exception before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W13
    '     内容:充電開始
    '     引数:JB,S,,CR
    '   戻り値:
    '          正常：JB,S,<CR>
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function ChargeStart() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "JB"
            Dim wr As String
            wr = "S"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                ' With an empty data field, the comparison takes a zero-length slice, which always
                ' equals the empty string. The loop therefore ends on the first exchange that
                ' returns 0 with a reply of at least ten characters; a shorter reply throws and
                ' returns -9.
                If data = cmdStr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt = cnt + 1
            Loop
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:W13
    '     内容:充電停止
    '     引数:JB,E,,CR
    '   戻り値:
    '          正常：JB,E,<CR>
    '          異常：SE,ERR,ERRORCode,CR 
    '---------------------------------------------------------------------------
    Public Overrides Function ChargeStop() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "JB"
            Dim wr As String
            wr = "E"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim cnt As Integer = 1
            Dim ret As Integer
            Do
                ret = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
                If ret <> 0 Then Return ret
                ' Same echo check as in ChargeStart; with empty data, the first reply at least ten
                ' characters long satisfies it.
                If data = cmdStr.Substring(10, data.Length) Then Exit Do
                If cnt > g_Setting.MaxRetry Then Return -5
                cnt = cnt + 1
            Loop
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '---------------------------------------------------------------------------
    '  コマンド:U2
    '     内容:ソレノイドの種類読込
    '     引数:UV,R,,CR
    '   戻り値:
    '          正常：UV,R,"solenoid type",CR
    '          異常：SE,ERR,ERRORCode,CR 
    '                 "Solenoid open count"
    '---------------------------------------------------------------------------
    Public Function SolenoidTypeRead() As Integer
        Try
            ' Reset to 0 first. The count is updated only when index 10 holds a digit, so 0 is
            ' returned whenever the reply is long enough to slice, whatever its content.
            m_SolenoidCount = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "UV"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If IsNumeric(cmdStr.Substring(10, 1)) = True Then
                m_SolenoidCount = CType(cmdStr.Substring(10, 1), Short)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '==============================================================================
    '   リ゙ェクター内蔵のリアルタイムクロックの値
    '===========================================================================
    Public Property DateTime() As DateTime
        Get
            ' Holds the value last parsed by DateTimeRead or DateTimeWrite, or last assigned by a
            ' caller through the setter.
            Return m_DateTime
        End Get
        Set(value As DateTime)
            m_DateTime = value
        End Set
    End Property
    '===========================================================================
    '   コマンド：HC
    '      内容   ：リ゙ェクター内蔵のリアルタイムクロックの読込　
    '      注釈：
    '   戻り値：
    '          正常：HC,R,yymmddhhmmss<CR>,CR
    '          異常：HC,R,<CR>,CR
    '===========================================================================
    Friend Function DateTimeRead() As Integer

        Try
            ' Nothing resets the field to the DateTime default, so an exchange that fails before
            ' parsing leaves that default.
            m_DateTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "HC"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""

            '---------------------------------------------------------------------------
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            Dim dateTimeStr As String = cmdStr.Substring(10, 12)
            ' A malformed 12-character field does not throw here: the helper returns its fixed
            ' fallback, and the method still returns 0.
            m_DateTime = yyMMddHHmmss2DateTime(dateTimeStr)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '===========================================================================
    '   コマンド：HC
    '      内容：リ゙ェクター内蔵のリアルタイムクロックの書込
    '===========================================================================
    Friend Function DateTimeWrite(ByVal data As DateTime) As Integer

        Try
            m_DateTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "HC"
            Dim wr As String
            wr = "W"
            ' The two-digit year format matches the helper, which puts "20" back in front. The
            ' clock value echoed by the device, not the argument, is parsed into m_DateTime.
            Dim dat As String = Format(data, "yyMMddHHmmss")
            Dim cmdStr As String = ""

            '---------------------------------------------------------------------------
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, dat, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            Dim dateTimeStr As String = cmdStr.Substring(10, 12)
            m_DateTime = yyMMddHHmmss2DateTime(dateTimeStr)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    '===========================================================================
    '   機能： yyMMddHHmmss2DateTime()
    '         3Rで用いる時刻フォーマットである yymmddhhmmss(12桁)のフォーマットから
    '         DateTime型に変換する
    '   パラメータ：string yymmddhhmmss
    '   戻り値: datetime
    '===========================================================================
    Public Shared Function yyMMddHHmmss2DateTime(ByVal dateTimeStr As String) As DateTime
        Dim yyyy As String
        Dim month As String
        Dim dd As String
        Dim HH As String
        Dim minute As String
        Dim ss As String
        Try
            ' Years are read as 2000 through 2099. Each two-digit part is converted with CInt and
            ' passed to the DateTime constructor, which rejects out-of-range parts. A short
            ' string, a non-digit or an invalid part all land in the Catch.
            yyyy = "20" & dateTimeStr.Substring(0, 2)
            month = dateTimeStr.Substring(2, 2)
            dd = dateTimeStr.Substring(4, 2)
            HH = dateTimeStr.Substring(6, 2)
            minute = dateTimeStr.Substring(8, 2)
            ss = dateTimeStr.Substring(10, 2)

            Dim result As New DateTime(CInt(yyyy), CInt(month), CInt(dd), CInt(HH), CInt(minute), CInt(ss))
            Return result

        Catch ex As Exception
            ' Returned instead of throwing, so callers always get a value; they can tell a parse
            ' failure from a real reading only by this fixed value.
            Return New DateTime(1900, 1, 1, 0, 0, 0)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public ReadOnly Property ADValue() As StructureCommandResponse42
        Get
            Return m_ADValue
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public ReadOnly Property CoverLever() As String
        Get
            ' First four characters of field 15 from the last successful HA reply.
            Return m_CoverLever
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "HA"
            Dim wr As String
            wr = "R"
            Dim data As String = ""
            Dim cmdStr As String = ""
            Dim Field() As String

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmdCode, wr, data, Chr(4), cmdStr)
            If ret <> 0 Then Return ret
            ' The payload from index 10 is split on commas: fields 0 to 14 become the fifteen
            ' channel values, and field 15 supplies the cover/lever text.
            cmdStr = cmdStr.Substring(10)
            Field = cmdStr.Split(","c)
            Dim i As Integer
            For i = 0 To 14
                ' CUInt and then CUShort: a negative or non-numeric field throws, and a value
                ' above 65535 overflows the narrowing. Channels before the failing field keep
                ' their new values, the rest keep old ones, and -9 is returned.
                m_ADValue.Read.Ch(i) = CUShort(CUInt(Field(i)))
            Next
            ' Mid takes at most four characters, so a shorter field is kept whole. Fewer than
            ' sixteen fields throws only after all fifteen channels were written.
            m_CoverLever = Mid(Field(15), 1, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '========================================= End of file =====================================
End Class
