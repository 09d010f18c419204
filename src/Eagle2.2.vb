' Reads and writes device settings over a serial command protocol, storing the parsed values in
' member fields of the class. Every method sets m_CommTimeOut, then passes a two-letter command
' head, an R or W type and an optional payload to MakeCmdStrAndSendCmdStr, which fills nReceive
' and returns 0 on success. Each method here starts parsing the reply data at character 10,
' reading hexadecimal or decimal fields separated by commas. Writes resend until the reply echoes
' the payload and return -5 when the retries run out; every exception caught here becomes -9. The
' HE and WB writes depend on an earlier read, because the read sets the flag that decides whether
' the write sends anything.
Imports System
Imports System.IO.Ports
Imports System.Convert
Imports System.Math
Imports DockingE2.General
Imports DockingE2.CustomCollections

Partial Public Class EAGLE2
    Inherits BaseDevice

    '------------------------------ Auto Request & Send Command -------------------------------------------
    Public Overrides Function CatMeEVRead() As Integer
        ' Clearing all three fields first means a failed read leaves zeros rather than stale
        ' values. This command never fills Data3, so it stays 0.
        Try
            m_CatMeEV.Data1 = 0
            m_CatMeEV.Data2 = 0
            m_CatMeEV.Data3 = 0

            ' m_CommTimeOut is shared by every command in the class, so each method sets it before
            ' sending.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "HH"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            ' A nonzero result from the send routine is returned to the caller unchanged, and no
            ' parsing is attempted.
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                CatMeEVRead = RES
                Exit Function
            End If
            ' Two two-digit hex fields sit at offsets 10 and 13, with a comma between them. For
            ' example, reply data "1A,05" gives Data1 = 26 and Data2 = 5. A shorter reply makes
            ' Substring throw, and the method returns -9.
            m_CatMeEV.Data1 = CInt("&H" & nReceive.Substring(10, 2))
            m_CatMeEV.Data2 = CInt("&H" & nReceive.Substring(13, 2))
            CatMeEVRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            CatMeEVRead = -9
        End Try
    End Function


    ''' <summary>
    ''' Sends both values and then caches the echoed pair. Unlike the read, it does not zero the
    ''' fields first, so a failed write keeps the previous cached values.
    ''' </summary>
    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "HH"
            Dim CmdType As String = "W"
            ' Each value is sent as at least two hex digits, so CATData 5 and MEData 26 become
            ' "05,1A". This is the same layout the read parses.
            Dim nSend As String = Hex(CATData).PadLeft(2, "0"c) & "," & Hex(MEData).PadLeft(2, "0"c)


            Dim nReceive As String = ""
            Dim RES As Integer
            Dim i As Integer = 1
            ' The attempt counter i starts at 1 and the write fails only after a mismatch when i
            ' exceeds MaxRetry. With MaxRetry = 3 the command is sent up to four times. A send
            ' error ends the loop at once, with no retry.
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    CatMeEVWrite = RES
                    Exit Function
                End If
                ' The device counts as having accepted the value only when the reply data at
                ' offset 10 repeats the payload exactly. A reply too short for the comparison
                ' throws and yields -9.
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    CatMeEVWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            ' The cache is refreshed from the echoed reply, not from the arguments, so it matches
            ' what the device reported.
            m_CatMeEV.Data1 = CInt("&H" & nReceive.Substring(10, 2))
            m_CatMeEV.Data2 = CInt("&H" & nReceive.Substring(13, 2))
            CatMeEVWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            CatMeEVWrite = -9
        End Try
    End Function


    Public Overrides Function CatMeH2DARead() As Integer
        Try
            m_CatMeH2DA.Data1 = 0
            m_CatMeH2DA.Data2 = 0
            m_CatMeH2DA.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "HE"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                CatMeH2DARead = RES
                Exit Function
            End If

            ' The data runs from offset 10 to four characters before the end of the reply. Those
            ' last four characters are dropped before the split on commas.
            Dim temp As String = nReceive.Substring(10)
            temp = Microsoft.VisualBasic.Left(temp, Len(temp) - 4)
            Dim arr() As String = Split(temp, ",")

            ' If there are fewer than two fields, arr(1) throws and the method returns -9. In that
            ' case m_invalidHE keeps whatever value it had before.
            m_CatMeH2DA.Data1 = CInt("&H" & arr(0))
            m_CatMeH2DA.Data2 = CInt("&H" & arr(1))

            ' A two-field reply leaves the third value missing. Data3 is then set to &HAA and
            ' m_invalidHE is raised, which makes CatMeH2DAWrite return 0 without sending anything.
            If (arr.Length = 3) Then
                m_CatMeH2DA.Data3 = CInt("&H" & arr(2))
                m_invalidHE = False
            Else
                m_CatMeH2DA.Data3 = &HAA
                m_invalidHE = True
            End If


            CatMeH2DARead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            CatMeH2DARead = -9
        End Try
    End Function

    ''' <summary>
    ''' Caches the three echoed values only after the device repeats them. Like the EV write, it
    ''' does not clear the fields beforehand.
    ''' </summary>
    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer
        Try
            ' This check depends on CatMeH2DARead having run first. If the last successful read
            ' found only two fields, this write reports success but sends nothing and leaves the
            ' cache untouched.
            If (m_invalidHE = True) Then
                CatMeH2DAWrite = 0
                Exit Function
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "HE"
            Dim CmdType As String = "W"
            ' Three values padded to two hex digits each, so 1, 2 and 255 give "01,02,FF".
            Dim nSend As String = Hex(CATData).PadLeft(2, "0"c) & "," & Hex(MEData).PadLeft(2, "0"c) & "," & Hex(H2Data).PadLeft(2, "0"c)
            Dim nReceive As String = ""

            Dim RES As Integer
            Dim i As Integer = 1
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    CatMeH2DAWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    CatMeH2DAWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            ' The offsets 10, 13 and 16 follow the three-field echo: each field is two characters
            ' followed by a comma.
            m_CatMeH2DA.Data1 = CInt("&H" & nReceive.Substring(10, 2))
            m_CatMeH2DA.Data2 = CInt("&H" & nReceive.Substring(13, 2))
            m_CatMeH2DA.Data3 = CInt("&H" & nReceive.Substring(16, 2))

            CatMeH2DAWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            CatMeH2DAWrite = -9
        End Try
    End Function

    Public Overrides Function CatMeZeroDARead() As Integer
        Try
            m_CatMeZeroDA.Data1 = 0
            m_CatMeZeroDA.Data2 = 0
            m_CatMeZeroDA.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "RP"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                CatMeZeroDARead = RES
                Exit Function
            End If
            ' The zero DA values are four hex digits each, at offsets 10 and 15. For example,
            ' "0200,01F4" gives 512 and 500. Data3 stays 0.
            m_CatMeZeroDA.Data1 = CInt("&H" & nReceive.Substring(10, 4))
            m_CatMeZeroDA.Data2 = CInt("&H" & nReceive.Substring(15, 4))
            CatMeZeroDARead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            CatMeZeroDARead = -9
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other reads, this one does not clear m_MEZeroSpan first, so a failed call leaves
    ''' the previous values in place.
    ''' </summary>
    Public Overrides Function MEZeroSpanRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "SI"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""
            Dim i As Integer
            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                MEZeroSpanRead = RES
                Exit Function
            End If

            ' Four four-digit hex fields spaced five characters apart, at offsets 10, 15, 20 and
            ' 25. A reply shorter than 29 characters throws partway through, leaving the earlier
            ' entries updated and returning -9.
            For i = 0 To 3
                m_MEZeroSpan.Data(i) = CInt("&H" & nReceive.Substring(10 + i * 5, 4))
            Next

            MEZeroSpanRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MEZeroSpanRead = -9
        End Try
    End Function

    Public Overrides Function LBModeRead() As Integer
        Try
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "WB"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                LBModeRead = RES
                Exit Function
            End If

            ' Uses the same trimming and splitting as the HE read. With only two fields, Data3
            ' keeps the 0 set above instead of receiving a placeholder.
            Dim temp As String = nReceive.Substring(10)
            temp = Microsoft.VisualBasic.Left(temp, Len(temp) - 4)
            Dim arr() As String = Split(temp, ",")
            m_LBMode.Data1 = CInt("&H" & arr(0))
            m_LBMode.Data2 = CInt("&H" & arr(1))

            If (arr.Length = 3) Then
                m_LBMode.Data3 = CInt("&H" & arr(2))
                m_invalidWB = False
            Else
                ' Once raised, m_invalidWB makes LBModeWrite return 0 without sending.
                m_invalidWB = True
            End If
            LBModeRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            LBModeRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Sends three settings as comma-separated hex and caches the echoed values. It only runs once
    ''' an earlier LBModeRead has seen three fields.
    ''' </summary>
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        Try

            ' If the last successful LBModeRead found only two fields, this write returns success
            ' without touching the device.
            If (m_invalidWB = True) Then
                LBModeWrite = 0
                Exit Function
            End If
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "WB"
            Dim CmdType As String = "W"
            ' Values are sent as unpadded hex, so 1, 5 and 0 give "1,5,0". This differs from the
            ' two-digit padding used by the HH and HE writes.
            Dim nSend As String = Hex(LBMenu) & "," & Hex(BarTime) & "," & Hex(LeakBuzzer)
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    LBModeWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    LBModeWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            ' Echo fields are read as single characters at offsets 10, 12 and 14. These line up
            ' with the payload only while each value is one hex digit, from 0 to 15.
            m_LBMode.Data1 = CInt("&H" & nReceive.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" & nReceive.Substring(12, 1))
            m_LBMode.Data3 = CInt("&H" & nReceive.Substring(14, 1))

            LBModeWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            LBModeWrite = -9
        End Try
    End Function

    Public Overrides Function AutoZeroRead() As Integer
        Try
            ' Read stays 0 when the reply character is not a digit, so a non-numeric reply still
            ' returns success.
            m_AutoZero.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "SJ"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                AutoZeroRead = RES
                Exit Function
            End If

            If IsNumeric(nReceive.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(nReceive.Substring(10, 1))
            End If

            AutoZeroRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            AutoZeroRead = -9
        End Try
    End Function

    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "SJ"
            Dim CmdType As String = "W"
            ' The implicit Integer-to-String conversion gives decimal text, so 1 becomes "1". The
            ' echo check compares that whole text.
            Dim nSend As String = AutoZero
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    AutoZeroWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    AutoZeroWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            ' Only one character of the echo is stored, so the cached value is a single decimal
            ' digit even if a longer number was sent.
            m_AutoZero.Read = CInt(nReceive.Substring(10, 1))

            AutoZeroWrite = 0
        Catch ex As Exception
            AutoZeroWrite = -9
        End Try
    End Function

    Public Overrides Function ConversionOnOffRead() As Integer
        Try
            m_ConversionOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "LF"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                ConversionOnOffRead = RES
                Exit Function
            End If

            ' If an ACK arrives in place of the data character, Read stays 0 and the call still
            ' returns success. Any other non-digit makes CInt throw and gives -9.
            If (nReceive.Substring(10, 1) <> ACK) Then
                m_ConversionOnOff.Read = CInt(nReceive.Substring(10, 1))
            End If

            ConversionOnOffRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ConversionOnOffRead = -9
        End Try
    End Function

    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "LF"
            Dim CmdType As String = "W"
            ' Sent as decimal text through implicit conversion. Only the first echoed character is
            ' cached afterwards.
            Dim nSend As String = isOn
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    ConversionOnOffWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    ConversionOnOffWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            m_ConversionOnOff.Read = CInt(nReceive.Substring(10, 1))

            ConversionOnOffWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ConversionOnOffWrite = -9
        End Try
    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer
        Try
            m_AlrRangeOnOff.Data1 = 0
            m_AlrRangeOnOff.Data2 = 0
            m_AlrRangeOnOff.Data3 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "LR"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                AlrRangeOnOffRead = RES
                Exit Function
            End If

            ' The single hex digit at offset 10 is turned into binary text padded to eight
            ' characters. Mid counts from 1, so positions 7, 6 and 5 are checked. In
            ' most-significant-first text these are the 2s, 4s and 8s places: "A" (10) becomes
            ' "00001010", giving Data1 = 2, Data2 = 0 and Data3 = 8.
            Dim temp = g_ClsOther.Dec2Bin(CInt("&H" & nReceive.Substring(10, 1))).PadLeft(8, "0"c)
            'Oxy
            m_AlrRangeOnOff.Data1 = IIf(Mid(temp, 7, 1) = "1", 2, 0)

            'H2s
            m_AlrRangeOnOff.Data2 = IIf(Mid(temp, 6, 1) = "1", 4, 0)

            'Co
            m_AlrRangeOnOff.Data3 = IIf(Mid(temp, 5, 1) = "1", 8, 0)

            AlrRangeOnOffRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            AlrRangeOnOffRead = -9
        End Try
    End Function

    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "LR"
            Dim CmdType As String = "W"
            ' The three flags are summed into one hex digit. The read stores 0 or the bit values
            ' 2, 4 and 8, so passing those back gives, for example, 2 + 0 + 8 = 10, sent as "A". A
            ' sum above 15 would need two hex digits, but the reply parsing reads only one.
            Dim nSend As String = Hex(Oxy + H2s + Co)
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    AlrRangeOnOffWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    AlrRangeOnOffWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop

            ' The echoed digit is decoded exactly as in AlrRangeOnOffRead, so the cache shows
            ' which bits the device accepted.
            Dim temp As String = g_ClsOther.Dec2Bin(CInt("&H" & nReceive.Substring(10, 1))).PadLeft(8, "0"c)
            'Oxy
            m_AlrRangeOnOff.Data1 = IIf(Mid(temp, 7, 1) = "1", 2, 0)

            'H2s
            m_AlrRangeOnOff.Data2 = IIf(Mid(temp, 6, 1) = "1", 4, 0)

            'Co
            m_AlrRangeOnOff.Data3 = IIf(Mid(temp, 5, 1) = "1", 8, 0)

            AlrRangeOnOffWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            AlrRangeOnOffWrite = -9
        End Try
    End Function

    Public Overrides Function PasswordOnOffRead() As Integer
        Try
            m_PasswordOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "AL"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                PasswordOnOffRead = RES
                Exit Function
            End If
            ' A single decimal digit. A non-digit makes CInt throw, and the method returns -9.
            m_PasswordOnOff.Read = CInt(nReceive.Substring(10, 1))
            PasswordOnOffRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            PasswordOnOffRead = -9
        End Try
    End Function

    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "AL"
            Dim CmdType As String = "W"
            ' Decimal text through implicit conversion, compared in full against the echo.
            Dim nSend As String = isOn
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    PasswordOnOffWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    PasswordOnOffWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            m_PasswordOnOff.Read = CInt(nReceive.Substring(10, 1))
            PasswordOnOffWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            PasswordOnOffWrite = -9
        End Try
    End Function

    Public Overrides Function PasswordRead() As Integer
        Try
            ' Read is cleared to Nothing, so a failed call leaves no earlier password in the
            ' cache.
            m_Password.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "AQ"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                PasswordRead = RES
                Exit Function
            End If
            ' Exactly four characters are stored as text with no numeric conversion, so leading
            ' zeros are kept.
            m_Password.Read = nReceive.Substring(10, 4)
            PasswordRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            PasswordRead = -9
        End Try
    End Function

    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "AQ"
            Dim CmdType As String = "W"
            ' The payload is the caller's string as given. The echo is compared over its full
            ' length, but only four characters are cached afterwards.
            Dim nSend As String = dat
            Dim nReceive As String = ""

            Dim i As Integer = 1
            Dim RES As Integer
            Do
                RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
                If (RES <> 0) Then
                    PasswordWrite = RES
                    Exit Function
                End If
                If nSend = nReceive.Substring(10, nSend.Length) Then Exit Do
                If (i > g_Setting.MaxRetry) Then
                    PasswordWrite = -5
                    Exit Function
                End If
                i = i + 1
            Loop
            ' The cache is refreshed from the echo, so it holds the device's reply rather than the
            ' argument.
            m_Password.Read = nReceive.Substring(10, 4)
            PasswordWrite = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            PasswordWrite = -9
        End Try
    End Function

    Public Overrides Function LanguageRead() As Integer
        Try
            m_language.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim DAHead As String = "UJ"
            Dim CmdType As String = "R"
            Dim nSend As String = ""
            Dim nReceive As String = ""

            Dim RES As Integer
            RES = MakeCmdStrAndSendCmdStr(DAHead, CmdType, nSend, EOT, nReceive, 10)
            If (RES <> 0) Then
                LanguageRead = RES
                Exit Function
            End If

            ' The language index is a single digit. A non-digit reply leaves Read at 0 and still
            ' returns success.
            If IsNumeric(nReceive.Substring(10, 1)) Then
                m_language.Read = CInt(nReceive.Substring(10, 1))
            End If
            LanguageRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            LanguageRead = -9
        End Try
    End Function

End Class
