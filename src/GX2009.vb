' Reads and writes device settings for GX2009 over a text command protocol. Each method sets the
' communication timeout, then sends a two-letter item code with R or W through
' MakeCmdStrAndSendCmdStr, and parses the reply payload starting at character 10. Reads store the
' decoded reply in the matching m_...Read field. Most writes resend until the device echoes the
' exact value string, then store that echo rather than the argument. Per-sensor items use
' five-character fields converted with each sensor's m_Point.Read entry, so m_Point.Read must be
' filled before those calls. Methods return 0 on success, the send routine's nonzero code
' unchanged, -5 when a write's echo retries run out, and -9 for any exception.
Imports DockingE2.Gadget
Imports DockingE2.Format

Partial Public Class GX2009
    Inherits BaseDevice

#Region "Common Method"

#Region "User ID"

    ''' <summary>
    ''' Sends the user text under item XZ in a single exchange, with no echo check or retry. On
    ''' success, m_User is taken from the device reply, not from the argument, so it holds what the
    ''' device reports.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Try

            ' Every exchange in this class uses TimeOutA, assigned to the instance on each call
            ' before the send.
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "XZ"
            Dim kind As String = "W"
            ' PadRight fills with spaces up to 16 characters but never truncates, so longer text
            ' is sent whole.
            Dim value As String = user.PadRight(16, " "c)
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            ' The reply comes back in recvStr. Every parse below starts at offset 10, so the first
            ' ten characters are never read here.
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            ' A reply shorter than 26 characters makes Substring throw, and the Catch turns that
            ' into -9.
            m_User = recvStr.Substring(10, 16)

            Return 0

        Catch ex As Exception
            ' Any exception, including a short reply or a failed conversion, collapses into this
            ' one code, and the cause is not kept.
            Return -9
        End Try
    End Function

#End Region

#Region "Date Time"

    Public Overrides Function DateTimeRead() As Integer
        Try
            ' Preset to 1 April 2000 before the exchange, so a failed or malformed exchange leaves
            ' this fixed value rather than an earlier reading.
            m_DateTime.Read = #4/1/2000#
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "HC"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            ' The payload is twelve digits, two each for year, month, day, hour, minute and
            ' second, converted by yyMMddHHmmss2DateTime.
            Dim tmp As String = recvStr.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(tmp)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the clock under item HC with no echo check or retry. m_DateTime.Write is reset at the
    ''' start and never set again here. The time the device returns goes into m_DateTime.Read, so
    ''' after success Read mirrors the device and Write stays at its default.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
        Try
            m_DateTime.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            'Make Command String and Send
            Dim DeviceKind As String = "HC"
            Dim kind As String = "W"
            ' The custom pattern pads every part to two digits, so the value is always twelve
            ' characters and the year loses its century.
            Dim value As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If
            Dim tmp As String = recvStr.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(tmp)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "Alarm"

