' Reads and writes instrument settings for sereis03 over a request/reply command link, and
' BumpExec sends D1 and parses a judgement, two readings and a timestamp. Each method first sets
' m_CommTimeOut from g_Setting.TimeOutA. It then sends a two-letter command with "R" or "W"
' through MakeCmdStrAndSendCmdStr, slices fixed-width fields out of bufGet starting at character
' 10, and caches them in m_ fields. The read-only properties return those cached fields without
' contacting the device. Most write methods resend until the reply echoes the sent data, and
' return -5 when retries run out. Results are 0 on success, the nonzero transport code as
' returned, or -9 when an exception is caught; BumpCondWrite has no handler, so its exceptions
' reach the caller.
Option Strict Off
Option Explicit On

Imports System.Management
Imports DockingE2.General

Partial Public Class sereis03
    Inherits BaseDevice

    'Bump Period Check Method

    'Buzzer Selection

    'SPE No.

    'Disp a max span

    'After Fail

    'Sensor Start Date 

    'TWA is amount

    'Auto WakeUP

    ''' <summary>
    ''' Bump Interval 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function BumpIntervalRead() As Integer
        ' Resets the cached interval to 0 before sending, so a transport failure, an exception or
        ' an ACK-only reply leaves 0 in m_BumpInterval.Read instead of an earlier value.
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_BumpInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BK"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            ' Every request in this class passes Chr(4), 10 and "02" unchanged; only the command,
            ' the R/W flag and the data differ, and the reply is read from bufGet after the call.
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            ' A nonzero code from the send is handed straight back to the caller and no parsing is
            ' attempted.
            If rtn <> 0 Then
                BumpIntervalRead = rtn
                Exit Function
            End If
            ' When the first data character is sACK the device returned no value, so the reset 0
            ' stays; otherwise four hex digits follow, e.g. "001E" gives 30. A reply shorter than
            ' 14 characters makes Substring throw, which ends as -9.
            If bufGet.Substring(10, 1) <> sACK Then
                m_BumpInterval.Read = CInt("&H" & bufGet.Substring(10, 4))
            End If
            BumpIntervalRead = 0
        Catch ex As Exception
            BumpIntervalRead = -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the interval as four zero-padded hex digits and resends until the device echoes them;
    ''' e.g. 30 becomes Hex "1E", padded to "001E".
    ''' </summary>
    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BK"
            topStr = "W"
            dat1 = Hex(calibrationPeriod).PadLeft(4, "0"c)
            bufGet = ""
            tryCnt = 1
            ' At most MaxRetry + 1 sends happen: with MaxRetry = 2, mismatches at tryCnt 1 and 2
            ' pass the check, and the third mismatch finds 2 < 3 and returns -5.
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    BumpIntervalWrite = rtn
                    Exit Function
                End If
                ' Compares the sent text with the same number of reply characters from offset 10;
                ' under Option Strict Off the Boolean result is then compared with True, so a
                ' match ends the loop.
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    BumpIntervalWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            ' The cache is refilled from the device's echo rather than from the argument, so it
            ' holds what the device reports.
            m_BumpInterval.Read = CInt("&H" & bufGet.Substring(10, 4))

            BumpIntervalWrite = 0
        Catch ex As Exception
            BumpIntervalWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the value cached by BumpPeriodCheckMethodRead or BumpPeriodCheckMethodWrite; reading
    ''' the property sends nothing.
    ''' </summary>
    Public ReadOnly Property BumpPeriodCheckMethod() As BaseCommunication.StructureCommandResponse4
        Get
            BumpPeriodCheckMethod = m_BumpPeriodCheckMethod
        End Get
    End Property
    ''' <summary>
    ''' Bump Period Check Method
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BumpPeriodCheckMethodRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_BumpPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BL"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BumpPeriodCheckMethodRead = rtn
                Exit Function
            End If
            If bufGet.Substring(10, 1) <> sACK Then
                ' The method is one decimal character at offset 10, trimmed before CInt; a blank
                ' there trims to an empty string, CInt throws and the call returns -9.
                m_BumpPeriodCheckMethod.Read = CInt(bufGet.Substring(10, 1).Trim)
            End If
            BumpPeriodCheckMethodRead = 0
        Catch ex As Exception
            BumpPeriodCheckMethodRead = -9
        End Try
    End Function
    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BL"
            topStr = "W"
            ' Option Strict Off lets the Integer turn into its decimal text implicitly, e.g. 2
            ' becomes "2", which is both sent and expected back in the echo.
            dat1 = checkMethod
            bufGet = ""
            tryCnt = 1
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    BumpPeriodCheckMethodWrite = rtn
                    Exit Function
                End If
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    BumpPeriodCheckMethodWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            ' Only the first echoed character is parsed into the cache.
            m_BumpPeriodCheckMethod.Read = CInt(bufGet.Substring(10, 1).Trim)

            BumpPeriodCheckMethodWrite = 0
        Catch ex As Exception
            BumpPeriodCheckMethodWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Last Bump Date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LastBumpRead() As Integer
        ' Unlike the single-value reads, nothing is reset first, so after a failed send m_LastBump
        ' keeps its earlier contents.
        Dim cmd1 As String, topStr As String, dat1 As String
        Dim rtn As Integer, cnt1 As Integer, tmp1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BO"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                LastBumpRead = rtn
                Exit Function
            End If

            ' The reply holds SensorCmdCount records of 23 characters from offset 10: a
            ' 12-character date, a 5-character before value, a 5-character after value and one
            ' unread character. For the second sensor the fields start at 33, 45 and 50.
            For cnt1 = 1 To SensorCmdCount
                tmp1 = bufGet.Substring(10 + (cnt1 - 1) * 23, 12)
                m_LastBump.Read.CalDate(cnt1 - 1) = yyMMddHHmmss2DateTime(tmp1)
                tmp1 = bufGet.Substring(10 + (cnt1 - 1) * 23 + 12, 5)
                ' Each 5-character value goes to CheckToGasValuePoint with that sensor's entry in
                ' m_Point.Read.Point, so that array and the CalDate, Before and After arrays need
                ' an entry for every index used; a missing one throws and yields -9.
                m_LastBump.Read.Before(cnt1 - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp1, m_Point.Read.Point(cnt1 - 1))
                tmp1 = bufGet.Substring(10 + (cnt1 - 1) * 23 + 12 + 5, 5)
                m_LastBump.Read.After(cnt1 - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp1, m_Point.Read.Point(cnt1 - 1))
            Next

            LastBumpRead = 0
        Catch ex As Exception
            LastBumpRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Bump Condition
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BumpCondRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            ' Clears m_BumpCond before sending so a failed read leaves none of the previous fields
            ' behind.
            m_BumpCond = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BU"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BumpCondRead = rtn
                Exit Function
            End If
            ' The reply mirrors the write format: three two-digit hex fields at offsets 10, 13 and
            ' 16 with commas between them, then a decimal digit at 19. Example: "05,32,0A,1" gives
            ' 5, 50, 10 and 1.
            m_BumpCond.BumpTime = CInt("&H" & bufGet.Substring(10, 2).Trim)
            m_BumpCond.threshold = CInt("&H" & bufGet.Substring(13, 2).Trim)
            m_BumpCond.BumpFailCalTime = CInt("&H" & bufGet.Substring(16, 2).Trim)
            m_BumpCond.BumpFailCal = CInt(bufGet.Substring(19, 1).Trim)

            BumpCondRead = 0
        Catch ex As Exception
            BumpCondRead = -9
        End Try
    End Function
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String
        Dim tryCnt As Integer

        ' There is no Try block here, so a short reply or bad hex text throws to the caller
        ' instead of producing -9.
        m_CommTimeOut = g_Setting.TimeOutA
        cmd1 = "BU"
        topStr = "W"
        dat1 = ""
        bufGet = ""
        ' Each number becomes two hex digits through Right("00" & Hex(x), 2), e.g. 10 gives "A"
        ' and then "0A". Inputs must stay within 0 to 255, because Right keeps only the last two
        ' digits (300 gives "12C", then "2C").
        dat1 = Right("00" & Hex(BumpTime), 2)
        dat1 = dat1 & "," & Right("00" & Hex(threshold), 2)
        dat1 = dat1 & "," & Right("00" & Hex(BumpFailCalTime), 2)
        ' The last field is appended as decimal text, so BumpFailCal must be one digit to sit at
        ' offset 19 and be parsed back whole.
        dat1 = dat1 & "," & BumpFailCal
        tryCnt = 1
        Do
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                Return rtn
            End If
            If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                Exit Do
            End If
            If g_Setting.MaxRetry < tryCnt Then
                Return -5
            End If
            tryCnt = tryCnt + 1
        Loop
        ' The cache is refilled from the echo at the same offsets BumpCondRead uses.
        m_BumpCond.BumpTime = CInt("&H" & bufGet.Substring(10, 2).Trim)
        m_BumpCond.threshold = CInt("&H" & bufGet.Substring(13, 2).Trim)
        m_BumpCond.BumpFailCalTime = CInt("&H" & bufGet.Substring(16, 2).Trim)
        m_BumpCond.BumpFailCal = CInt(bufGet.Substring(19, 1).Trim)

        Return 0
    End Function

    ''' <summary>
    ''' Bump Function
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function BumpFuncRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_BumpFunc.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BV"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BumpFuncRead = rtn
                Exit Function
            End If
            ' This read has no sACK test: the character at offset 10 is always parsed as one hex
            ' digit, e.g. "A" gives 10.
            m_BumpFunc.Read = CInt("&H" & bufGet.Substring(10, 1))
            BumpFuncRead = 0
        Catch ex As Exception
            BumpFuncRead = -9
        End Try
    End Function
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BV"
            topStr = "W"
            ' Hex gives no padding, so 10 is sent as "A".
            dat1 = Hex(dat)
            bufGet = ""
            ' Sent once, without the echo comparison and retry loop most writes here use; the
            ' cache takes one hex digit from the reply.
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BumpFuncWrite = rtn
                Exit Function
            End If
            m_BumpFunc.Read = CInt("&H" & bufGet.Substring(10, 1))
            BumpFuncWrite = 0
        Catch ex As Exception
            BumpFuncWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Bump Exec
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function BumpExec() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            ' Sends D1 with the W flag and no data, then stores one result record at index 0 of
            ' the m_BumpResult.Read arrays.
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "D1"
            topStr = "W"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BumpExec = rtn
                Exit Function
            End If

            ' Fixed layout from offset 10: judge digit at 10, 5-character result at 12,
            ' 5-character test at 18 and 12-character date at 24; the characters at 11, 17 and 23
            ' are skipped. Both readings are converted by CSngComma.
            m_BumpResult.Read.judge(0) = CInt(bufGet.Substring(10, 1))
            m_BumpResult.Read.result(0) = CSngComma(bufGet.Substring(12, 5))
            m_BumpResult.Read.test(0) = CSngComma(bufGet.Substring(18, 5))
            m_BumpResult.Read.execDate(0) = yyMMddHHmmss2DateTime(bufGet.Substring(24, 12))
            BumpExec = 0
        Catch ex As Exception
            ' This is the only method here that logs the exception message and stack trace before
            ' returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            BumpExec = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the value cached by BuzzerSelectionRead or BuzzerSelectionWrite without contacting
    ''' the device.
    ''' </summary>
    Public ReadOnly Property BuzzerSelection() As BaseCommunication.StructureCommandResponse4
        Get
            BuzzerSelection = m_BuzzerSelection
        End Get
    End Property
    ''' <summary>
    ''' Buzzer Selection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BuzzerSelectionRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_BuzzerSelection.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "AB"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                BuzzerSelectionRead = rtn
                Exit Function
            End If
            ' One decimal digit follows unless the device replied with sACK, in which case the 0
            ' set above is kept.
            If bufGet.Substring(10, 1) <> sACK Then
                m_BuzzerSelection.Read = CInt(bufGet.Substring(10, 1))
            End If
            BuzzerSelectionRead = 0
        Catch ex As Exception
            BuzzerSelectionRead = -9
        End Try
    End Function
    Public Function BuzzerSelectionWrite(ByVal typ As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "AB"
            topStr = "W"
            ' Implicit Integer-to-String conversion; the echo check then compares as many
            ' characters as the decimal text has.
            dat1 = typ
            bufGet = ""
            tryCnt = 1
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    BuzzerSelectionWrite = rtn
                    Exit Function
                End If
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    BuzzerSelectionWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            m_BuzzerSelection.Read = CInt(bufGet.Substring(10, 1))

            BuzzerSelectionWrite = 0
        Catch ex As Exception
            BuzzerSelectionWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Confirmation Beep
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Overrides Function ConfirmationBeepRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            ' Same single-digit read pattern with command XB; this pair overrides BaseDevice
            ' members, so callers holding the base type reach it.
            m_ConfirmationBeep.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "XB"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                ConfirmationBeepRead = rtn
                Exit Function
            End If
            If bufGet.Substring(10, 1) <> sACK Then
                m_ConfirmationBeep.Read = CInt(bufGet.Substring(10, 1))
            End If
            ConfirmationBeepRead = 0
        Catch ex As Exception
            ConfirmationBeepRead = -9
        End Try
    End Function
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "XB"
            topStr = "W"
            dat1 = typ
            bufGet = ""
            tryCnt = 1
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    ConfirmationBeepWrite = rtn
                    Exit Function
                End If
                ' The device must echo the digit at offset 10 before the cache is updated;
                ' otherwise the send repeats up to MaxRetry + 1 times.
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    ConfirmationBeepWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            m_ConfirmationBeep.Read = CInt(bufGet.Substring(10, 1))

            ConfirmationBeepWrite = 0
        Catch ex As Exception
            ConfirmationBeepWrite = -9
        End Try
    End Function
    ''' <summary>
    ''' Holds the trimmed 10-character text from SPENoRead; no write method for BS exists in this
    ''' class.
    ''' </summary>
    Public ReadOnly Property SPENo() As BaseCommunication.StructureCommandResponse9
        Get
            SPENo = m_SPENo
        End Get
    End Property
    ''' <summary>
    ''' SPE No.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SPENoRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "BS"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                SPENoRead = rtn
                Exit Function
            End If
            ' Stored as text, with spaces at either end of the 10-character field removed. m_SPENo
            ' is not reset first, so a failed read keeps the previous text.
            m_SPENo.Read = bufGet.Substring(10, 10).Trim
            SPENoRead = 0
        Catch ex As Exception
            SPENoRead = -9
        End Try
    End Function
    ''' <summary>
    ''' Returns m_spanAllowDisp, which SpanAllowDispRead and SpanAllowDispWrite fill, despite the
    ''' different property name.
    ''' </summary>
    Public ReadOnly Property DispMaxSpan() As BaseCommunication.StructureCommandResponse4
        Get
            DispMaxSpan = m_spanAllowDisp
        End Get
    End Property

    ''' <summary>
    ''' Disp a max span
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SpanAllowDispRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_spanAllowDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PN"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                SpanAllowDispRead = rtn
                Exit Function
            End If
            If bufGet.Substring(10, 1) <> sACK Then
                m_spanAllowDisp.Read = CInt(bufGet.Substring(10, 1))
            End If
            SpanAllowDispRead = 0
        Catch ex As Exception
            SpanAllowDispRead = -9
        End Try
    End Function
    Public Function SpanAllowDispWrite(ByVal typ As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PN"
            topStr = "W"
            dat1 = typ
            bufGet = ""
            tryCnt = 1
            Do
                ' Command PN follows the same echo-and-retry pattern: a nonzero send code returns
                ' at once, a mismatch retries, and only a match updates m_spanAllowDisp.
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    SpanAllowDispWrite = rtn
                    Exit Function
                End If
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    SpanAllowDispWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            m_spanAllowDisp.Read = CInt(bufGet.Substring(10, 1))

            SpanAllowDispWrite = 0
        Catch ex As Exception
            SpanAllowDispWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns m_AfterFail, which AfterFailRead and AfterFailWrite fill.
    ''' </summary>
    Public ReadOnly Property FailAct() As BaseCommunication.StructureCommandResponse4
        Get
            FailAct = m_AfterFail
        End Get
    End Property
    ''' <summary>
    ''' After Fail
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AfterFailRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_AfterFail.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PM"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                AfterFailRead = rtn
                Exit Function
            End If
            If bufGet.Substring(10, 1) <> sACK Then
                m_AfterFail.Read = CInt(bufGet.Substring(10, 1))
            End If
            AfterFailRead = 0
        Catch ex As Exception
            AfterFailRead = -9
        End Try
    End Function
    Public Function AfterFailWrite(ByVal typ As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PM"
            topStr = "W"
            dat1 = typ
            bufGet = ""
            tryCnt = 1
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    AfterFailWrite = rtn
                    Exit Function
                End If
                ' The write counts as done only when the echoed characters at offset 10 equal the
                ' decimal text sent.
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    AfterFailWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            m_AfterFail.Read = CInt(bufGet.Substring(10, 1))

            AfterFailWrite = 0
        Catch ex As Exception
            AfterFailWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns m_StartDate, filled from a 6-character reply field by StartDateRead or
    ''' StartDateWrite.
    ''' </summary>
    Public ReadOnly Property SensorStartDate() As BaseCommunication.StructureCommandResponse9
        Get
            SensorStartDate = m_StartDate
        End Get
    End Property
    ''' <summary>
    ''' Sensor Start Date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StartDateRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PS"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                StartDateRead = rtn
                Exit Function
            End If
            ' Kept as trimmed text rather than parsed into a date; no reset precedes the send, so
            ' a failure keeps the earlier value.
            m_StartDate.Read = bufGet.Substring(10, 6).Trim
            StartDateRead = 0
        Catch ex As Exception
            StartDateRead = -9
        End Try
    End Function
    ''' <summary>
    ''' Sends dat unchanged in one attempt with no echo check; the cache is taken from the reply, so
    ''' it shows what the device returned rather than dat.
    ''' </summary>
    Public Function StartDateWrite(ByVal dat As String) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim bufGet As String, fromSen As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "PS"
            topStr = "W"
            dat1 = dat
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                StartDateWrite = rtn
                Exit Function
            End If
            m_StartDate.Read = bufGet.Substring(10, 6).Trim
            StartDateWrite = 0
        Catch ex As Exception
            StartDateWrite = -9
        End Try
    End Function

    ''' <summary>
    ''' Returns m_TWAisAmount, which TWAisAmountRead and TWAisAmountWrite maintain.
    ''' </summary>
    Public ReadOnly Property TWAtype() As BaseCommunication.StructureCommandResponse4
        Get
            TWAtype = m_TWAisAmount
        End Get
    End Property
    ''' <summary>
    ''' TWA is amount
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TWAisAmountRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_TWAisAmount.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "AK"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                TWAisAmountRead = rtn
                Exit Function
            End If
            If bufGet.Substring(10, 1) <> sACK Then
                m_TWAisAmount.Read = CInt(bufGet.Substring(10, 1))
            End If
            TWAisAmountRead = 0
        Catch ex As Exception
            TWAisAmountRead = -9
        End Try
    End Function
    Public Function TWAisAmountWrite(ByVal typ As Integer) As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String, tryCnt As Integer
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "AK"
            topStr = "W"
            dat1 = typ
            bufGet = ""
            tryCnt = 1
            Do
                rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
                If rtn <> 0 Then
                    TWAisAmountWrite = rtn
                    Exit Function
                End If
                ' Exits on a matching echo; after MaxRetry + 1 mismatching replies the method
                ' returns -5 and m_TWAisAmount keeps its earlier value.
                If dat1 = bufGet.Substring(10, dat1.Length) = True Then
                    Exit Do
                End If
                If g_Setting.MaxRetry < tryCnt Then
                    TWAisAmountWrite = -5
                    Exit Function
                End If
                tryCnt = tryCnt + 1
            Loop
            m_TWAisAmount.Read = CInt(bufGet.Substring(10, 1))

            TWAisAmountWrite = 0
        Catch ex As Exception
            TWAisAmountWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Returns m_AutoWakeUP; only AutoWakeUPRead fills it, as this class has no write for JW.
    ''' </summary>
    Public ReadOnly Property AutoWakeUP() As BaseCommunication.StructureCommandResponse4
        Get
            AutoWakeUP = m_AutoWakeUP
        End Get
    End Property
    ''' <summary>
    ''' Auto WakeUP
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AutoWakeUPRead() As Integer
        Dim rtn As Integer, cmd1 As String, topStr As String, dat1 As String
        Dim len As Integer
        Dim bufGet As String, fromSen As String

        Try
            m_AutoWakeUP.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            cmd1 = "JW"
            topStr = "R"
            dat1 = ""
            bufGet = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd1, topStr, dat1, Chr(4), bufGet, 10, "02")
            If rtn <> 0 Then
                AutoWakeUPRead = rtn
                Exit Function
            End If
            ' The JW reply carries one decimal digit at offset 10 unless that character is sACK,
            ' which leaves the 0 set before the send.
            If bufGet.Substring(10, 1) <> sACK Then
                m_AutoWakeUP.Read = CInt(bufGet.Substring(10, 1))
            End If
            AutoWakeUPRead = 0
        Catch ex As Exception
            AutoWakeUPRead = -9
        End Try
    End Function

End Class
