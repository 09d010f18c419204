' Reads and writes single device settings through a command and response exchange, mostly as read
' and write pairs, and caches each result in an m_ field that a read-only property exposes. Each
' method sets a two-letter command code and "R" or "W", passes them with the data to
' MakeCmdStrAndSendCmdStr, then reads the value from fixed character positions of the returned Res
' string. Most reads clear their cached value before sending, so a failed exchange leaves a
' default value rather than the previous one. Several writes resend until the echoed data matches
' what was sent. Results are integers: 0 for success, any nonzero code from the send passed
' through unchanged, -5 when the retries run out, and -9 for any exception, such as a response too
' short for Substring or text that CInt cannot convert.
Option Strict Off
Option Explicit On
Partial Public Class GX3R
    Inherits BaseDevice


    ''' <summary>
    ''' Reads the setting and stores one character of the response. Option Strict Off lets integers
    ''' and strings convert implicitly here and in the methods below.
    ''' </summary>
    Public Overrides Function AutoZeroRead() As Integer
        Try
            With m_AutoZero
                .Read = 0

                ' Each method assigns the shared m_CommTimeOut from g_Setting.TimeOutA before it
                ' sends, so no exchange relies on a timeout left by an earlier call.
                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "SJ"

                Dim Dat As String = ""
                Dim RD As String = "R"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                ' Res holds the reply once this returns. A nonzero result means the exchange
                ' itself failed and is returned as is, before any parsing.
                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                ' A non-digit at index 10 leaves Read at the 0 set above, yet the method still
                ' returns 0. A reply shorter than 11 characters makes Substring throw, and the
                ' method returns -9.
                If IsNumeric(Res.Substring(10, 1)) = True Then
                    m_AutoZero.Read = CInt(Res.Substring(10, 1))
                End If

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the value and checks the device's echo, resending on a mismatch. The cached Read is
    ''' updated only after the echo matches.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "SJ"

            ' The integer becomes its decimal text by implicit conversion, so 1 is sent as "1".
            Dim Dat As String = AutoZero
            Dim RD As String = "W"

            Dim iRtn As Integer = 0
            Dim Res As String = ""

            Dim cnt As Integer = 1

            ' cnt starts at 1 and is tested only after a mismatch, so the command is sent at most
            ' MaxRetry + 1 times. With MaxRetry = 2, a third mismatch finds cnt = 3 > 2 and
            ' returns -5. With MaxRetry = 0, the first mismatch already returns -5.
            Do
                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                ' The echo is compared over the full length of the data sent, starting at index
                ' 10. A reply shorter than 10 + Dat.Length throws and yields -9 instead of a
                ' retry.
                If Dat = Res.Substring(10, Dat.Length) Then Exit Do

                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                cnt = cnt + 1
            Loop

            ' Only the first echoed character is parsed, so a value of two or more digits is
            ' cached by its first digit only.
            m_AutoZero.Read = CInt(Res.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads one hexadecimal digit into Data1.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            With m_DemandZeroSpanFCDisp
                .Data1 = 0

                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "SG"

                Dim Dat As String = ""
                Dim RD As String = "R"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                ' The "&H" prefix makes CInt parse the character as hex, so "A" gives 10. Values
                ' outside 0 to 15 cannot come back through this single character.
                .Data1 = CInt("&H" & Res.Substring(10, 1))

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, _
                                                        ByVal SpanFCDisp As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "SG"

            ' Hex turns the value into uppercase hex text, so 10 is sent as "A" and 255 as "FF".
            ' The echo check then compares that many characters.
            Dim Dat As String = Hex(DemandZero)
            Dim RD As String = "W"

            Dim iRtn As Integer = 0
            Dim Res As String = ""

            Dim cnt As Integer = 1

            Do
                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                If Dat = Res.Substring(10, Dat.Length) Then Exit Do

                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                cnt = cnt + 1
            Loop

            m_DemandZeroSpanFCDisp.Data1 = CInt(Hex(Res.Substring(10, 1)))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' These properties return the values cached by the matching Read and Write methods and do not
    ''' talk to the device themselves.
    ''' </summary>
    Public ReadOnly Property UserPasswordOnOff() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_UserPasswordOnOff
        End Get
    End Property

    Public ReadOnly Property UserPassword() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_UserPassword
        End Get
    End Property

    ''' <summary>
    ''' Reads the on/off flag and the password with one command. Unlike most reads, it does not
    ''' clear the cached values first, so on failure they keep their earlier contents.
    ''' </summary>
    Public Function UserPasswordSetRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "MO"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' The offsets follow the layout that the write sends: the flag at index 10, a comma at
            ' 11, and then 4 password characters from index 12.
            m_UserPasswordOnOff.Read = CInt(Res.Substring(10, 1))
            m_UserPassword.Read = Res.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the flag and the text joined by a comma, for example 1 and "1234" give "1,1234". This
    ''' write sends once with no echo comparison and caches whatever the reply holds at the same
    ''' offsets as the read.
    ''' </summary>
    Public Function UserPasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "MO"

            Dim Dat1 As String = isOn & "," & dat
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat1, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_UserPasswordOnOff.Read = CInt(Res.Substring(10, 1))
            m_UserPassword.Read = Res.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property MaintePasswordOnOff() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_MaintePasswordOnOff
        End Get
    End Property

    Public ReadOnly Property MaintePassword() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_MaintePassword
        End Get
    End Property

    Public Function MaintePasswordSetRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "MP"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_MaintePasswordOnOff.Read = CInt(Res.Substring(10, 1))
            m_MaintePassword.Read = Res.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same "MP" command as MaintePasswordSetRead and updates the same m_MaintePassword
    ''' fields. Like UserPasswordSetWrite, it sends once without retry.
    ''' </summary>
    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "MP"

            Dim Dat1 As String = isOn & "," & dat
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat1, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_MaintePasswordOnOff.Read = CInt(Res.Substring(10, 1))
            m_MaintePassword.Read = Res.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property PasswordProtectOnOff() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_PasswordProtectOnOff
        End Get
    End Property

    ''' <summary>
    ''' Reads the protect flag as one digit at index 10. The cached value is not reset beforehand.
    ''' </summary>
    Public Function PasswordProtectRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "PG"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_PasswordProtectOnOff.Read = CInt(Res.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The integer is implicitly converted to text for Dat. The flag is taken back from the reply
    ''' without an echo comparison.
    ''' </summary>
    Public Function PasswordProtectWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "PG"

            Dim Dat As String = isOn
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_PasswordProtectOnOff.Read = CInt(Res.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            With m_IntervalTrendCycle
                .Read = 0

                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "XP"

                Dim Dat As String = ""
                Dim RD As String = "R"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                ' The cycle occupies 3 characters from index 10. CInt accepts the leading spaces
                ' that the write side pads with.
                m_IntervalTrendCycle.Read = CInt(Res.Substring(10, 3))

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' Clearing Read before sending means a failed or unconfirmed write leaves 0 cached,
            ' not the old cycle.
            m_IntervalTrendCycle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "XP"

            ' PadLeft(3) right-aligns the value in a 3-character field, so 5 becomes "  5" and 120
            ' stays "120". Because of this, the echo check always compares exactly 3 characters
            ' for values up to 999.
            Dim Dat As String = CStr(intervalTrendCycle).PadLeft(3)
            Dim RD As String = "W"

            Dim iRtn As Integer = 0
            Dim Res As String = ""

            Dim cnt As Integer = 1

            Do
                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                If Dat = Res.Substring(10, Dat.Length) Then Exit Do

                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                cnt = cnt + 1
            Loop

            m_IntervalTrendCycle.Read = CInt(Res.Substring(10, 3))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the overwrite flag. If the character at index 10 equals ACK, no value is parsed and
    ''' Read stays 0.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            With m_DataLogOverwriteOnOff
                .Read = 0

                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "XW"

                Dim Dat As String = ""
                Dim RD As String = "R"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                If Res.Substring(10, 1) <> ACK Then
                    m_DataLogOverwriteOnOff.Read = CInt(Res.Substring(10, 1))
                End If

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "XW"

            ' CStr gives the decimal text of the flag, so a single digit is sent and compared in
            ' the echo loop below.
            Dim Dat As String = CStr(isOn)
            Dim RD As String = "W"

            Dim iRtn As Integer = 0
            Dim Res As String = ""

            Dim cnt As Integer = 1

            Do
                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                If Dat = Res.Substring(10, Dat.Length) Then Exit Do

                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                cnt = cnt + 1
            Loop

            m_DataLogOverwriteOnOff.Read = CInt(Res.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Indexes the cached array directly. An Index outside its bounds throws from this getter,
    ''' while the Read and Write methods below catch the same error and return -9.
    ''' </summary>
    Public ReadOnly Property RadioRuleString(ByVal Index As Integer) As BaseCommunication.StructureCommandResponse9
        Get
            Return m_RadioRuleString(Index)
        End Get
    End Property

    ''' <summary>
    ''' Sends the index as the data and caches the 30-character text from index 12, trimmed of
    ''' padding. The cached entry is set to Nothing first, so a failure leaves no text.
    ''' </summary>
    Public Function RadioRuleStringRead(ByVal Index As Integer) As Integer
        Try
            m_RadioRuleString(Index).Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "V0"

            Dim Dat As String = CStr(Index)
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_RadioRuleString(Index).Read = Res.Substring(12, 30).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function RadioRuleStringWrite(ByVal Index As Integer, ByVal dat As String) As Integer
        Try
            m_RadioRuleString(Index).Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "V0"

            ' PadRight fills the text to 30 characters, so "abc" is followed by 27 spaces.
            ' PadRight never shortens, so longer text is sent whole, while only 30 characters are
            ' read back from the reply.
            Dim Dat1 As String = Index & "," & dat.PadRight(30, " "c)
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat1, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' The echo is cached without comparing it to the text sent.
            m_RadioRuleString(Index).Read = Res.Substring(12, 30).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property RadioRuleIcon(ByVal Index As Integer) As Integer
        Get
            Return m_RadioRuleIcon(Index)
        End Get
    End Property

    ''' <summary>
    ''' Fetches the icon number for one index. The cached entry is reset to 0 first, so a failed
    ''' read leaves 0.
    ''' </summary>
    Public Function RadioRuleIconRead(ByVal Index As Integer) As Integer
        Try
            m_RadioRuleIcon(Index) = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "V1"

            Dim Dat As String = CStr(Index)
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' Only the single character at index 12 is read. An icon number of two or more digits
            ' would be cached by its first digit.
            m_RadioRuleIcon(Index) = CInt(Res.Substring(12, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function RadioRuleIconWrite(ByVal Index As Integer, ByVal dat As Integer) As Integer
        Try
            m_RadioRuleIcon(Index) = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "V1"

            ' The index and the icon number are joined as "index,number" with implicit conversion
            ' to text.
            Dim Dat1 As String = Index & "," & dat
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat1, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_RadioRuleIcon(Index) = CInt(Res.Substring(12, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DateTimeRead() As Integer
        Try
            ' A fixed literal date is stored first, so a failed exchange or a parse error leaves
            ' that known value in Read and not the last time read.
            m_DateTime.Read = #4/1/2000#

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "HC"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' The 12 characters from index 10 match the yyMMddHHmmss layout that the write sends.
            ' yyMMddHHmmss2DateTime turns them into a Date.
            Dim Res1 As String = Res.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(Res1)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
        Try
            ' Only Write is cleared. The device's echoed time, converted from the reply, is stored
            ' in Read, so callers check Read to see what the device accepted.
            m_DateTime.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "HC"

            ' Formats the Date into a 12-character string: two-digit year, month, day, 24-hour
            ' hour, minutes and seconds.
            Dim Dat As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim RD As String = "W"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            Dim Res1 As String = Res.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(Res1)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' The ROM number is the 5 characters from index 10, trimmed. The IR and SUB variants below
    ''' parse the same way with their own command codes.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "VP"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_RomNumber.Read = Res.Substring(10, 5).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the field that SUBRomNumberRead fills.
    ''' </summary>
    Public ReadOnly Property SUMRomNumber() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_SUBRomNumber
        End Get
    End Property

    Public Function SUBRomNumberRead() As Integer
        Try
            m_SUBRomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "VQ"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_SUBRomNumber.Read = Res.Substring(10, 5).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public ReadOnly Property IRRomNumber() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_IRRomNumber
        End Get
    End Property

    Public Function IRRomNumberRead() As Integer
        Try
            m_IRRomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "IV"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            m_IRRomNumber.Read = Res.Substring(10, 5).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property BLERomNumber() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_BLERomNumber
        End Get
    End Property

    Public Function BLERomNumberRead() As Integer
        Try
            m_BLERomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "VN"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' This reply carries an 8-character field from index 10, unlike the 5-character fields
            ' of the other ROM reads.
            m_BLERomNumber.Read = Res.Substring(10, 8).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Caches 4 characters of sum text from index 10. When the character at index 10 equals ACK,
    ''' "----" is stored instead, so callers always find a 4-character display value after a
    ''' successful exchange.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Try
            With m_SUMValue
                .Read = Nothing

                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "VS"

                Dim Dat As String = ""
                Dim RD As String = "R"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                If Res.Substring(10, 1) <> ACK Then
                    m_SUMValue.Read = Res.Substring(10, 4)
                Else
                    m_SUMValue.Read = "----"
                End If
            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property SUBSUMValue() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_SUBSUMValue
        End Get
    End Property

    Public Function SUBSUMValueRead() As Integer
        Try
            m_SUBSUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "VT"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' The same ACK test as SUMValueRead: an ACK reply gives "----", and anything else
            ' gives the 4 characters from index 10.
            If Res.Substring(10, 1) <> ACK Then
                m_SUBSUMValue.Read = Res.Substring(10, 4)
            Else
                m_SUBSUMValue.Read = "----"
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property IRSUMValue() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_IRSUMValue
        End Get
    End Property

    Public Function IRSUMValueRead() As Integer
        Try
            m_IRSUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD As String = "FQ"

            Dim Dat As String = ""
            Dim RD As String = "R"

            Dim Res As String = ""
            Dim iRtn As Integer = 0

            iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

            If iRtn <> 0 Then Return iRtn

            ' The same handling again for the "FQ" reply. A reply shorter than 14 characters that
            ' is not an ACK throws, and the method returns -9.
            If Res.Substring(10, 1) <> ACK Then
                m_IRSUMValue.Read = Res.Substring(10, 4)
            Else
                m_IRSUMValue.Read = "----"
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Sends a write with no data and records in Write whether the device acknowledged it. The
    ''' method returns 0 whenever the exchange completes, so callers must check m_DefaultSet.Write
    ''' to know if the reply was an ACK.
    ''' </summary>
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            With m_DefaultSet
                .Write = False

                m_CommTimeOut = g_Setting.TimeOutA

                Dim CMD As String = "UX"

                Dim Dat As String = ""
                Dim RD As String = "W"

                Dim Res As String = ""
                Dim iRtn As Integer = 0

                iRtn = MakeCmdStrAndSendCmdStr(CMD, RD, Dat, EOT, Res, 10, "02")

                If iRtn <> 0 Then Return iRtn

                ' Only an ACK at index 10 counts as accepted. Any other character sets Write to
                ' False, and the result is still 0.
                If Res.Substring(10, 1) = ACK Then
                    m_DefaultSet.Write = True
                Else
                    m_DefaultSet.Write = False
                End If

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
