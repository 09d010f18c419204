' Implements the EAGLE2 device's configuration exchanges (gas digits, units, zero and span
' calibration, clock, and alarm levels) as request and reply round trips through
' MakeCmdStrAndSendCmdStr. Each method sets m_CommTimeOut from g_Setting.TimeOutA and builds a
' two-letter command with a type letter R, W or C that matches its Read, Write or Check role. It
' sends the command and, where needed, parses the reply's data section, which starts at character
' 10, into the inherited Read or Write buffers. GasDigitWrite, GasUnitWrite, FirstAlarmWrite and
' SecondAlarmWrite resend until the reply echoes the sent data, up to a limit set by
' g_Setting.MaxRetry. Every method returns 0 on success, passes through a nonzero code from the
' sender, and returns -9 on any exception; the echo-checked writes also return -5 when the echo
' never matches.
Imports DockingE2.General.Classes
Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Sends digit settings for sensors 0, 4, 5 and 6 only, as comma-joined two-character fields
    ''' such as "03,01,02,00". On a matching echo, the reply is parsed back into m_digit.Read so the
    ''' cached values are those the device returned.
    ''' </summary>
    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "GD"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""


            ' Right(…, 2) keeps the last two characters of each formatted value. The reply parsing
            ' below assumes exactly two characters per field.
            cmdData &= Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), Me.m_Point.Read.Point(0)), 2) & ","
            cmdData &= Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(4), Me.m_Point.Read.Point(4)), 2) & ","
            cmdData &= Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(5), Me.m_Point.Read.Point(5)), 2) & ","
            cmdData &= Microsoft.VisualBasic.Right(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(6), Me.m_Point.Read.Point(6)), 2)

            ' retryCount starts at 1 and is tested only after a mismatch. With MaxRetry = 2 the
            ' command goes out three times (counts 1, 2 and 3) before -5 is returned; with
            ' MaxRetry = 0 it goes out once.
            Dim retryCount = 1
            Do
                retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
                If retValue <> 0 Then Return retValue

                ' The comparison takes as many reply characters as were sent, starting at the data
                ' offset. A reply shorter than 10 plus that length makes Substring throw, and the
                ' method returns -9.
                If cmdData = ackData.Substring(10, cmdData.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop
            ' The fields sit at a three-character stride (two hex digits and a comma), giving
            ' offsets 10, 13, 16 and 19. The "&H" prefix marks each pair as hexadecimal before it
            ' is passed with that sensor's m_Point entry to CheckToGasValuePoint.
            Me.m_digit.Read.Data(0) = g_ClsOther.CheckToGasValuePoint("&H" & ackData.Substring(10, 2), Me.m_Point.Read.Point(0))
            Me.m_digit.Read.Data(4) = g_ClsOther.CheckToGasValuePoint("&H" & ackData.Substring(13, 2), Me.m_Point.Read.Point(4))
            Me.m_digit.Read.Data(5) = g_ClsOther.CheckToGasValuePoint("&H" & ackData.Substring(16, 2), Me.m_Point.Read.Point(5))
            Me.m_digit.Read.Data(6) = g_ClsOther.CheckToGasValuePoint("&H" & ackData.Substring(19, 2), Me.m_Point.Read.Point(6))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads one unit code per sensor for SensorCmdCount sensors into m_unit.Read.
    ''' </summary>
    Public Overrides Function GasUnitRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "GU"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                ' Each code is one hex character followed by a separator, so 1-based sensor i is
                ' at 10 + (i - 1) * 2. For example, sensor 3 is at offset 14, and a character "A"
                ' is stored as 10.
                tempStr = ackData.Substring(10 + ((i - 1) * 2), 1)
                Me.m_unit.Read.Data(i - 1) = CInt("&H" & tempStr)
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes unit codes for every sensor except indices 1, 2 and 3, then confirms them through the
    ''' echo loop. m_unit.Read is not updated here.
    ''' </summary>
    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "GU"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            For i As Integer = 0 To SensorCmdCount - 1
                If i <> 1 And i <> 2 And i <> 3 Then   ' LEL (%), LEL (%)X100, ppm 는 Change 못한다.
                    ' tempStr is empty for the first kept index and a comma after it. With
                    ' SensorCmdCount = 7 and values 0, 2, 1 and 3 at indices 0, 4, 5 and 6, the
                    ' data is "0,2,1,3"; the integers are concatenated as decimal text.
                    cmdData &= tempStr & sensorValue(i)
                    tempStr = ","
                End If
            Next

            ' Uses the same echo comparison and retry bound as GasDigitWrite.
            Dim retryCount = 1
            Do
                retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
                If retValue <> 0 Then Return retValue

                If cmdData = ackData.Substring(10, cmdData.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads zero-calibration values for exactly nine fields into m_ZeroCalibration.Read, whatever
    ''' SensorCmdCount is.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To 9
                ' Fields are four characters at a five-character stride, trimmed of spaces. "DDDD"
                ' maps to -100, and any other field is read as hex, so "01F4" gives 500. A non-hex
                ' field makes the conversion throw, and the method returns -9.
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                If tempStr = "DDDD" Then Me.m_ZeroCalibration.Read.SensorValue(i - 1) = -100.0F Else Me.m_ZeroCalibration.Read.SensorValue(i - 1) = CInt("&H" & tempStr)
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends SZ W with no data and checks only the sender's result; the reply content is ignored.
    ''' The per-sensor SZ status is fetched separately by ZeroCalibrationCheck.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Fetches per-sensor SZ status into m_ZeroCalibration.Write.SensorIsOK.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SZ"
            Dim cmdType As String = "C"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                ' Each sensor has one status character at stride 2. "0" stores 0, "1" stores 1 and
                ' "2" stores -1; any other character leaves that sensor's previous entry
                ' unchanged.
                tempStr = ackData.Substring(10 + ((i - 1) * 2), 1)
                If tempStr = "0" Then
                    Me.m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf tempStr = "1" Then
                    Me.m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf tempStr = "2" Then
                    Me.m_ZeroCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads span values for SensorCmdCount sensors, using the four-character hex layout and the
    ''' "DDDD" = -100 rule from ZeroCalibrationRead.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S1"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            ' If the first data character is the ASCII ACK control code (6), the reply carries no
            ' values. Parsing is skipped, m_GasCalibration.Read keeps its old contents, and 0 is
            ' still returned.
            If ackData.Substring(10, 1) <> ChrW(6) Then
                For i As Integer = 1 To SensorCmdCount
                    tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                    If tempStr = "DDDD" Then Me.m_GasCalibration.Read.SensorValue(i - 1) = -100.0F Else Me.m_GasCalibration.Read.SensorValue(i - 1) = CInt("&H" & tempStr)
                Next

            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends S1 W with an empty data field and does not inspect the reply. The per-sensor results
    ''' come from GasCalibrationCheck.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S1"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Decodes status the same way as ZeroCalibrationCheck, but into
    ''' m_GasCalibration.Write.SensorIsOK. GasCalibrationCheck2 also fills this array, so whichever
    ''' of the two runs last decides its contents.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S1"
            Dim cmdType As String = "C"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                tempStr = ackData.Substring(10 + ((i - 1) * 2), 1)
                If tempStr = "0" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf tempStr = "1" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf tempStr = "2" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Builds an S2 W command made of a per-sensor enable mask followed by one value per sensor.
    ''' For three sensors with values -1, 5 and 7, the data is "011,0000,v1,v2", where v1 and v2 are
    ''' the formatted values. The reply is not echo-checked.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S2"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim cmdData1 As String = ""
            Dim cmdData2 As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""
            Dim tempStr2 As String = ""

            For i As Integer = 0 To SensorCmdCount - 1
                ' This is exact Single equality, so only -1.0F itself marks a sensor as skipped.
                ' Any other value, including other negative numbers, is formatted and sent.
                If sensorValue(i) = -1.0F Then
                    cmdData1 &= "0"
                    cmdData2 &= tempStr & "0000"
                Else
                    cmdData1 &= "1"
                    ' For sensors whose m_SensorType entry is 0, the value is divided by
                    ' FullScale(i) / Ratio(0) before formatting. For example, 50 with FullScale
                    ' 100 and Ratio 10 becomes 50 / 10 = 5. Other sensor types are formatted
                    ' unscaled, and the ratio is always read from index 0.
                    If Me.m_SensorType.Read.Type(i) = 0 Then tempStr2 = CStr(g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i) / (Me.m_FullScale.Read.Data(i) / Me.m_Ratio.Read.Data(0)), Me.m_Point.Read.Point(i))) Else tempStr2 = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                    cmdData2 &= tempStr & tempStr2
                End If
                tempStr = ","
            Next

            ' After the loop, tempStr holds a comma whenever SensorCmdCount is at least 1. That
            ' comma separates the mask from the value list.
            cmdData = cmdData1 & tempStr & cmdData2

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Decodes the S2 status like GasCalibrationCheck and writes it into the same SensorIsOK array.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S2"
            Dim cmdType As String = "C"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                tempStr = ackData.Substring(10 + ((i - 1) * 2), 1)
                If tempStr = "0" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf tempStr = "1" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                ElseIf tempStr = "2" Then
                    Me.m_GasCalibration.Write.SensorIsOK(i - 1) = -1
                End If
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the device clock into m_DateTime.Read.
    ''' </summary>
    Public Overrides Function DateTimeRead() As Integer
        Try
            ' The fixed default is written first, so a failed or throwing exchange leaves that
            ' value in place rather than the previous reading.
            Me.m_DateTime.Read = New Date(2000, 4, 1)
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HC"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""


            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            ' The time is twelve characters in yyMMddHHmmss order (two-digit year through
            ' seconds), starting at the data offset. yyMMddHHmmss2DateTime converts it.
            tempStr = ackData.Substring(10, 12)
            Me.m_DateTime.Read = yyMMddHHmmss2DateTime(tempStr)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
        Try
            ' m_DateTime.Write is cleared to the default Date and is not set again here. The
            ' result goes into m_DateTime.Read instead.
            Me.m_DateTime.Write = Nothing
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HC"
            Dim cmdType As String = "W"
            ' This pattern yields twelve digits with a 24-hour hour, the same layout that
            ' DateTimeRead parses.
            Dim cmdData As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            ' The reply carries a time in the same layout, which overwrites m_DateTime.Read, so no
            ' separate read is needed to see it.
            tempStr = ackData.Substring(10, 12)
            Me.m_DateTime.Read = yyMMddHHmmss2DateTime(tempStr)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads first-level alarm values for SensorCmdCount sensors into m_FirstAlarm.Read.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A1"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                ' Fields are four-character hex values at stride 5, each converted with that
                ' sensor's own m_Point entry. Unlike the calibration reads, "DDDD" gets no special
                ' case.
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                Me.m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & tempStr, Me.m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes first-level alarm values for all SensorCmdCount sensors and verifies them by echo.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A1"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""
            Dim tempStr1 As String = ""

            For i As Integer = 0 To SensorCmdCount - 1
                ' Each value is formatted for its sensor's point setting and left-padded with
                ' zeros to four characters, so "25" becomes "0025". This keeps the echo aligned
                ' with the five-character stride parsed after the loop; PadLeft never shortens a
                ' longer string.
                tempStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                cmdData &= tempStr1 & tempStr.PadLeft(4, "0"c)
                tempStr1 = ","
            Next

            ' Uses the same echo comparison and retry bound as GasDigitWrite. Once the echo
            ' matches, the echoed values are parsed back into m_FirstAlarm.Read with the read
            ' layout.
            Dim retryCount = 1
            Do
                retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
                If retValue <> 0 Then Return retValue

                If cmdData = ackData.Substring(10, cmdData.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            For i As Integer = 1 To SensorCmdCount
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                Me.m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & tempStr, Me.m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Mirrors FirstAlarmRead with command A2 and fills m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A2"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            For i As Integer = 1 To SensorCmdCount
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                Me.m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & tempStr, Me.m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Mirrors FirstAlarmWrite with command A2: zero-padded four-character fields, the same echo
    ''' check and retry bound, then parsing back into m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A2"
            Dim cmdType As String = "W"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""
            Dim tempStr1 As String = ""

            For i As Integer = 0 To SensorCmdCount - 1
                tempStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                cmdData &= tempStr1 & tempStr.PadLeft(4, "0"c)
                tempStr1 = ","
            Next

            Dim retryCount = 1
            Do
                retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
                If retValue <> 0 Then Return retValue

                If cmdData = ackData.Substring(10, cmdData.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            For i As Integer = 1 To SensorCmdCount
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                Me.m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & tempStr, Me.m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads four alarm values into m_CATAlarm.Read.
    ''' </summary>
    Public Overrides Function CATAlarmRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AC"
            Dim cmdType As String = "R"
            Dim cmdData As String = ""
            Dim ackData As String = ""
            Dim retValue As Integer = 0
            Dim tempStr As String = ""
            Dim pntType As Integer

            retValue = MakeCmdStrAndSendCmdStr(cmd, cmdType, cmdData, ChrW(4), ackData, 10)
            If retValue <> 0 Then Return retValue

            ' Exactly four fields are read, whatever SensorCmdCount is. The first two use point
            ' type 0 and the last two use type 2; for example, field 3 at offset 20 is converted
            ' with type 2.
            For i As Integer = 1 To 4
                tempStr = ackData.Substring(10 + ((i - 1) * 5), 4).Trim
                If i < 3 Then pntType = 0 Else pntType = 2
                Me.m_CATAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & tempStr, pntType)
            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
