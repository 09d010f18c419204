' Talks to a CX2 instrument by sending commands through MakeCmdStrAndSendCmdStr, each with a
' two-letter code, R to read or W to write, and the fixed argument 02. It then cuts fixed-width
' fields out of each reply into GasBase, GasLists, the history and event buffers and the m_
' fields. Multi-block reads loop: a reply whose character 10 is ACK holds no records; otherwise
' comma-separated records run from index 25 to four characters before the end. Any reply that does
' not end in EOT is followed by a request that sends ACK with end character ChrW(&H17). Results
' are 0 for success, the send routine's nonzero code passed through, -5 when a write echo never
' matches, or -9 on any exception. Several methods depend on state read earlier, such as alarm
' limits, decimal points, user, station and serial number, so those reads must run first.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class CX2
    Inherits DockingE2.BaseDevice

    Public Function AlarmTrendDataRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer
        Dim Point As Integer
        Dim MaxCount As Integer
        Const GasNameCmd As String = "DJ"
        Const CMD As String = "R"
        Dim strBuffer As String
        Dim ReceiveData As String
        Dim temp As String
        Dim intBuffer As Integer
        Dim GasCmdName As String
        Dim CalStartTime As Date
        Dim AllowCount As Integer
        Dim EndCharacter As Char
        Dim Interval As Integer
        Dim GasNames() As String
        Dim SensorValue() As Single
        Dim Digits() As Single
        Dim LastSensorDataTime As Date
        Dim ElapseSec As Integer
        Dim ElapseSec1 As Integer
        Dim ElapseSec2 As Integer
        Dim SensorTempName As String
        Dim SensorData As Single
        Dim TempTag As String = ""
        Dim TempSensorName As String = ""
        Dim gTemp As String
        Dim gTemp2 As String
        Dim Files As String
        Dim FileId As Integer
        Dim alarmtrendId As Long
        Dim GasID As Integer

        ' Every method loads the timeout from the shared setting before its first send, so a
        ' changed TimeOutA applies from the next call.
        m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
        strBuffer = ""
        ReceiveData = ""
        temp = ""
        ' The arrays are sized from SensorCmdCount, but the BC record below writes indexes 0 and
        ' 1, so SensorCmdCount must be at least 2 or that branch throws and the read rolls back
        ' with -9.
        ReDim GasNames(SensorCmdCount - 1)
        ReDim SensorValue(SensorCmdCount - 1)
        ReDim Digits(SensorCmdCount - 1)
        CalStartTime = Now
        SensorTempName = ""
        Point = 0
        ' SeqCount is reset by a Z0 record and then rises by one for each B record written to the
        ' trend file.
        SeqCount = 0

        ' The first request ends with EOT; after each block that is not final, the loop switches
        ' to ACK with ChrW(&H17) to ask for the next block.
        EndCharacter = EOT
        Try
            ' InsertAlarmTrend writes inside this transaction. It is rolled back on a send error
            ' or an exception, and committed only after the block ending in EOT has been parsed.
            logOleDB.Begin()

            'Trend 수신
            Do While (True)
                ' A nonzero result is a communication error code; it is returned unchanged after
                ' the rollback.
                MaxCount = MakeCmdStrAndSendCmdStr(GasNameCmd, CMD, strBuffer, EndCharacter, ReceiveData, 10, "02")


                If MaxCount <> 0 Then
                    logOleDB.RollbackSubTrans()
                    Return MaxCount
                End If

                ' For example, a 40-character reply with no ACK yields the 11 characters from
                ' index 25 to 35 as its record text.
                If ReceiveData.Substring(10, 1) = ACK Then
                    gTemp2 = ""
                Else
                    gTemp2 = ReceiveData.Substring(25, ReceiveData.Length - 25 - 4)
                End If

                ' Each pass takes the text before the next comma, or the whole remainder for the
                ' last record, so the loop ends once the remainder is empty.
                Do While gTemp2 <> ""
                    Point = InStr(gTemp2, ",")
                    If Point > 0 Then
                        gTemp = gTemp2.Substring(0, Point - 1)
                        gTemp2 = Mid(gTemp2, Point + 1)
                    Else
                        gTemp = gTemp2
                        gTemp2 = ""
                    End If

                    ' Characters 0-1 must be digits, since CInt throws otherwise and the whole
                    ' read rolls back with -9. Characters 2-3 select the record type.
                    intBuffer = CInt(gTemp.Substring(0, 2))
                    GasCmdName = gTemp.Substring(2, 2)
                    Select Case GasCmdName
                        Case "BA"
                            ' BA carries two 10-character fields, at 4-13 and 14-23, which are
                            ' stored as GasBase.UserID and StationID with their padding.
                            TempTag = gTemp.Substring(4, 10)
                            TempSensorName = gTemp.Substring(14, 10)
                            GasBase.UserID = TempTag
                            GasBase.StationID = TempSensorName
                        Case "BB"
                            ' BB carries the 12-character serial number at 4-15 and a count at
                            ' 17-20. LunchBreak and Dcount are fixed here rather than read from
                            ' the reply.
                            temp = gTemp.Substring(4, 12)
                            AllowCount = CInt(gTemp.Substring(17, 4).Trim)
                            GasBase.SerialNo = temp
                            GasBase.LunchBreak = 0
                            GasBase.Dcount = LG_ALARM_RECORD
                        ' BC describes both sensors in fixed columns: sensor 1 has its name at
                        ' 4-6, full scale at 7-11 and digits at 12-16; sensor 2 uses 17-19, 20-24
                        ' and 25-29. A name of *** or blank marks an absent sensor, which is
                        ' disabled and gets -100 for full scale and digits.
                        Case "BC"
                            '----Sensor 1 이름
                            GasNames(0) = gTemp.Substring(4, 3).Trim
                            ' Sensor none
                            If Not (GasNames(0) = "***") And Not (GasNames(0) = "") Then
                                '---Sensor 1 FS
                                SensorValue(0) = CSngComma(gTemp.Substring(7, 5).Trim)

                                '---Sensor 1 소수점자리수
                                Digits(0) = CSngComma(gTemp.Substring(12, 5).Trim)
                                GasLists(0).Enabled = True
                            Else
                                SensorValue(0) = -100.0
                                Digits(0) = -100.0
                                GasLists(0).Enabled = False
                            End If

                            GasLists(0).Names = GasNames(0)
                            GasLists(0).FullScale = SensorValue(0)
                            GasLists(0).Digit = Digits(0)
                            GasLists(0).Units = "ppm"
                            ' Points is derived from Digit, so it must be set after Digit. The
                            ' warning, alarm, STEL and TWA limits are not in the reply; they come
                            ' from the FirstAlarm, SecondAlarm, STELAlarm and TWAAlarm values
                            ' already read.
                            GasLists(0).Points = g_ClsOther.CheckPointPos(GasLists(0).Digit)

                            'AlarmSetting
                            GasLists(0).Warning = FirstAlarm.Read.SensorValue(0)
                            GasLists(0).Alarm = SecondAlarm.Read.SensorValue(0)
                            GasLists(0).Stel = STELAlarm.Read.SensorValue(0)
                            GasLists(0).Twa = TWAAlarm.Read.SensorValue(0)

                            '----Sensor 2 이름
                            GasNames(1) = gTemp.Substring(17, 3).Trim
                            ' Sensor none
                            If Not (GasNames(1) = "***") And Not (GasNames(1) = "") Then
                                '---Sensor 2 FS
                                SensorValue(1) = CSngComma(gTemp.Substring(20, 5).Trim)

                                '---Sensor 2 소수점자리수
                                Digits(1) = CSngComma(gTemp.Substring(25, 5).Trim)
                                GasLists(1).Enabled = True
                            Else
                                SensorValue(1) = -100.0
                                Digits(1) = -100.0
                                GasLists(1).Enabled = False
                            End If

                            GasLists(1).Names = GasNames(1)
                            GasLists(1).FullScale = SensorValue(1)
                            GasLists(1).Digit = Digits(1)
                            ' Sensor 1 is always labelled ppm and sensor 2 always %, whatever name
                            ' the device reports.
                            GasLists(1).Units = "%"
                            GasLists(1).Points = g_ClsOther.CheckPointPos(GasLists(1).Digit)

                            'AlarmSetting
                            GasLists(1).Warning = FirstAlarm.Read.SensorValue(1)
                            GasLists(1).Alarm = SecondAlarm.Read.SensorValue(1)
                            ' Sensor 2 always gets -101 for STEL and TWA, instead of values from
                            ' the alarm reads.
                            GasLists(1).Stel = -101
                            GasLists(1).Twa = -101

                        Case "BD"
                            ' BD opens a trend. Characters 4-15 hold the yyMMddHHmmss start time
                            ' and 16-19 hold the sample interval in hexadecimal, so 003C gives 60.
                            LastSensorDataTime = yyMMddHHmmss2DateTime(gTemp.Substring(4, 12))

                            Interval = CInt("&H" & gTemp.Substring(16, 4).Trim)
                            ' The trend name is AL followed by the start time as yyyyMMddHHmmss,
                            ' made by stripping T, dashes and colons from the sortable format.
                            SensorTempName = "AL" & Format(LastSensorDataTime, "s").Replace("T", "").Replace("-", "").Replace(":", "")
                            GasBase.Dates = LastSensorDataTime
                            GasBase.Interval = Interval
                            GasBase.Names = SensorTempName
                            ' FolderID is month/year; it goes through SwitchRL when it becomes
                            ' part of the file path below.
                            GasBase.FolderID = Format(GasBase.Dates, "MM/yy")
                            ' The header assembled in GasBase is inserted here. The returned id
                            ' decides whether the B records below are written to file.
                            alarmtrendId = InsertAlarmTrend(logOleDB)
                        Case "Z0"
                            ' Mid is 1-based, so these fields are characters 14-18 and 24-28. For
                            ' example, 00100 and 00040 give an elapsed 60, and SeqCount becomes
                            ' 180 - 60 = 120.
                            ElapseSec2 = CInt(Mid(gTemp, 15, 5))
                            ElapseSec1 = CInt(Mid(gTemp, 25, 5))
                            ElapseSec = ElapseSec2 - ElapseSec1
                            SeqCount = CInt(180.0 - ElapseSec)
                        Case "B0", "B1", "B2"
                            ' Samples are written only while alarmtrendId is negative.
                            ' alarmtrendId starts at 0, so B records that arrive before any BD
                            ' record are skipped.
                            If alarmtrendId < 0 Then
                                ' The file sits under the data location's main name plus _Trend,
                                ' then the serial number, then the switched folder id, and is
                                ' named after the trend name with a .Dat extension.
                                Files = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID) + "\" + ValideName(GasBase.Names) + ".Dat"
                                If System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID)) = False Then
                                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID))
                                End If

                                ' Each B record opens the file for binary write and closes it
                                ' after its two values, so the file is not held open between
                                ' records. PutData places each value by record number SeqCount + 1
                                ' and gas ID.
                                FileId = FreeFile()
                                FileOpen(FileId, Files, OpenMode.Binary, OpenAccess.Write)

                                For GasID = 1 To 2

                                    ' Daily Check 나 Cal data 계산 중에 탈 때는 data 수가 2 개로 한정되어 있고 값만 날라온다.
                                    TempSensorName = gTemp.Substring((GasID - 1) * 5 + 4, 5).Trim
                                    ' Each gas has a 5-character field, at 4-8 for gas 1 and 9-13
                                    ' for gas 2. OVER maps to -200, FAIL to -300, and ***** or
                                    ' blank to -100; anything else is parsed as a number.
                                    If TempSensorName = "OVER" Then
                                        SensorData = -200
                                    ElseIf TempSensorName = "FAIL" Then
                                        SensorData = -300
                                    Else
                                        If TempSensorName = "*****" OrElse TempSensorName = "" Then
                                            SensorData = -100
                                        Else
                                            SensorData = CSngComma(gTemp.Substring((GasID - 1) * 5 + 4, 5).Trim)
                                        End If
                                    End If
                                    ' The sample time is Dates plus (SeqCount - AlarmTrendLine +
                                    ' 1) × Interval seconds. For example, with Interval 60 the
                                    ' sample whose SeqCount equals AlarmTrendLine is stamped 60
                                    ' seconds after Dates.
                                    LastSensorDataTime = DateAdd("s", CDbl((SeqCount - CX2.AlarmTrendLine + 1) * GasBase.Interval), GasBase.Dates)
                                    PutData(SeqCount + 1, FileId, GasID, SensorData, LastSensorDataTime)
                                Next

                                SeqCount = SeqCount + 1
                                FileClose(FileId)
                            End If

                    End Select
                Loop

                ' Only the block ending in EOT commits and leaves the loop; every other block
                ' triggers a continuation request.
                If Right$(ReceiveData, 1) = EOT Then
                    logOleDB.CommitSubTrans()
                    Exit Do
                End If
                strBuffer = ACK
                EndCharacter = ChrW(&H17)
            Loop
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function

    Public Function PowerOnOffEventRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer
        Const gasno = "DO"
        Const CMD = "R"
        Dim Receive As String
        Dim MaxCount As Integer

        Dim Temps As String
        Dim EventDate As Date
        Dim EventTemp As String
        Dim EventData As Integer

        Dim EndCharacter As Char = EOT
        Dim Point As Integer
        Dim ReceiveData As String
        m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
        Receive = ""
        ReceiveData = ""
        ' The header fields come from the User, Station and SerialNumber values already held, not
        ' from this reply.
        ClearEventBuffer()
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNumber.Read
        Try
            Do While (True)
                ' No transaction is opened here; the collected events are inserted in one step
                ' after the last block arrives.
                MaxCount = MakeCmdStrAndSendCmdStr(gasno, CMD, Receive, EndCharacter, ReceiveData, 10, "02")
                If MaxCount <> 0 Then
                    Return MaxCount
                End If
                If ReceiveData.Substring(10, 1) = ACK Then
                    Temps = ""
                Else
                    ' RDG 다음부터 NUL 부분까지 Data
                    Temps = ReceiveData.Substring(25, ReceiveData.Length - 25 - 4)
                End If
                Do While Temps <> ""
                    'EO R DO R OS31031810090700000189601410519072427182430312713721322132373100030313313023322011151021002127011122133037021921262
                    'B0 20 41 20, 22 10311 809070000 0000 0000 311281426010314140610311716542131011001

                    Point = InStr(Temps, ",")
                    If Point > 0 Then
                        EventTemp = Temps.Substring(0, Point - 1)
                        Temps = Mid(Temps, Point + 1)
                    Else
                        EventTemp = Temps
                        Temps = ""
                    End If
                    ' Each event record has the gas number at 0-1, the yyMMddHHmmss time at 4-15
                    ' and a status at 16-19. Status 1111 is stored as -1 for power off and
                    ' anything else as 0.
                    EventDate = yyMMddHHmmss2DateTime(EventTemp.Substring(4, 12))
                    If EventTemp.Substring(16, 4).Trim = "1111" Then
                        '전원 Off
                        EventData = -1
                    Else
                        EventData = 0
                    End If
                    '가스명
                    GasDatas(mDataCount).GasNo = CInt(EventTemp.Substring(0, 2))
                    '발생시간
                    GasDatas(mDataCount).Dates = EventDate
                    '전원 ON/OFF 상태
                    GasDatas(mDataCount).Events = EventData
                    ' mDataCount grows by one per record across all blocks, so GasDatas must have
                    ' room for every event the device returns.
                    mDataCount = mDataCount + 1
                Loop
                ' A reply ending in EOT is the last block; otherwise ACK is sent with end
                ' character ChrW(&H17) to fetch the next one.
                If Right$(ReceiveData, 1) = EOT Then Exit Do
                Receive = ACK
                EndCharacter = ChrW(&H17)
            Loop
            ' Events reach the database only after every block has been parsed, so a failure
            ' partway through stores none of them.
            InsertPowerEvent(logOleDB)

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Function CalibrationHistoryRead(ByVal id As Integer, ByVal calDatePc As Date, ByVal logOleDB As OleDbCon) As Integer
        Const gasno = "IH"
        Const CMD = "R"

        Dim Data As String
        Dim ReceiveData As String
        Dim DataCount As Integer
        Dim GetData As String
        Dim calDate As Date
        Dim cal_before As Single, cal_after As Single
        Dim Count As Integer
        Dim Point As Integer
        Dim RunJudge As Boolean
        Dim EndCharacter As Char = EOT

        m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
        ReceiveData = ""
        ' The header buffer is cleared and rebuilt, and the history grid is emptied, so that
        ' AddHistory starts from mCount state for this read only.
        ClearHeaderBuffer()
        setHeaderBuffer()
        ClearHistBuffer()
        '------ Calibration history

        GasBase.Sampling = 0
        Try
            ' History is requested one sensor at a time. The data field is the 1-based sensor
            ' number and a comma, for example 2, for the second sensor; continuation requests
            ' append ACK to it.
            For DataCount = 1 To SensorCmdCount
                Data = DataCount & ","
                Do While (True)
                    Count = MakeCmdStrAndSendCmdStr(gasno, CMD, Data, EndCharacter, ReceiveData, 10, "02")
                    If Count <> 0 Then
                        Return Count
                    End If
                    If ReceiveData.Substring(10, 1) = ACK Then
                        GetData = ""
                    Else
                        GetData = ReceiveData.Substring(25, ReceiveData.Length - 25 - 4)
                    End If
                    ' A remainder is parsed only while it is at least 24 characters long, the
                    ' length of one record; a shorter tail is dropped and ends the inner loop.
                    Do While GetData.Length >= 24
                        Point = InStr(GetData, ",")
                        If Point > 0 Then
                            ' Data is reused: here it holds the current record, and it is rebuilt
                            ' as the request string before the next send.
                            Data = GetData.Substring(0, Point - 1)
                            GetData = Mid(GetData, Point + 1)
                        Else
                            Data = GetData
                            GetData = ""
                        End If
                        ' Each record has the yyMMddHHmmss date at 2-13, the value before
                        ' calibration at 14-18 and the value after at 19-23. An after value of
                        ' FAIL is stored as -118.
                        calDate = yyMMddHHmmss2DateTime(Data.Substring(2, 12))
                        cal_before = CSngComma(Data.Substring(14, 5).Trim)
                        If Data.Substring(19, 5).Trim = "FAIL" Then
                            cal_after = -118
                            RunJudge = False
                        Else
                            cal_after = CSngComma(Data.Substring(19, 5).Trim)
                            RunJudge = True
                        End If
                        ' Sensors are stored 0-based in the grid, so request 1 fills row 0.
                        AddHistory(DataCount - 1, calDate, cal_before, cal_after)
                    Loop
                    If Right$(ReceiveData, 1) = EOT Then Exit Do
                    Data = DataCount & "," & ACK
                    EndCharacter = ChrW(&H17)
                Loop
            Next DataCount
            ' The history is inserted once, after all sensors have been read, keyed with the
            ' cradle's serial number and the date supplied by the caller.
            InsertCalHist(logOleDB, Cradle.SerialNumber.Read, calDatePc)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Keeps history as a gas × date grid in which dates are shared across gases. For example,
    ''' sensor 0 at D1 takes column 0; sensor 1 at D1 reuses column 0; sensor 1 at D2 takes column
    ''' 1. If a date appears more than once, the last match wins. Once mCount reaches 512, every
    ''' further call is ignored, even for dates already held.
    ''' </summary>
    Public Sub AddHistory(ByVal GasNo As Integer, ByVal Dates As Date, ByVal Before As Single, ByVal After As Single)
        Dim Count As Integer
        Dim DateIndex As Integer
        If mCount >= 512 Then Exit Sub
        DateIndex = -1
        For Count = 0 To mCount - 1
            If mDates(Count).CompareTo(Dates) = 0 Then DateIndex = Count
        Next Count
        If DateIndex < 0 Then
            DateIndex = mCount
            mCount = mCount + 1
            mDates(DateIndex) = Dates
        End If
        GasDataHist(GasNo, DateIndex).Before = Before
        GasDataHist(GasNo, DateIndex).After = After
        GasDataHist(GasNo, DateIndex).BumpJudge = 0
    End Sub

    '--------------------------------------DockingE2 소스-------------------------
    ''' <summary>
    ''' 마지막 교정일
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "SO"
            Const CMD = "R"

            Dim i As Integer
            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            GetDatas = ""
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, GetDatas, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If

            ' Each sensor's entry spans 23 characters from index 10: 12 for the date, then 5 for
            ' before and 5 for after. Sensor 2, for example, starts at 33, with before at 45 and
            ' after at 50. The values are scaled with m_Point, so the decimal points must be read
            ' first.
            For i = 1 To SensorCmdCount
                ' Date
                GetDatas = strDatas.Substring(10 + ((i - 1) * 23), 12)  ' YYMMDDHHMMSS
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(GetDatas)
                ' Before
                GetDatas = strDatas.Substring(10 + ((i - 1) * 23) + 12, 5)
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, GetDatas, m_Point.Read.Point(i - 1))
                ' After
                GetDatas = strDatas.Substring(10 + ((i - 1) * 23) + 12 + 5, 5)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, GetDatas, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 날짜/시간 읽기
    ''' </summary>
    Public Overrides Function DateTimeRead() As Integer
        Try
            ' Read is preset to a fixed date, so an early return or an exception leaves that value
            ' instead of an earlier reading.
            m_DateTime.Read = New Date(630901440000000000)

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "HC"
            Const CMD = "R"

            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            GetDatas = ""
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, GetDatas, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If
            ' The device time is 12 characters in yyMMddHHmmss form, right after the 10-character
            ' header.
            GetDatas = strDatas.Substring(10, 12)  ' YYMMDDHHMMSS
            m_DateTime.Read = yyMMddHHmmss2DateTime(GetDatas)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 날짜/시간 쓰기
    ''' </summary>
    ''' <param name="dateTimeData">날짜/시간</param>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As System.DateTime) As Integer
        Try
            ' Write is reset to the minimum DateTime. It is the device's echo, not dateTimeData,
            ' that ends up in Read.
            m_DateTime.Write = New Date(0)

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "HC"
            Const CMD = "W"

            Dim SendData As String
            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            ' Seconds are sent but fractions are dropped, so the device keeps the time to the
            ' second.
            SendData = Format(dateTimeData, "yyMMddHHmmss")
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, SendData, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If
            GetDatas = strDatas.Substring(10, 12)  ' YYMMDDHHMMSS
            m_DateTime.Read = yyMMddHHmmss2DateTime(GetDatas)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 스테이션번호 읽기
    ''' </summary>
    Public Overloads Overrides Function StationIDRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "XS"
            Const CMD = "R"

            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            GetDatas = ""
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, GetDatas, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If

            ' The station ID is the 10 characters after the header, with any padding kept.
            m_Station = strDatas.Substring(10, 10)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 사용자 번호 읽기
    ''' </summary>
    Public Overloads Overrides Function UserIDRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "XZ"
            Const CMD = "R"

            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            GetDatas = ""
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, GetDatas, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If

            ' The user ID is likewise the 10 characters after the header, padding included.
            m_User = strDatas.Substring(10, 10)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' CX-2 시리즈 제품은 해당 Big Code가 존재 하지 않는다. 따라서 id : GD_DISP_WARM_UP_TIME / command : 0x574406 은
    ''' SDM3R 어플리케이션에서는 호출 하지 않는다.
    ''' </summary>
    Public ReadOnly Property DispWarmUpTime() As StructureCommandResponse4
        Get
            Return m_DispWarmUpTime
        End Get
    End Property
    Public Function DispWarmUpTimeRead() As Integer
        Try
            ' Read is set to 0 first, so a failed read leaves 0.
            m_DispWarmUpTime.Read = 0

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "WD"
            Const CMD = "R"

            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim strDatas As String

            GetDatas = ""
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, GetDatas, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If
            ' The value is two hexadecimal characters, so 0A is stored as 10.
            m_DispWarmUpTime.Read = CInt("&H" & strDatas.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Interferece Compatibility 를 위해서 Adding
    ''' </summary>
    Public Function DispWarmUpTimeWrite(isOn As Integer) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "WD"
            Const CMDW = "W"

            ' The value is prefixed with 0, so 1 is sent as 01 but 10 as 010. The echo check below
            ' compares exactly this many characters.
            Dim SendData As String = "0" & isOn
            Dim GetDatas As String
            Dim MaxCount As Integer
            Dim count As Integer

            GetDatas = ""
            count = 1
            ' The write repeats until the device echoes the value it was sent. count starts at 1
            ' and -5 is returned once it exceeds MaxRetry, so there are at most MaxRetry + 1
            ' sends.
            Do
                MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMDW, SendData, EOT, GetDatas, 10, "02")
                If MaxCount <> 0 Then Return MaxCount
                If SendData = GetDatas.Substring(10, SendData.Length) Then Exit Do
                If count > g_Setting.MaxRetry Then Return -5
                count = count + 1
            Loop
            m_DispWarmUpTime.Read = CInt("&H" & GetDatas.Substring(10, 2))
            Return 0
        Catch ex As Exception : Return -9
        End Try
    End Function

    ''' <summary>
    ''' CX-2 Warm Up 시간표시가 존재하지 않아 Interface Compatibility를 위해 Adding 한다.
    ''' </summary>
    Public ReadOnly Property WarmUpTime() As StructureCommandResponse4
        Get
            Return m_WarmUpTime
        End Get
    End Property

    ''' <summary>
    ''' 스테이션번호 읽기
    ''' </summary>
    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer

    End Function

    ''' <summary>
    ''' 스테이션번호 쓰기
    ''' </summary>
    ''' <param name="lst">스테이션번호(숫자or영문)</param>
    Public Overloads Overrides Function StationIDWrite(ByVal lst() As String) As Integer
    End Function

    ''' <summary>
    ''' 스테이션번호 쓰기
    ''' </summary>
    ''' <param name="Station">스테이션번호(숫자or영문)</param>
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "XS"
            Const CMD = "W"

            Dim SendData As String
            Dim MaxCount As Integer
            Dim strDatas As String

            ' Shorter IDs are padded to 10 characters with spaces; longer ones are sent whole.
            SendData = Station.PadRight(10, " ")
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, SendData, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If

            ' The stored station is what the device echoes back, not the argument.
            m_Station = strDatas.Substring(10, 10)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' 사용자 번호 읽기
    ''' </summary>
    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer

    End Function

    ''' <summary>
    ''' 사용자번호 쓰기
    ''' </summary>
    ''' <param name="lst">사용자번호(숫자or영문)</param>
    Public Overloads Overrides Function UserIDWrite(ByVal lst() As String) As Integer
    End Function

    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Const GasNo = "XZ"
            Const CMD = "W"

            Dim SendData As String
            Dim MaxCount As Integer
            Dim strDatas As String

            ' Padded to 10 characters like the station ID, and the device's echo, not the
            ' argument, becomes m_User.
            SendData = user.PadRight(10, " ")
            strDatas = ""
            MaxCount = MakeCmdStrAndSendCmdStr(GasNo, CMD, SendData, EOT, strDatas, 10, "02")
            If MaxCount <> 0 Then
                Return MaxCount
            End If
            m_User = strDatas.Substring(10, 10)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