#Region "First Alarm"

    ''' <summary>
    ''' Reads the first alarm level of each sensor under item A1 into m_FirstAlarm.Read.SensorValue.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            'Send Command String and Receive String
            Dim DeviceKind As String = "A1"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            ' Field I (1-based) starts at 10 + (I - 1) * 6, giving five characters plus one
            ' separator per sensor. For I = 3 that is offset 22, characters 22 to 26. Trim removes
            ' padding before the text is converted with that sensor's m_Point.Read entry.
            For I As Integer = 1 To SensorCmdCount
                Dim tmp As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_FirstAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' sensorValue needs at least SensorCmdCount entries. A shorter array throws inside the loop
    ''' and the method returns -9.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            'Make Command String and Send
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "A1"
            Dim kind As String = "W"
            Dim value As String = ""

            Dim Tmp As String
            Dim Tmp2 As String = ""
            ' Builds right-aligned five-character fields joined by commas. Tmp2 is empty before
            ' the first sensor and a comma afterwards, so two sensors give something like "  1.5,
            ' 10.0", eleven characters in the same layout the read parser slices.
            For I As Integer = 0 To SensorCmdCount - 1
                Tmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(I), m_Point.Read.Point(I), 5)
                value &= Tmp2 & Tmp.PadLeft(5, " "c)
                Tmp2 = ","
            Next

            Dim recvStr As String
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            recvStr = ""
            Dim count As Integer = 1
            ' Resends until the echoed payload equals value exactly. count starts at 1 and the
            ' limit is checked only after a mismatch, so with MaxRetry = 2 the command goes out at
            ' most three times before -5 is returned.
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                ' A reply shorter than 10 + value.Length characters throws here and ends in -9,
                ' not in a retry.
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            ' Values are re-parsed from the verified echo exactly as FirstAlarmRead does, so
            ' m_FirstAlarm.Read reflects the device after the write.
            For I As Integer = 1 To SensorCmdCount
                Dim recvValue As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_FirstAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, recvValue, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "Second Alarm"

    ''' <summary>
    ''' Same field layout and conversion as FirstAlarmRead, for item A2 into m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            'Send Command String and Receive String
            Dim DeviceKind As String = "A2"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            For I As Integer = 1 To SensorCmdCount
                Dim tmp As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Same build, echo-verify and store sequence as FirstAlarmWrite, for item A2.
    ''' m_SecondAlarm.Read changes only when the echo matched.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            'Make Command String and Send
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "A2"
            Dim kind As String = "W"
            Dim value As String = ""

            Dim Tmp As String
            Dim Tmp2 As String = ""
            For I As Integer = 0 To SensorCmdCount - 1
                Tmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(I), m_Point.Read.Point(I), 5)
                value &= Tmp2 & Tmp.PadLeft(5, " "c)
                Tmp2 = ","
            Next

            Dim recvStr As String
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            recvStr = ""
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            For I As Integer = 1 To SensorCmdCount
                Dim recvValue As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, recvValue, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "STEL Alarm"

    ''' <summary>
    ''' Same as FirstAlarmRead for item AS, filling m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            'Send Command String and Receive String
            Dim DeviceKind As String = "AS"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            For I As Integer = 1 To SensorCmdCount
                Dim tmp As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same as FirstAlarmWrite for item AS. On -5 or a send error, m_STELAlarm.Read keeps its
    ''' previous values.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            'Make Command String and Send
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "AS"
            Dim kind As String = "W"
            Dim value As String = ""

            Dim Tmp As String
            Dim Tmp2 As String = ""
            For I As Integer = 0 To SensorCmdCount - 1
                Tmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(I), m_Point.Read.Point(I), 5)
                value &= Tmp2 & Tmp.PadLeft(5, " "c)
                Tmp2 = ","
            Next

            Dim recvStr As String
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            recvStr = ""
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            For I As Integer = 1 To SensorCmdCount
                Dim recvValue As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, recvValue, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "TWA Alarm"

    ''' <summary>
    ''' Same as FirstAlarmRead for item AW, filling m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            'Send Command String and Receive String
            Dim DeviceKind As String = "AW"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            For I As Integer = 1 To SensorCmdCount
                Dim tmp As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(I - 1))
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same as FirstAlarmWrite for item AW, with m_TWAAlarm.Read updated from the matched echo.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            'Make Command String and Send
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "AW"
            Dim kind As String = "W"
            Dim value As String = ""

            Dim Tmp As String
            Dim Tmp2 As String = ""
            For I As Integer = 0 To SensorCmdCount - 1
                Tmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(I), m_Point.Read.Point(I), 5)
                value &= Tmp2 & Tmp.PadLeft(5, " "c)
                Tmp2 = ","
            Next

            Dim recvStr As String
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            recvStr = ""
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            For I As Integer = 1 To SensorCmdCount
                Dim recvValue As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, recvValue, m_Point.Read.Point(I - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Reads item SA per sensor like the alarm reads. A field of five asterisks marks a sensor with
    ''' no value and is stored as -100 instead of being converted.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            'Send Command String and Receive String
            Dim DeviceKind As String = "SA"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            For I As Integer = 1 To SensorCmdCount
                Dim tmp As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                ' Trim leaves asterisks alone, so the comparison sees the full five-character
                ' marker.
                If tmp = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(I - 1) = -100
                Else
                    m_AutoCALDensity.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(I - 1))
                End If
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes item SA. A -100 entry is sent as five asterisks, mirroring the read, so values read
    ''' and written back unchanged round-trip.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            'Make Command String and Send
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "SA"
            Dim kind As String = "W"
            Dim value As String = ""

            Dim Tmp As String
            Dim Tmp2 As String = ""
            For I As Integer = 0 To SensorCmdCount - 1
                If sensorValue(I) = -100 Then
                    value &= Tmp2 & ("*****")
                Else
                    ' The width 5 is passed to GasValueAtFormatSendPoint, and its result is
                    ' appended as returned, with no PadLeft step.
                    Tmp = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(I), m_Point.Read.Point(I), 5)
                    value &= Tmp2 & Tmp
                End If
                Tmp2 = ","
            Next

            Dim recvStr As String
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            recvStr = ""
            Dim count As Integer = 1
            ' Echo verification works as in the alarm writes. The whole string must match,
            ' asterisk markers included.
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            ' Decodes the echo the same way as AutoCALDensityRead, restoring -100 for asterisk
            ' fields.
            For I As Integer = 1 To SensorCmdCount
                Dim recvValue As String = recvStr.Substring(10 + (I - 1) * 6, 5).Trim
                If recvValue = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(I - 1) = -100
                Else
                    m_AutoCALDensity.Read.SensorValue(I - 1) = g_ClsOther.CheckToGasValuePoint(True, recvValue, m_Point.Read.Point(I - 1))
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads item AP as a single-character setting. m_AlarmPattern.Read is reset to Nothing first,
    ''' so it stays at its default when the exchange fails or the first payload character is ACK,
    ''' Chr(6), instead of a digit.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            m_AlarmPattern.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "AP"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            'Result judge 
            If recvStr.Substring(10, 1) <> Chr(6) Then
                ' CInt of a non-numeric character throws, which yields -9.
                m_AlarmPattern.Read = CInt(recvStr.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' isOn is sent as its decimal text, so 1 becomes "1", and is resent until the device echoes
    ''' it.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            'Make Command String and Send
            Dim DeviceKind As String = "AP"
            Dim kind As String = "W"
            Dim value As String = CStr(isOn)
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            ' Only the first echoed character is parsed, so the stored value is one digit taken
            ' from the reply.
            m_AlarmPattern.Read = CInt(recvStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads item XP, whose payload is four hexadecimal digits, and clears the cached value first
    ''' so a failure leaves it at its default.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            m_IntervalTrendCycle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "XP"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            ' The "&H" prefix makes CInt parse hexadecimal, so "012C" becomes 300.
            m_IntervalTrendCycle.Read = CInt("&H" & recvStr.Substring(10, 4))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Clears m_IntervalTrendCycle.Read before sending, so any failure leaves the default rather
    ''' than an older number.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            m_IntervalTrendCycle.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            'Make Command String and Send
            Dim DeviceKind As String = "XP"
            Dim kind As String = "W"
            ' Hex gives uppercase digits and PadLeft fills with zeros to four, so 300 becomes
            ' "12C" and then "012C". Values 0 to 65535 fit in four digits.
            Dim value As String = Hex(intervalTrendCycle).PadLeft(4, "0"c)
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            ' Stores the echoed value parsed back from hexadecimal, not the argument.
            m_IntervalTrendCycle.Read = CInt("&H" & recvStr.Substring(10, 4))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same single-character pattern as AlarmPatternRead, for item SD. An ACK reply leaves
    ''' m_CalibrationReminder.Read at its cleared default.
    ''' </summary>
    Public Overrides Function CalibrationReminderRead() As Integer
        Try
            m_CalibrationReminder.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "SD"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            'Result judge 
            If recvStr.Substring(10, 1) <> Chr(6) Then
                m_CalibrationReminder.Read = CInt(recvStr.Substring(10, 1))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Echo-verified single-value write like AlarmPatternWrite, for item SD. The cached value is
    ''' not cleared first, so a failure keeps the previous reading.
    ''' </summary>
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            'Make Command String and Send
            Dim DeviceKind As String = "SD"
            Dim kind As String = "W"
            Dim value As String = CStr(isOn)
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            m_CalibrationReminder.Read = CInt(recvStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Item SM, parsed as in AlarmPatternRead. Because of Trim, a space in the first payload
    ''' position reaches CInt as an empty string, which throws and returns -9.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            m_CalibrationPeriodCheckMethod.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            'Make Command String and Send
            Dim DeviceKind As String = "SM"
            Dim kind As String = "R"
            Dim value As String = ""
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
            If rtnCode <> 0 Then
                Return rtnCode
            End If

            'Result judge 
            If recvStr.Substring(10, 1) <> Chr(6) Then
                m_CalibrationPeriodCheckMethod.Read = CInt(recvStr.Substring(10, 1).Trim)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Write for item SM with the same echo loop. The stored value comes from the first echoed
    ''' character, trimmed.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            'Make Command String and Send
            Dim DeviceKind As String = "SM"
            Dim kind As String = "W"
            Dim value As String = CStr(checkMethod)
            Dim recvStr As String = ""
            Dim rtnCode As Integer
            Dim StartChar As String = "02"
            Dim count As Integer = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(DeviceKind, kind, value, Chr(4), recvStr, 10, StartChar)
                If rtnCode <> 0 Then Return rtnCode
                If value = recvStr.Substring(10, value.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count += 1
            Loop

            m_CalibrationPeriodCheckMethod.Read = CInt(recvStr.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

#End Region

End Class
