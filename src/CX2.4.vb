' Reads interval trend data from the instrument by repeatedly sending a "DR" read request and
' splitting each reply into comma-separated records, each dispatched by the two-character ID at
' offset 2. AA and AB fill identity fields of GasBase, AC sets up the two GasLists sensor entries,
' AD sets the interval start time and period, AE/AF/AG carry averages and extremes, and
' A0/A1/A2/A5 carry either a sample, written to a binary .Dat file, or an event. The whole
' exchange runs inside one sub-transaction on logOleDB. InsertInterval is called when the record
' index changes and again on the final reply, after which the sub-transaction is committed. A
' device error code or any exception rolls the sub-transaction back.
Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 when the final reply has been stored and committed, the nonzero code from
    ''' MakeCmdStrAndSendCmdStr when a request fails, or -9 when any exception is thrown, including
    ''' parse failures on malformed fields.
    ''' </summary>
    Public Function IntervalTrendDataRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer


        'Read Interval Trend Data
        Dim Datas() As String
        Dim k, j As Integer
        Dim LineData As String
        Dim t_Dates As Date
        Dim t_Command As String
        Dim t_CmdType As String
        Dim t_Datas, t_Datas2, UserIDNo As String
        Dim Data1 As String
        Dim t_StationID As String
        Dim SerialNo As String
        Dim t_SensorValue, t_MaxValue As Single
        Dim t_Count As Integer
        Dim t_MonitorOK As Boolean

        Dim t_DateTime As Date
        Dim t_EventTime As Date

        Dim t_CMDID As String
        Dim t_ErrorCode As Integer
        Dim t_LastEndTime As Date
        Dim t_IntervalNameStr As String
        Dim t_IntervalStr As String
        Dim t_DT As String

        Dim DataCount As Integer
        Dim t_ParaName As Date
        Dim t_Interval As Integer
        Dim t_EventNo As Integer

        Dim t_FullScale(), t_Digit() As Single
        Dim t_Avr() As Single
        Dim t_Max() As Single, t_Min() As Single
        Dim t_MaxDate() As Date
        Dim t_MinDate() As Date
        Dim TotalDataCount As Integer
        Dim Datachar As Char
        Dim t_EventType As Integer
        Dim t_LastNumber As Integer
        Dim t_RecordIndex As Integer
        Dim t_SecondCount As Integer
        Dim t_ff As String
        Dim t_FileNum As Integer

        ' The timeout is set before the first request, so every request in the loop below uses the
        ' same value.
        m_CommTimeOut = g_Setting.TimeOutA
        t_Command = "DR"
        t_CmdType = "R"
        t_Datas = ""
        Data1 = ""
        t_LastNumber = 0
        SerialNo = ""
        UserIDNo = ""
        t_StationID = ""

        ' Only indexes 0 and 1 of these arrays are used below, so SensorCmdCount must be at least
        ' 2; a smaller value makes the AC record throw and the call returns -9.
        ReDim Datas(SensorCmdCount - 1)
        ReDim t_FullScale(SensorCmdCount - 1)
        ReDim t_Digit(SensorCmdCount - 1)
        t_Count = 0
        t_IntervalStr = "0"

        ReDim t_Avr(SensorCmdCount - 1)
        ReDim t_Min(SensorCmdCount - 1)
        ReDim t_Max(SensorCmdCount - 1)
        ReDim t_MinDate(SensorCmdCount - 1)
        ReDim t_MaxDate(SensorCmdCount - 1)
        t_IntervalNameStr = ""

        Dim ReadDataBuffer(m_SensorDataCount - 1) As Single

        ' DataCount is the 1-based number of the next sample; it sets each sample's timestamp and
        ' is passed to PutData as the sample position.
        DataCount = 1
        TotalDataCount = 0
        t_DateTime = Now
        t_LastEndTime = Now
        ' The first request goes out with Chr(&H4) and empty data; every later request sends
        ' Chr(&H6) as data with Chr(&H17), set at the end of the loop.
        Datachar = Chr(&H4)

        Try
            ' Every exit path closes this sub-transaction: commit on the final reply, rollback on
            ' a device error or an exception.
            logOleDB.Begin()
            Do
                ' Data1 is read after this call as the device reply, so the send routine must
                ' leave the received frame in it.
                t_ErrorCode = MakeCmdStrAndSendCmdStr(t_Command, t_CmdType, t_Datas, Datachar, Data1, 10, "02")
                If t_ErrorCode <> 0 Then 'Error Code Check
                    logOleDB.RollbackSubTrans()
                    Return t_ErrorCode
                End If
                ' A Chr(&H6) at offset 10 marks a reply with no records. Otherwise the records
                ' start at offset 25 and the last 4 characters are dropped; a 60-character reply
                ' gives the 31 characters at offsets 25 to 55.
                If Data1.Substring(10, 1) = Chr(&H6) Then
                    LineData = ""
                Else
                    LineData = Data1.Substring(25, Data1.Length - 25 - 4) 'Cut Interval Data
                End If

                Do Until LineData = ""
                    ' InStr is 1-based, so j - 1 is the length of the record before the comma; for
                    ' "01AB...,02AC..." j is 8 and the first 7 characters are taken.
                    j = InStr(LineData, ",")
                    'Retrieve part of interval data
                    If j > 0 Then
                        t_Datas2 = LineData.Substring(0, j - 1)
                        LineData = Mid(LineData, j + 1)
                    Else
                        t_Datas2 = LineData
                        LineData = ""
                    End If

                    'Cut and read each row data
                    t_RecordIndex = CInt(t_Datas2.Substring(0, 2))
                    ' Characters 0-1 hold the record index used after this loop to detect a new
                    ' block; characters 2-3 hold the record ID.
                    t_CMDID = t_Datas2.Substring(2, 2)
                    Select Case t_CMDID
                        Case "AA"
                            ' AA starts a new block, so the sample counter goes back to 1 and the
                            ' following samples are timed from the next AD start.
                            DataCount = 1
                            TotalDataCount = 0
                            t_DateTime = Now
                            UserIDNo = t_Datas2.Substring(4, 10)

                            t_StationID = t_Datas2.Substring(14, 10)
                            GasBase.UserID = UserIDNo
                            GasBase.StationID = t_StationID
                        Case "AB"
                            SerialNo = t_Datas2.Substring(4, 12)

                            ' CBool on the single monitor flag character converts "1" or "0"; text
                            ' CBool cannot convert throws, and the call returns -9.
                            t_MonitorOK = CBool(t_Datas2.Substring(16, 1))

                            t_Count = CInt(t_Datas2.Substring(17, 4).Trim)
                            GasBase.SerialNo = SerialNo
                            GasBase.LunchBreak = 0
                            ' Dcount first holds the count field from AB; each later sample or
                            ' event overwrites it.
                            GasBase.Dcount = t_Count

                        Case "AC"
                            ' Sensor 0 layout is a 3-character name at 4, full scale at 7 and
                            ' digit at 12, each 5 characters. A name of "***" or blank disables
                            ' the sensor and stores -100 in both numbers; the -100 full scale is
                            ' tested again when AE/AG results are copied.
                            Datas(0) = t_Datas2.Substring(4, 3).Trim
                            If Datas(0) <> "***" And Datas(0) <> "" Then
                                t_FullScale(0) = CSngComma(t_Datas2.Substring(7, 5).Trim)
                                t_Digit(0) = CSngComma(t_Datas2.Substring(12, 5).Trim)
                                GasLists(0).Enabled = True
                            Else
                                t_FullScale(0) = -100
                                t_Digit(0) = -100
                                GasLists(0).Enabled = False
                            End If
                            GasLists(0).Names = Datas(0)
                            GasLists(0).FullScale = t_FullScale(0)
                            GasLists(0).Digit = t_Digit(0)
                            GasLists(0).Units = "ppm"
                            GasLists(0).Points = g_ClsOther.CheckPointPos(GasLists(0).Digit)


                            ' Sensor 0 takes its four thresholds from entry 0 of the alarm
                            ' settings.
                            GasLists(0).Warning = FirstAlarm.Read.SensorValue(0)
                            GasLists(0).Alarm = SecondAlarm.Read.SensorValue(0)
                            GasLists(0).Stel = STELAlarm.Read.SensorValue(0)
                            GasLists(0).Twa = TWAAlarm.Read.SensorValue(0)



                            ' Sensor 1 uses the same layout shifted by 13 characters: name at 17,
                            ' full scale at 20, digit at 25. It has no STEL or TWA threshold, so
                            ' both are set to -101.
                            Datas(1) = t_Datas2.Substring(17, 3).Trim
                            If Datas(1) <> "***" And Datas(1) <> "" Then
                                t_FullScale(1) = CSngComma(t_Datas2.Substring(20, 5).Trim)
                                t_Digit(1) = CSngComma(t_Datas2.Substring(25, 5).Trim)
                                GasLists(1).Enabled = True
                            Else
                                t_FullScale(1) = -100
                                t_Digit(1) = -100
                                GasLists(1).Enabled = False
                            End If
                            GasLists(1).Names = Datas(1)
                            GasLists(1).FullScale = t_FullScale(1)
                            GasLists(1).Digit = t_Digit(1)
                            GasLists(1).Units = "%"
                            GasLists(1).Points = g_ClsOther.CheckPointPos(GasLists(1).Digit)
                            GasLists(1).Warning = FirstAlarm.Read.SensorValue(1)
                            GasLists(1).Alarm = SecondAlarm.Read.SensorValue(1)
                            GasLists(1).Stel = -101
                            GasLists(1).Twa = -101

                        Case "AD"
                            ' AD gives the start time as 12 yyMMddHHmmss characters at 4 and the
                            ' interval in seconds as 4 characters at 16. The "s" format gives
                            ' yyyy-MM-ddTHH:mm:ss; stripping T, - and : leaves 14 digits, so the
                            ' name is "IV" plus those digits.
                            t_Dates = yyMMddHHmmss2DateTime(t_Datas2.Substring(4, 12))
                            t_Interval = CInt(t_Datas2.Substring(16, 4).Trim)
                            t_IntervalNameStr = "IV" + Format(t_Dates, "s").Replace("T", "").Replace("-", "").Replace(":", "")
                            GasBase.Dates = t_Dates
                            GasBase.Interval = t_Interval
                            GasBase.Names = t_IntervalNameStr
                            ' FolderID and Names, set here, and SerialNo, set in AB, form the .Dat
                            ' path, so AB and AD must come before any sample record.
                            GasBase.FolderID = Format(GasBase.Dates, "MM/yy")

                        Case "AE", "AF", "AG"

                            ' AE belongs to sensor 0; AF and AG both belong to sensor 1.
                            Select Case t_CMDID
                                Case "AE"
                                    t_EventNo = 1
                                Case "AF"
                                    t_EventNo = 2
                                Case "AG"
                                    t_EventNo = 2
                            End Select
                            'Interval Average Read
                            Select Case t_Datas2.Substring(4, 5).Trim
                                Case "OVER"
                                    t_Avr(t_EventNo - 1) = -200
                                Case "FAIL"
                                    t_Avr(t_EventNo - 1) = -300
                                Case "*****", ""
                                    t_Avr(t_EventNo - 1) = -100
                                Case Else
                                    t_Avr(t_EventNo - 1) = CSngComma(t_Datas2.Substring(4, 5).Trim)
                            End Select


                            'Interval Max Value Read
                            Select Case t_Datas2.Substring(9, 5).Trim
                                Case "OVER"
                                    t_MaxValue = -200
                                Case "FAIL"
                                    t_MaxValue = -300
                                Case "*****", ""
                                    t_MaxValue = -100
                                Case Else
                                    t_MaxValue = CSngComma(t_Datas2.Substring(9, 5).Trim)
                            End Select


                            Select Case t_CMDID
                                Case "AE"
                                    ' Sensor 0 has no minimum, so its minimum is set to -100 with
                                    ' the default Date. Its maximum time is the 12 characters at
                                    ' 14; all stars or blank give the default Date.
                                    t_Min(t_EventNo - 1) = -100
                                    t_Max(t_EventNo - 1) = t_MaxValue

                                    t_MinDate(t_EventNo - 1) = CDate(Nothing)
                                    If t_Datas2.Substring(14, 12) <> "************" And t_Datas2.Substring(14, 12).Trim <> "" Then
                                        t_MaxDate(t_EventNo - 1) = yyMMddHHmmss2DateTime(t_Datas2.Substring(14, 12))
                                    Else
                                        t_MaxDate(t_EventNo - 1) = CDate(Nothing)
                                    End If


                                Case "AF"
                                    ' AF only fills the arrays for sensor 1. Its minimum reaches
                                    ' GasLists when AG arrives later, so AF must come before AG in
                                    ' the data.
                                    t_Min(t_EventNo - 1) = t_MaxValue


                                    If t_Datas2.Substring(14, 12) <> "************" And t_Datas2.Substring(14, 12).Trim <> "" Then
                                        t_MinDate(t_EventNo - 1) = yyMMddHHmmss2DateTime(t_Datas2.Substring(14, 12))
                                    Else
                                        t_MinDate(t_EventNo - 1) = CDate(Nothing)
                                    End If
                                Case "AG"
                                    t_Max(t_EventNo - 1) = t_MaxValue
                                    If t_Datas2.Substring(14, 12) <> "************" And t_Datas2.Substring(14, 12).Trim <> "" Then
                                        t_MaxDate(t_EventNo - 1) = yyMMddHHmmss2DateTime(t_Datas2.Substring(14, 12))
                                    Else
                                        t_MaxDate(t_EventNo - 1) = CDate(Nothing)
                                    End If
                            End Select
                            Select Case t_CMDID

                                ' Results are copied only for sensors whose full scale is not
                                ' -100. If AG arrives with no earlier AF, sensor 1 gets Min 0 and
                                ' the default MinDate from the freshly sized arrays.
                                Case "AE", "AG"
                                    If t_FullScale(t_EventNo - 1) <> -100 Then
                                        GasLists(t_EventNo - 1).Avr = t_Avr(t_EventNo - 1)
                                        GasLists(t_EventNo - 1).Max = t_Max(t_EventNo - 1)
                                        GasLists(t_EventNo - 1).MaxDate = t_MaxDate(t_EventNo - 1)
                                        If t_CMDID = "AG" Then
                                            GasLists(t_EventNo - 1).Min = t_Min(t_EventNo - 1)
                                            GasLists(t_EventNo - 1).MinDate = t_MinDate(t_EventNo - 1)
                                        End If
                                    End If

                            End Select
                        Case "A0", "A1", "A2", "A5"


                            ' A record exactly 20 characters long is a sample holding two
                            ' 5-character values; any other length is handled as an event record.
                            If Len(t_Datas2) = 20 Then 'Event
                                t_DT = t_Datas2.Substring(4, 5).Trim
                                If t_DT = "*****" Or t_DT = "" Then
                                    ReadDataBuffer(0) = -100
                                ElseIf t_DT = "OVER" Then
                                    ReadDataBuffer(0) = -200
                                ElseIf t_DT = "FAIL" Then
                                    ReadDataBuffer(0) = -300
                                Else
                                    ReadDataBuffer(0) = CSngComma(t_Datas2.Substring(4, 5).Trim)
                                End If

                                t_DT = t_Datas2.Substring(9, 5).Trim
                                If t_DT = "*****" Or t_DT = "" Then
                                    ReadDataBuffer(1) = -100
                                ElseIf t_DT = "OVER" Then
                                    ReadDataBuffer(1) = -200
                                ElseIf t_DT = "FAIL" Then
                                    ReadDataBuffer(1) = -300
                                Else
                                    ReadDataBuffer(1) = CSngComma(t_Datas2.Substring(9, 5).Trim)
                                End If

                                ' The path is the main file name of DataLocation with "_Trend\"
                                ' appended, then the serial number, the folder and the interval
                                ' name, plus ".Dat". The directory is created first when missing,
                                ' because the file open would otherwise fail.
                                t_ff = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID) + "\" + ValideName(GasBase.Names) + ".Dat"
                                If System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID)) = False Then
                                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" + ValideName(Trim(GasBase.SerialNo)) + "\" + g_ClsOther.SwitchRL(GasBase.FolderID))
                                End If
                                ' The file is opened for binary writing for every single sample
                                ' and closed right after the sample's slots are written.
                                t_FileNum = FreeFile()
                                FileOpen(t_FileNum, t_ff, OpenMode.Binary, OpenAccess.Write)
                                For k = 1 To 2
                                    ' The offset (k - 1) * 5 + 4 gives 4 for sensor 1 and 9 for
                                    ' sensor 2, the same fields parsed just above.
                                    Select Case t_Datas2.Substring((k - 1) * 5 + 4, 5).Trim
                                        Case "OVER"
                                            t_SensorValue = -200
                                        Case "FAIL"
                                            t_SensorValue = -300
                                        Case "*****", ""
                                            t_SensorValue = -100
                                        Case Else
                                            t_SensorValue = CSngComma(t_Datas2.Substring((k - 1) * 5 + 4, 5).Trim)
                                    End Select
                                    ' A sample's time is DataCount intervals after the start, so
                                    ' the first sample falls one interval after it. For example, a
                                    ' 60-second interval and DataCount 3 give 180 seconds after
                                    ' the start.
                                    t_ParaName = DateAdd("s", DataCount * GasBase.Interval, GasBase.Dates)
                                    PutData(DataCount, t_FileNum, k, t_SensorValue, t_ParaName)
                                Next k
                                ' After the two sensor values, slot 6 is written with 0 at the
                                ' same timestamp, and only then is DataCount advanced.
                                PutData(DataCount, t_FileNum, 6, 0, t_ParaName)
                                DataCount += 1
                                FileClose(t_FileNum)
                                GasBase.Last = t_ParaName
                                ' Dcount counts the samples written so far plus mEventCount, which
                                ' is reset each time a block is inserted.
                                GasBase.Dcount = DataCount - 1 + mEventCount
                            Else
                                Select Case t_CMDID
                                    Case "A0", "A5"
                                        t_EventNo = -1
                                    Case "A1"
                                        t_EventNo = 1
                                    Case "A2"
                                        t_EventNo = 2
                                End Select

                                ' The 4-character field at 17 is reduced modulo the interval and
                                ' added to the start of the current sample slot. For example, a
                                ' 60-second interval, DataCount 3 and a field of 130 give 130 Mod
                                ' 60 = 10, so the event falls 60 * 2 + 10 = 130 seconds after the
                                ' start. An interval of 0 throws here and the call returns -9.
                                t_SecondCount = CInt(t_Datas2.Substring(17, 4).Trim) Mod GasBase.Interval
                                t_EventTime = t_Dates.AddSeconds(t_Interval * (DataCount - 1) + t_SecondCount)

                                ' The 2-character code at 4 goes through CInt and back to text, so
                                ' "05" is looked up as "5".
                                t_EventType = g_ClsOther.CheckToEventValue(CStr(CInt(t_Datas2.Substring(4, 2).Trim)))


                                ' A5 records an event for both sensors, with index 0 and index 1.
                                If t_CMDID = "A5" Then
                                    AddEvents(0, t_EventTime, t_EventType, GasBase.Dates, "")
                                    AddEvents(1, t_EventTime, t_EventType, GasBase.Dates, "")

                                Else
                                    AddEvents(t_EventNo - 1, t_EventTime, t_EventType, GasBase.Dates, "")
                                End If

                                GasBase.Dcount = DataCount - 1 + mEventCount
                                GasBase.Last = t_EventTime
                            End If
                    End Select ' End of Case
                Loop 'End of Loop

                ' Runs once per reply, after all its records are handled. When the last record
                ' index differs from the previous block's, the accumulated interval is inserted
                ' and the event count is reset. The stored index starts at 0, and a Chr(&H6) reply
                ' with no records leaves the index unchanged.
                If t_LastNumber <> t_RecordIndex Then
                    'Insert interval data into the database
                    InsertInterval(logOleDB)

                    mEventCount = 0
                    t_LastNumber = t_RecordIndex
                End If
                ' A reply ending in Chr(&H4) is the last one, so the pending interval is inserted
                ' and the sub-transaction is committed. Any other ending is answered with Chr(&H6)
                ' to request the next part.
                If Right(Data1, 1) = Chr(&H4) Then
                    'Insert interval data into the database
                    InsertInterval(logOleDB)

                    logOleDB.CommitSubTrans()
                    Exit Do
                Else
                    t_Datas = Chr(&H6)
                    Datachar = Chr(&H17)
                End If
            Loop
            IntervalTrendDataRead = 0
        Catch ex As Exception
            ' The message and stack trace are logged before the rollback, so the cause of a -9
            ' result can be traced in the application log.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            IntervalTrendDataRead = -9
        End Try
    End Function

End Class
