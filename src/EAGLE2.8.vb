' Carries out request/response exchanges with the device. The methods set m_CommTimeOut, pass a
' two-letter command and a one-letter type (R in the Read methods, W in the Write ones, E in
' DataLogClearExec) to MakeCmdStrAndSendCmdStr, and parse the reply string `rd`/`rs`, whose data
' starts at character 10, into member fields. A nonzero result from the send helper is returned
' unchanged. -5 marks a reply that is refused or never echoes the request, and -9 is any
' exception, which is logged with its stack trace. The write methods resend until the reply echoes
' the sent data. FlammablePatternWrite and PIDLowWrite return 0 without sending while a flag set
' by their matching Read says the device's reply was too short, so each Read must run before its
' Write.
Partial Public Class EAGLE2
    Inherits BaseDevice
    ''================================
    ''情報コマンドの返信フォーマット
    ''================================
    ''４．濃度データ（DN)
    Public Overrides Function NowDensityValueRead() As Integer

        ' Reads one live reading per sensor. Each sensor has a 5-character slot starting at index
        ' 10: four hex digits followed by one separator. Sensor i therefore starts at 10 + (i - 1)
        ' * 5, so sensor 3 is read from characters 20–23.
        Try
            'IR1 = SensorCmdCountのときは x = SensorCmdCount * 5 + 10
            m_CommTimeOut = g_Setting.TimeOutA                                   '通信タイムアウトセット

            Dim cm As String = "DN"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            ' ChrW(4) and the trailing 10 are passed unchanged by every method here. The reply is
            ' written back into `rd` by reference.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                'BCCチェック
                If rd.Substring(10, 1) <> ChrW(6) Then                                'BCCエラーの場合
                    Dim strNDS As String
                    Dim ndsValue As Integer
                    Dim ppmvalue As Single
                    For i As Integer = 1 To SensorCmdCount
                        ' Trim lets a slot padded with spaces still convert. A slot that is not
                        ' valid hex makes CInt throw, and the method returns -9.
                        strNDS = rd.Substring(10 + (i - 1) * 5, 4).Trim
                        ' EC sensors are converted and scaled. All other types keep the raw count.
                        If m_SensorType.Read.Type(i - 1) = EnumSensorType.EC Then
                            ' The raw value 56797 is passed through unchanged instead of being
                            ' converted, so it reaches SensorValue as-is in both branches.
                            If CInt("&H" & strNDS) <> 56797 Then
                                ' The high byte times 256 plus the low byte equals the full
                                ' 4-digit hex value. For example, "01F4" gives 1*256 + 244 = 500,
                                ' which is then handed to code2ppm.
                                ndsValue = g_ClsOther.code2ppm(CInt("&H" & Mid(strNDS, 1, 2)) * 256 + CInt("&H" & Mid(strNDS, 3, 2)))
                                ' The converted value is scaled by this sensor's full scale over
                                ' the first ratio entry. For example, 500 * (100 / 1000) gives 50.
                                ' A zero ratio would give an infinite or NaN Single, not an
                                ' exception.
                                ppmvalue = ndsValue * (m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0))
                            Else
                                ppmvalue = 56797
                            End If
                            ' The value is rounded or formatted to this sensor's decimal point
                            ' setting from m_Point before it is stored.
                            m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(ppmvalue, m_Point.Read.Point(i - 1))
                        Else
                            'ADカウント
                            If CInt("&H" & strNDS) <> 56797 Then
                                ppmvalue = CInt("&H" & Mid(strNDS, 1, 2)) * 256 + CInt("&H" & Mid(strNDS, 3, 2))
                            Else
                                ppmvalue = 56797
                            End If
                            m_NowDensityValue.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(ppmvalue, m_Point.Read.Point(i - 1))
                        End If
                    Next
                Else
                    ' -5 means the reply began with ACK where data was expected.
                    Return -5                                           'NGの戻り値を返す
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Reads a version string: the five characters after the header, trimmed.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer

        Try
            ' The value is cleared first, so a failed exchange leaves Nothing rather than the
            ' previous value.
            m_RomNumber.Read = Nothing                                     'サンプリング値（戻り値）初期化
            m_CommTimeOut = g_Setting.TimeOutA                       '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "VP"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                ' A reply with fewer than 15 characters throws here, and the method returns -9.
                m_RomNumber.Read = rd.Substring(10, 5).Trim
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Reads four characters of a sum register. When the reply carries an ACK instead of data,
    ''' "----" is stored.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Try
            ' The value is cleared so that a send failure leaves Nothing instead of a stale sum.
            m_SUMValue.Read = Nothing                                   'SUMレジスタのデータ（戻り値）初期化
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "VS"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) <> ChrW(6) Then                            'BCCチェックエラーの場合
                    ' The four characters are kept as raw text; they are not converted from hex.
                    m_SUMValue.Read = rd.Substring(10, 4)
                Else
                    m_SUMValue.Read = "----"
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Fills channels 0–13 of m_ADValue from fourteen 4-hex-digit slots spaced 5 characters apart.
    ''' The last slot is read from index 75, so the reply must be at least 79 characters long or the
    ''' method throws and returns -9. Unlike SubADValueRead, earlier values are not cleared, so a
    ''' send failure leaves the previous readings in place.
    ''' </summary>
    Public Overrides Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "HA"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ
            Dim adh As String
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                For i As Integer = 0 To 13
                    adh = rd.Substring(10 + (i * 5), 4).Trim
                    ' Each slot is converted from hex, so "03E8" is stored as 1000.
                    m_ADValue.Read.Ch(i) = CInt("&H" & adh)
                Next
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Fills channels 14–25, directly after the 14 channels filled by ADValueRead, from a second
    ''' command. Both methods share the Ch array.
    ''' </summary>
    Public Overrides Function SubADValueRead() As Integer
        Try
            ' These channels are reset to the default value first, so after a send failure or an
            ' exception they do not keep old readings.
            For i As Integer = 0 To 11
                m_ADValue.Read.Ch(14 + i) = Nothing
            Next
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "H2"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ
            Dim adh As String
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                For i As Integer = 0 To 11
                    adh = rd.Substring(10 + (i * 5), 4).Trim
                    ' Slot i lands in channel 14 + i. For example, the slot at index 20 (i = 2)
                    ' goes to channel 16.
                    m_ADValue.Read.Ch(14 + i) = CInt("&H" & adh)
                Next
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''================================
    ''センサ校正コマンドフォーマット
    ''================================
    Public Overrides Function AllGasDataRead() As Integer
        ' Each sensor has a 14-character record starting at 10 + (i - 1) * 14. The record holds a
        ' 3-character name, then at +4 four hex digits of full scale, at +9 two hex digits of
        ' digit, and at +12 one hex digit of unit code. For sensor 2 the record base is 24, so the
        ' name is read from 24–26, full scale from 28–31, digit from 33–34, and unit from 36.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim gn As String
            Dim con As String = "GJ"
            Dim cty As String = "R"
            Dim ds As String = ""
            Dim rs As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(con, cty, ds, ChrW(4), rs, 10)
            If ret <> 0 Then
                Return ret
            Else
                For i As Integer = 1 To SensorCmdCount
                    gn = rs.Substring(10 + ((i - 1) * 14), 3)
                    ' A name of "---" marks an empty slot. Its name and unit are set to blank, and
                    ' its full scale and digit to zero, so no stale data remains for that sensor.
                    If gn = "".PadRight(3, "-"c) Then
                        m_AllGasData.Read.GasName(i - 1) = ""
                        m_AllGasData.Read.Unit(i - 1) = ""
                        m_AllGasData.Read.FullScale(i - 1) = 0
                        m_AllGasData.Read.Digit(i - 1) = 0
                    Else
                        m_AllGasData.Read.GasName(i - 1) = gn
                        gn = rs.Substring(10 + (((i - 1) * 14) + 4), 4)
                        ' Full scale and digit are scaled with this sensor's own decimal point
                        ' from m_Point, so m_Point must already hold current values.
                        m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & gn, m_Point.Read.Point(i - 1))
                        gn = rs.Substring(10 + ((((i - 1) * 14) + 4 + 5)), 2)
                        m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & gn, m_Point.Read.Point(i - 1))
                        gn = rs.Substring(10 + ((((i - 1) * 14) + 4 + 5 + 3)), 1)
                        ' The one-digit hex unit code is mapped to display text by CodeUnitStr.
                        m_AllGasData.Read.Unit(i - 1) = g_ClsOther.CodeUnitStr(CInt("&H" & gn))
                    End If
                Next
                Return 0
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer

    End Function
    ''================================
    ''保守点検コマンドのフォーマット
    ''================================
    ''８．データロガー（データログクリア） (XC)
    Public Overrides Function DataLogClearExec() As Integer
        ' Asks the device to clear its data log. Complete becomes True only when the reply starts
        ' with ACK. The method still returns 0 when the device answers with anything else, so
        ' callers must check Complete and not just the return value.
        Try
            m_DataLogClear.Complete = False
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "XC"
            Dim ct As String = "E"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) = ChrW(6) Then
                    m_DataLogClear.Complete = True
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads the log-clear setting as a single decimal digit at index 10. It is left at 0 when the
    ''' reply starts with ACK.
    ''' </summary>
    Public Overrides Function DataLogClearRead() As Integer
        Try
            m_DataLogClear.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "XC"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) <> ChrW(6) Then
                    ' A non-digit character here makes CInt throw, and the method returns -9.
                    m_DataLogClear.Read = CInt(rd.Substring(10, 1))
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the setting and resends until the device echoes the sent text at index 10.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA   '通信タイムアウトセット
            Dim ret As Integer
            Dim retry As Integer
            Dim cm As String = "XC"
            Dim ct As String = "W"
            Dim ds As String = CStr(isOn)
            Dim rs As String = ""
            ' The counter starts at 1 and is checked after each mismatch, so the command is sent
            ' up to MaxRetry + 1 times. With MaxRetry = 3, the fourth mismatching reply returns
            ' -5; with MaxRetry = 0, a single mismatch returns -5.
            retry = 1
            Do While True
                ret = MakeCmdStrAndSendCmdStr(cm, ct, ds, ChrW(4), rs, 10)
                If ret <> 0 Then Return ret
                ' A reply shorter than 10 + ds.Length characters throws here instead of counting
                ' as a mismatch, and the method returns -9.
                If ds = rs.Substring(10, ds.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop
            ' Only the first echoed character is stored, so a value with more than one digit is
            ' cut to its first digit.
            m_DataLogClear.Read = CInt(rs.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the power-off write. The Write flag becomes True only when the reply starts with ACK.
    ''' The method returns 0 either way, so the flag is the real outcome.
    ''' </summary>
    Public Overrides Function PowerOffWrite() As Integer
        Try
            m_PowerOff.Write = False
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "RO"
            Dim ct As String = "W"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) = ChrW(6) Then
                    m_PowerOff.Write = True
                Else
                    m_PowerOff.Write = False
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as PowerOffWrite, using the UX command: the flag is True only on an ACK reply,
    ''' and the return value is 0 regardless.
    ''' </summary>
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            m_DefaultSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "UX"
            Dim ct As String = "W"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) = ChrW(6) Then
                    m_DefaultSet.Write = True
                Else
                    m_DefaultSet.Write = False
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same ACK-to-flag pattern, using the UD command.
    ''' </summary>
    Public Overrides Function FactorySaveSetWrite() As Integer
        Try
            m_FactorySaveSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "UD"
            Dim ct As String = "W"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) = ChrW(6) Then
                    m_FactorySaveSet.Write = True
                Else
                    m_FactorySaveSet.Write = False
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same ACK-to-flag pattern, using the UP command.
    ''' </summary>
    Public Overrides Function FactoryRestoreWrite() As Integer
        Try
            m_FactoryRestore.Write = False
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "UP"
            Dim ct As String = "W"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                If rd.Substring(10, 1) = ChrW(6) Then
                    m_FactoryRestore.Write = True
                Else
                    m_FactoryRestore.Write = False
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads two one-digit settings, at index 10 and index 12. It also records whether the reply
    ''' was long enough to hold the second setting, and FlammablePatternWrite depends on that
    ''' result.
    ''' </summary>
    Public Overrides Function FlammablePatternRead() As Integer
        Try
            ' Both values are cleared so that fields the reply cannot supply stay Nothing.
            m_FlammablePattern.Data1 = Nothing                        '可燃性ガス阻止(サンプル量)初期化
            m_FlammablePattern.Data2 = Nothing                        '可燃性ガス阻止(サンプル時間)初期化
            m_CommTimeOut = g_Setting.TimeOutA                     '通信タイムアウトセット
            'フォーマットへの引き渡しデータセット
            Dim cm As String = "LP"
            Dim ct As String = "R"
            '変数セット
            Dim dt As String = ""                                     '送信データ
            Dim rd As String = ""                                     '受信データ

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cm, ct, dt, ChrW(4), rd, 10)    'コマンド文字列生成関数コール（送受信データセットまで）
            '応答判定
            If ret <> 0 Then                                                   '戻り値判定
                Return ret
            Else
                ' Data1 is set only when the character is a digit. Otherwise it stays Nothing,
                ' with no error.
                If IsNumeric(rd.Substring(10, 1)) Then                '数値チェック
                    m_FlammablePattern.Data1 = CInt(rd.Substring(10, 1)) '可燃性ガス阻止(サンプル量)
                End If
                ' The reply must be longer than 16 characters for the second setting to be
                ' present. A 16-character reply gives 16 - 14 = 2, which is not greater than 2, so
                ' the reply is treated as invalid.
                If rd.Length - 14 > 2 Then                            '長さチェック
                    m_FlammablePattern.Data2 = CInt(rd.Substring(12, 1)) '可燃性ガス阻止(サンプル時間)
                    m_invalidLP = False
                Else '必要な値が無効ならコマンド警告する
                    ' With this flag set, FlammablePatternWrite returns 0 without sending
                    ' anything.
                    m_invalidLP = True
                End If
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends "data1,data2" (for example, 1 and 3 give "1,3") and resends until the reply echoes it.
    ''' The retry limit works as in DataLogClearWrite.
    ''' </summary>
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            ' The write is skipped, and success is reported, when the last FlammablePatternRead
            ' found the reply too short.
            If m_invalidLP = True Then
                Return 0
            End If

            m_CommTimeOut = g_Setting.TimeOutA   '通信タイムアウトセット
            Dim ret As Integer
            Dim retry As Integer
            Dim cm As String = "LP"
            Dim ct As String = "W"
            Dim ds As String = CStr(data1) & "," & CStr(data2)
            Dim rs As String = ""
            retry = 1
            Do While True
                ret = MakeCmdStrAndSendCmdStr(cm, ct, ds, ChrW(4), rs, 10)
                If ret <> 0 Then Return ret
                If ds = rs.Substring(10, ds.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop
            ' The stored values are taken one character each from positions 10 and 12 of the echo,
            ' so they match the sent values only when both are single digits.
            m_FlammablePattern.Data1 = CInt(rs.Substring(10, 1))
            m_FlammablePattern.Data2 = CInt(rs.Substring(12, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads PID table entry `No`. The entry number is sent as two uppercase hex digits, so 10 is
    ''' sent as "0A". The reply data from index 10 is split on commas, and the results go into slot
    ''' 1 of each of the entry's arrays.
    ''' </summary>
    Public Overrides Function PIDLowRead(No As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim tran As String
            Dim cm As String = "LI"
            Dim ds As String = Hex(No).PadLeft(2, "0"c)
            Dim ct As String = "R"
            Dim rd As String = ""
            Dim rtn As Integer
            rtn = MakeCmdStrAndSendCmdStr(cm, ct, ds, ChrW(4), rd, 10)
            If rtn <> 0 Then Return rtn
            tran = rd.Substring(10)
            ' The last 4 characters of the reply are dropped before splitting. A reply with fewer
            ' than 14 characters makes Left get a negative length, which throws, and the method
            ' returns -9.
            tran = Left(tran, Len(tran) - 4)
            Dim tranArr() As String = Split(tran, ",")

            ' Field 2 is the decimal point count, read as decimal. The value fields 1 and 4–9 are
            ' hex, and each is scaled with this point count. Field 3 is a hex unit code. Fewer
            ' than 10 fields makes an index fail, and the method returns -9.
            Dim point As Integer = CInt(tranArr(2))
            m_PIDtable.Read(No).Point(1) = point
            m_PIDtable.Read(No).FullScale(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(1), point)
            m_PIDtable.Read(No).Unit(1) = g_ClsOther.CodeUnitStr(CInt("&H" & tranArr(3)))
            m_PIDtable.Read(No).Digit(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(4), point)
            m_PIDtable.Read(No).Warn(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(5), point)
            m_PIDtable.Read(No).Alarm(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(6), point)
            m_PIDtable.Read(No).Stel(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(7), point)
            m_PIDtable.Read(No).Twa(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(8), point)
            m_PIDtable.Read(No).AutoCal(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(9), point)
            ' Factor is present only when the reply has exactly 11 fields. It always uses 2
            ' decimal places, whatever the entry's point setting.
            If tranArr.Length = 11 Then
                m_PIDtable.Read(No).Factor(1) = g_ClsOther.CheckToGasValuePoint("&H" & tranArr(10), 2)
                m_invalidLI = False
            Else '必要な値が無効ならコマンド警告する
                ' With the flag set, PIDLowWrite sends nothing and returns 0. Factor(1) also keeps
                ' its earlier value.
                m_invalidLI = True
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Builds a comma-separated record for entry `No` in the field order PIDLowRead expects, then
    ''' resends it until the device echoes it. The echo is decoded at fixed offsets, so it is valid
    ''' only when each field has its expected width: 2, 4, 1, 1, 2, then six fields of 4 characters.
    ''' </summary>
    Public Overrides Function PIDLowWrite(No As Integer, Digit As Single, Point As Integer, Unit As Integer, FullScale As Single, Warn As Single, Alarm As Single, Stel As Single, Twa As Single, AutoCal As Single, Factor As Single) As Integer
        Try
            ' Either invalid flag stops the write, and success is reported, so a short reply seen
            ' by the earlier read blocks this write.
            If m_invalidLI = True Or m_invalidLJ = True Then Return 0
            Dim cm As String = "LI"
            Dim ds As String = ""
            Dim con As String = ","
            Dim ct As String = "W"
            Dim rd As String = ""
            Dim retry As Integer = 0
            Dim rs As String = ""
            Dim rtn As Integer
            Dim p As Integer
            m_CommTimeOut = g_Setting.TimeOutA
            ds = ds & Hex(No).PadLeft(2, "0"c)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(FullScale, Point)
            ds = ds & con & Hex(Point)
            ds = ds & con & Hex(Unit)
            ' The digit is scaled by the point count and then hex-encoded as two characters. For
            ' example, Digit 0.5 with Point 1 gives 0.5 / 0.1 = 5, which becomes "05". Hex rounds
            ' a fractional quotient to an integer.
            ds = ds & con & Right("00" & Hex(Digit / (0.1 ^ Point)), 2)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(Warn, Point)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(Alarm, Point)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(Stel, Point)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(Twa, Point)
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(AutoCal, Point)
            ' Factor is always encoded with 2 decimal places, matching the fixed 2 used when it is
            ' read back.
            ds = ds & con & g_ClsOther.GasValueAtFormatSendPoint(Factor, 2)
            ' The counter starts at 1, so the command is sent up to MaxRetry + 1 times before -5
            ' is returned. This is the same limit as in the other write methods.
            retry = 1
            Do While True
                rtn = MakeCmdStrAndSendCmdStr(cm, ct, ds, ChrW(4), rs, 10)
                If rtn <> 0 Then Return rtn
                If ds = rs.Substring(10, ds.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop
            ' The point count is read first from the echo, at index 18, because every field
            ' decoded after it except Factor is scaled with it.
            p = CInt(rs.Substring(18, 1))
            m_PIDtable.Read(No).Point(1) = p
            ' The offsets follow the echoed layout: the entry number is at 10–11, then commas at
            ' 12, 17, 19, 21 and 24, and every 5 characters after that. Full scale is at 13–16,
            ' unit at 20, digit at 22–23, and the four-digit fields start at 25, 30, 35, 40, 45
            ' and 50.
            m_PIDtable.Read(No).FullScale(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(13, 4), p)
            m_PIDtable.Read(No).Unit(1) = g_ClsOther.CodeUnitStr(CInt("&H" & rs.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(22, 2), p)
            m_PIDtable.Read(No).Warn(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(25, 4), p)
            m_PIDtable.Read(No).Alarm(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(30, 4), p)
            m_PIDtable.Read(No).Stel(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(35, 4), p)
            m_PIDtable.Read(No).Twa(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(40, 4), p)
            m_PIDtable.Read(No).AutoCal(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(45, 4), p)
            m_PIDtable.Read(No).Factor(1) = g_ClsOther.CheckToGasValuePoint("&H" & rs.Substring(50, 4), 2)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
