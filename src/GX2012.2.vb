' Reads and writes the GX2012's settings one command at a time: station and user IDs, the clock,
' per-sensor alarm thresholds, the auto-calibration density, the alarm pattern and the interval
' trend cycle. Every method sets m_CommTimeOut from g_Setting.TimeOutA, builds a two-letter group,
' an R or W type and a value, and hands them to MakeCmdStrAndSendCmdStr, which fills revCode with
' the reply. The method then cuts fixed offsets out of that reply into the matching m_ field. Most
' writes resend until the reply echoes the sent value at offset 10, giving up after
' g_Setting.MaxRetry. Per-sensor values are converted using m_Point.Read.Point, so they depend on
' whatever point data is held when the call runs.
Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Sends group XS with "****" in the value position instead of a hex index, and stores the
    ''' 16-character station text from the reply in m_Station.
    ''' </summary>
    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XS"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer

            cmdValue = "****"
            revCode = ""
            ' revCode is read after this call, so the call is what fills it; a reply shorter than
            ' offset plus length makes Substring throw, which ends in the Catch below.
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            ' Any non-success code from the send is returned unchanged, and m_Station keeps its
            ' previous value.
            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' The reply repeats the value at offset 10, so a four-character index plus a comma
            ' puts the 16-character text at offset 15.
            m_Station = revCode.Substring(15, 16)

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            ' Unlike the other methods in this class, this one writes the exception message and
            ' stack trace to the application log before returning UNDEFINED.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Writes each entry of lst to its own slot, using the array position as the slot number. After
    ''' each write it checks the device's echo and stores what the device reports in
    ''' m_StationID.Read.List. An empty array sends nothing and returns SUCCESS. A failure partway
    ''' through returns at once, so earlier slots are already written and their Read entries
    ''' updated.
    ''' </summary>
    Public Overrides Function StationIDWrite(ByVal lst As String()) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XS"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String

            Dim retry, rtnCode As Integer

            revCode = ""

            For i As Integer = 0 To lst.Length - 1
                ' The slot number is uppercase hex padded to four digits, e.g. i = 10 gives
                ' "000A,". Names shorter than 16 characters are padded with spaces to 16.
                cmdValue = Hex(i).PadLeft(4, "0") & "," & lst(i).PadRight(16)

                ' With MaxRetry = 3, mismatches at retry 1, 2 and 3 resend, and the fourth
                ' mismatch (retry 4 > 3) returns VERIFY_CMD_ERROR, so at most MaxRetry + 1 sends
                ' are made.
                retry = 1
                Do
                    rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

                    If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                    ' Verification compares the whole sent value, index and padded name, with the
                    ' same number of characters in the reply starting at offset 10.
                    If cmdValue = revCode.Substring(10, cmdValue.Length) Then
                        Exit Do
                    Else
                        If retry > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                        retry += 1
                    End If
                Loop

                ' The stored text is what the device echoed back, taken only after the echo
                ' matched.
                m_StationID.Read.List(i) = revCode.Substring(15, 16)

            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Writes a single station name with "****" as the index, sends it once with no echo
    ''' comparison, and stores the device's returned name in m_Station.
    ''' </summary>
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XS"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String

            Dim retry, rtnCode As Integer

            ' The name is padded to 16 characters so the value has the same layout as the "****"
            ' read reply.
            cmdValue = "****," & Station.PadRight(16, " ")
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            m_Station = revCode.Substring(15, 16)


            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Reads slots 0 through 127, 128 sends in all, in group XZ, storing each reply's 16-character
    ''' text in m_UserID.Read.List at the same position.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XZ"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode, i As Integer

            cmdValue = ""
            revCode = ""

            For i = 0 To 127
                ' Slot numbers are four-digit uppercase hex, from "0000" up to "007F" for i = 127.
                cmdValue = Hex(i).PadLeft(4, "0")

                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

                ' On the first failed send the method returns at once. Slots already read hold new
                ' values, and later slots keep whatever they held before.
                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                m_UserID.Read.List(i) = revCode.Substring(15, 16)
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Same exchange as the station "****" read but in group XZ, storing the returned 16-character
    ''' user text in m_User.
    ''' </summary>
    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XZ"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer

            cmdValue = "****"
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            m_User = revCode.Substring(15, 16)

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Does the same as the station list write but in group XZ: each index is written,
    ''' echo-verified with up to MaxRetry + 1 sends, and the echoed text is stored in
    ''' m_UserID.Read.List.
    ''' </summary>
    Public Overrides Function UserIDWrite(ByVal lst As String()) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XZ"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim retry, rtnCode As Integer

            revCode = ""

            For i As Integer = 0 To lst.Length - 1
                ' For example, i = 0 with "ABC" gives "0000,ABC" followed by 13 spaces, 21
                ' characters in all.
                cmdValue = Hex(i).PadLeft(4, "0") & "," & lst(i).PadRight(16)

                retry = 1
                Do
                    rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

                    If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                    ' A mismatch resends the identical value; only the retry counter changes
                    ' between attempts.
                    If cmdValue = revCode.Substring(10, cmdValue.Length) Then
                        Exit Do
                    Else
                        If retry > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                        retry += 1
                    End If
                Loop

                m_UserID.Read.List(i) = revCode.Substring(15, 16)
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Writes one user name with "****" as the index and sends it once without echo verification,
    ''' storing the reply's name in m_User.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XZ"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer

            cmdValue = "****," & user.PadRight(16, " ")
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' m_User reflects the device's answer, which may differ from the argument if the
            ' device altered it.
            m_User = revCode.Substring(15, 16)


            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Reads the device clock with group HC and an empty value, converting the 12-character reply
    ''' field to a Date in m_DateTime.Read.
    ''' </summary>
    Public Overrides Function DateTimeRead() As Integer

        Try

            ' m_DateTime.Read is reset to a fixed date first, so after any failed send or parse it
            ' holds that date and never an earlier reading.
            m_DateTime.Read = #4/1/2000#

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "HC"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim dateTimeStr As String
            Dim rtnCode As Integer

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' Twelve characters from offset 10, two each for year, month, day, hour, minute and
            ' second, matching the yyMMddHHmmss format used by the write.
            dateTimeStr = revCode.Substring(10, 12)

            m_DateTime.Read = yyMMddHHmmss2DateTime(dateTimeStr)

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Sends the given time with group HC, then reads the time the device reports back into
    ''' m_DateTime.Read. There is no echo comparison or retry.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer

        Try

            ' For a Date, Nothing is the type's default value, so the write slot is cleared before
            ' the exchange.
            m_DateTime.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "HC"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim dateTimeStr As String
            Dim rtnCode As Integer

            ' HH gives a 24-hour clock and yy keeps only two year digits, so the century is not
            ' sent.
            cmdValue = Format(dateTimeData, "yyMMddHHmmss")
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' Read is updated from the reply, not from dateTimeData, so it shows what the device
            ' actually accepted.
            dateTimeStr = revCode.Substring(10, 12)

            m_DateTime.Read = yyMMddHHmmss2DateTime(dateTimeStr)

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Reads one value per sensor for group A1 and stores each, converted with that sensor's entry
    ''' in m_Point.Read.Point, in m_FirstAlarm.Read.SensorValue.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "A1"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim rv As String

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            For si As Integer = 1 To SensorCmdCount

                ' Fields are five characters wide and six apart, one comma included, starting at
                ' offset 10: sensor 1 at 10, sensor 2 at 16, sensor 3 at 22. Trim removes the
                ' left-padding spaces.
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                ' The per-sensor point entry is passed with the text, so reading point data again
                ' can change how the same reply is converted.
                m_FirstAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))

            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Formats each sensor's threshold into a fixed five-character field, sends them joined by
    ''' commas under group A1, and resends until the device echoes the string exactly. It then
    ''' parses the echoed fields back into m_FirstAlarm.Read. sensorValue must have at least
    ''' SensorCmdCount entries, or indexing throws before anything is sent and UNDEFINED is
    ''' returned.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "A1"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim gasValueStr, gasValueSendStr As String
            Dim separator As String
            Dim rv As String

            gasValueSendStr = ""
            separator = ""

            ' The separator is empty for the first field and a comma after that, so n sensors give
            ' 5n + n − 1 characters; four sensors give 23.
            For i As Integer = 0 To SensorCmdCount - 1
                gasValueStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                ' PadLeft only widens, so the 6-character stride used when parsing holds only
                ' while the formatter returns at most 5 characters.
                gasValueSendStr = gasValueSendStr & separator & gasValueStr.PadLeft(5, " ")
                separator = ","
            Next

            revCode = ""
            sIndex = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, gasValueSendStr, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                ' The whole comma-joined string must match character for character, including the
                ' padding spaces.
                If gasValueSendStr = revCode.Substring(10, gasValueSendStr.Length) Then
                    Exit Do
                Else
                    ' sIndex counts attempts the same way retry does in the ID writes: MaxRetry +
                    ' 1 sends at most.
                    If sIndex > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    sIndex += 1
                End If

            Loop

            ' Parsing the echo, not sensorValue, means Read holds the device's stored values after
            ' rounding to the formatted width.
            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_FirstAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS
        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Same exchange and parsing as FirstAlarmRead, using group A2 and storing into
    ''' m_SecondAlarm.Read.SensorValue.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "A2"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim rv As String

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Same build, echo check and re-parse as FirstAlarmWrite, using group A2 and
    ''' m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "A2"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim gasValueStr, gasValueSendStr As String
            Dim separator As String
            Dim rv As String

            gasValueSendStr = ""
            separator = ""

            For i As Integer = 0 To SensorCmdCount - 1
                gasValueStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                gasValueSendStr = gasValueSendStr & separator & gasValueStr.PadLeft(5, " ")
                separator = ","
            Next

            revCode = ""
            sIndex = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, gasValueSendStr, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                If gasValueSendStr = revCode.Substring(10, gasValueSendStr.Length) Then
                    Exit Do
                Else
                    If sIndex > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    sIndex += 1
                End If

            Loop

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))

            Next

            Return RTNTYPE.SUCCESS
        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try
    End Function

    ''' <summary>
    ''' Same as the other per-sensor reads, with group AS, storing into
    ''' m_STELAlarm.Read.SensorValue.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AS"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim rv As String

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Same formatted, echo-verified write as the other alarm writes, with group AS; the echoed
    ''' values land in m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AS"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim gasValueStr, gasValueSendStr As String
            Dim separator As String
            Dim rv As String

            gasValueSendStr = ""
            separator = ""

            For i As Integer = 0 To SensorCmdCount - 1
                gasValueStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                gasValueSendStr = gasValueSendStr & separator & gasValueStr.PadLeft(5, " ")
                separator = ","
            Next

            revCode = ""
            sIndex = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, gasValueSendStr, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                If gasValueSendStr = revCode.Substring(10, gasValueSendStr.Length) Then
                    Exit Do
                Else
                    If sIndex > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    sIndex += 1
                End If

            Loop

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS
        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try
    End Function

    ''' <summary>
    ''' Per-sensor read with group AW into m_TWAAlarm.Read.SensorValue, using the same 6-character
    ''' stride from offset 10.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AW"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim rv As String

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Echo-verified per-sensor write with group AW; m_TWAAlarm.Read is refreshed from the device's
    ''' echo.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AW"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim gasValueStr, gasValueSendStr As String
            Dim separator As String
            Dim rv As String

            gasValueSendStr = ""
            separator = ""

            For i As Integer = 0 To SensorCmdCount - 1
                gasValueStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                gasValueSendStr = gasValueSendStr & separator & gasValueStr.PadLeft(5, " ")
                separator = ","
            Next

            revCode = ""
            sIndex = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, gasValueSendStr, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                If gasValueSendStr = revCode.Substring(10, gasValueSendStr.Length) Then
                    Exit Do
                Else
                    If sIndex > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    sIndex += 1
                End If

            Loop

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS
        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try
    End Function

    ''' <summary>
    ''' Per-sensor read with group SA into m_AutoCALDensity.Read.SensorValue, converted with each
    ''' sensor's point entry.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "SA"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim rv As String

            cmdValue = ""
            revCode = ""
            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_AutoCALDensity.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Echo-verified per-sensor write with group SA; on success m_AutoCALDensity.Read holds the
    ''' values parsed from the echo.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "SA"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim sIndex As Integer
            Dim gasValueStr, gasValueSendStr As String
            Dim separator As String
            Dim rv As String

            gasValueSendStr = ""
            separator = ""

            For i As Integer = 0 To SensorCmdCount - 1
                gasValueStr = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                gasValueSendStr = gasValueSendStr & separator & gasValueStr.PadLeft(5, " ")
                separator = ","
            Next

            revCode = ""
            sIndex = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, gasValueSendStr, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                If gasValueSendStr = revCode.Substring(10, gasValueSendStr.Length) Then
                    Exit Do
                Else
                    If sIndex > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    sIndex += 1
                End If

            Loop

            For si As Integer = 1 To SensorCmdCount
                rv = revCode.Substring(10 + (si - 1) * 6, 5).Trim
                m_AutoCALDensity.Read.SensorValue(si - 1) = g_ClsOther.CheckToGasValuePoint(True, rv, m_Point.Read.Point(si - 1))
            Next

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Reads one character at offset 10 for group AP into m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer

        Try

            ' Cleared first, so after a failure, or a reply whose first value character is ACK,
            ' the field stays at its reset value.
            m_AlarmPattern.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AP"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer

            cmdValue = ""
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' A reply carrying ACK at offset 10 has no pattern character, so nothing is stored.
            If Not revCode.Substring(10, 1) = ACK Then m_AlarmPattern.Read = revCode.Substring(10, 1)

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

    ''' <summary>
    ''' Sends isOn as text under group AP and resends until the echo matches, then stores the echoed
    ''' first character.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "AP"
            Dim cmdCode As String
            Dim cmdType As String = "W"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer
            Dim retry As Integer

            ' The Integer becomes its decimal text through implicit conversion, so 1 is sent as
            ' "1".
            cmdValue = isOn
            revCode = ""

            retry = 1
            Do
                rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

                If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

                ' The comparison length follows the text length of isOn, so a one-digit value
                ' checks one reply character.
                If cmdValue = revCode.Substring(10, cmdValue.Length) Then
                    Exit Do
                Else
                    If retry > g_Setting.MaxRetry Then Return RTNTYPE.VERIFY_CMD_ERROR
                    retry += 1
                End If
            Loop

            ' Only the first character at offset 10 is kept, matching what AlarmPatternRead
            ' stores.
            m_AlarmPattern.Read = revCode.Substring(10, 1)

            Return RTNTYPE.SUCCESS
        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try
    End Function

    ''' <summary>
    ''' Reads four characters at offset 10 for group XP into m_IntervalTrendCycle.Read, which is
    ''' cleared first so a failure leaves it at its reset value.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer

        Try

            m_IntervalTrendCycle.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA * 1

            Dim cmdGroup As String = "XP"
            Dim cmdCode As String
            Dim cmdType As String = "R"
            Dim cmdValue As String
            Dim revCode As String
            Dim rtnCode As Integer

            cmdValue = ""
            revCode = ""

            rtnCode = MakeCmdStrAndSendCmdStr(cmdGroup, cmdType, cmdValue, Chr(4), revCode, 10)

            If rtnCode <> RTNTYPE.SUCCESS Then Return rtnCode

            ' When the target is numeric, the "&H" prefix makes Visual Basic's string conversion
            ' read the four characters as hexadecimal, e.g. "003C" becomes 60; characters that are
            ' not hex throw and end in UNDEFINED.
            m_IntervalTrendCycle.Read = ("&H" & revCode.Substring(10, 4))

            Return RTNTYPE.SUCCESS

        Catch ex As Exception
            Return RTNTYPE.UNDEFINED
        End Try

    End Function

End Class
