' Builds the GX2012 log header and history buffers from values read off the device and writes
' them, with the collected gas events, into the Log_Head and Interval_Event tables.
' setHeaderBuffer fills GasBase and GasLists and zeroes the event counters. AddEvents then grows
' the shared GasEvents list one event at a time, and InsertInterval reads GasBase, GasLists and
' GasEvents to build its SQL. setHeaderBuffer must therefore run before a batch of AddEvents
' calls, and InsertInterval after them. The value -101 is written wherever a field has no reading,
' and AddEvents treats it as an empty event slot.
Option Strict Off
Option Explicit On
Imports DockingE2.BaseCommunication
Imports DockingE2.General
Partial Public Class GX2012
    Inherits BaseDevice

    '// with respective platform since header format corresponds to each platform.
    Friend Overrides Sub setHeaderBuffer()

        ' Each GasLists slot i is mapped to a device channel through ch2port, and -1 means the
        ' slot has no channel.
        Dim i As Integer, ch As Integer
        ' LogNo starts at -1 and both Dates and Last take the current time, so a fresh header
        ' covers no span until something else updates them.
        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now
        GasBase.Last = Now
        GasBase.SerialNo = Me.SerialNumber.Read
        GasBase.StationID = Me.Station
        GasBase.UserID = Me.User
        GasBase.FolderID = ""
        GasBase.Interval = Me.IntervalTrendCycle.Read
        ' Sampling 0 makes InsertInterval write 1 into the Types column and keeps it out of the
        ' branch that skips the insert.
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0

        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        ' The per-slot values are read by channel number ch, not by slot number i, so a slot can
        ' take its settings from a different port.
        For i = 0 To UBound(GasLists)
            ch = Me.ch2port(i)
            If Not ch = -1 Then
                With GasLists(i)
                    .Names = Name.Read.Data(ch)
                    .FullScale = FullScale.Read.Data(ch)
                    .Digit = Digit.Read.Data(ch)
                    .Points = Point.Read.Point(ch)
                    .Units = g_ClsOther.CodeUnitStr(Unit.Read.Data(ch))
                    .Warning = FirstAlarm.Read.SensorValue(ch)
                    .Alarm = SecondAlarm.Read.SensorValue(ch)
                    .Stel = STELAlarm.Read.SensorValue(ch)
                    .Twa = TWAAlarm.Read.SensorValue(ch)
                    ' Only channel 0 has Ratio assigned here, and no other mapped channel's Ratio
                    ' is set by this method.
                    If ch = 0 Then .Ratio = Ratio.Read.Data(ch)
                    .Enabled = True
                End With
            Else
                ' An unmapped slot gets -101 in every numeric field and is disabled, and
                ' InsertInterval still writes these values into that gas's columns.
                With GasLists(i)
                    .Names = ""
                    .FullScale = -101
                    .Digit = -101
                    .Points = -101
                    .Units = ""
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                End With
            End If
            ' Whether or not the slot is mapped, its statistics are reset to -101 and 1/1/1900, so
            ' no Max or Min from an earlier log carries over.
            With GasLists(i)
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With

            ' TimeCount is indexed by the same slot numbers, so it needs at least
            ' UBound(GasLists)+1 entries.
            TimeCount(i) = 0
        Next

        ' Zeroing mEventCount empties GasEvents for AddEvents, and mUnitEventCount is recomputed
        ' later by InsertInterval.
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0

    End Sub

    ''' <summary>
    ''' The bump result is stored in GasDataHist row ch, the mapped channel, rather than row gasNo
    ''' as in setHistBuffer. A gas with no channel is ignored.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
        Dim ch As Integer
        ch = Me.ch2port(gasNo)
        If Not ch = -1 Then
            GasDataHist(ch, 0).After = after_result
            GasDataHist(ch, 0).Before = defore_concentration
            GasDataHist(ch, 0).BumpJudge = judge
        End If
    End Sub

    ''' <summary>
    ''' The history buffer is reset to a single record dated dates, holding the per-gas settings
    ''' read from the device.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Try
            Dim gasNo As Short
            Dim ch As Integer

            '// with respective platform since data format corresponds to each platform.
            ClearHistBuffer()
            ' Only record 0 is filled, so mCount is set to 1 to match.
            mDates(0) = dates
            mCount = 1
            ' This loop runs to m_SensorDataCount, not to the bound of GasLists, and writes row
            ' gasNo while reading channel ch.
            For gasNo = 0 To m_SensorDataCount - 1
                ch = ch2port(gasNo)
                If Not ch = -1 Then
                    With GasDataHist(gasNo, 0)
                        .GasName = Name.Read.Data(ch)
                        .FullScale = FullScale.Read.Data(ch)
                        If ch = 0 Then .Ratio = Ratio.Read.Data(ch)
                        .Digit = Digit.Read.Data(ch)
                        .point = Point.Read.Point(ch)
                        .unit = g_ClsOther.CodeUnitStr(Unit.Read.Data(ch))
                    End With
                Else
                    With GasDataHist(gasNo, 0)
                        .GasName = ""
                        .FullScale = -101
                        .Ratio = -101
                        .Digit = -101
                        .point = -101
                        .unit = ""
                    End With
                End If
                ' LunchBreak and the IR_Hi fields are reset on every row, mapped or not.
                GasDataHist(gasNo, 0).LunchBreak = 0
                GasDataHist(gasNo, 0).IR_Hi_Chg = -101
                GasDataHist(gasNo, 0).IR_Hi_FullScale = -101
                GasDataHist(gasNo, 0).IR_Hi_Point = -101
                GasDataHist(gasNo, 0).IR_Hi_Unit = ""
            Next
        Catch ex As System.Exception
            ' Any exception is logged with its stack trace and then swallowed. The caller gets no
            ' signal, and the buffer may be left partly filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Merges events that share a timestamp into one GasEvents row. It returns the row used: the
    ''' first row with equal Dates whose column for this gas is still -101, or else a new row
    ''' appended at mEventCount. For example, gas 0 at 10:00 creates row 0 and gas 1 at 10:00 then
    ''' fills row 0's Gas2Event. A second gas 0 event at 10:00 finds Gas1Event taken and opens row
    ''' 1.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        Dim i As Integer
        Dim idx As Integer = -1
        Select Case GasNo
            Case 0
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas1Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
            Case 1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
            Case 2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
            Case 3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
            Case 4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
            Case 5
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas6Event = -101 Then
                            idx = i
                            Exit For
                        End If
                    End If
                Next
        End Select
        ' A GasNo outside 0 to 5 matches no case, so a new row is always appended and only its
        ' date fields get set.
        If idx < 0 Then

            ' The array is not resized here, so GasEvents must already hold more than mEventCount
            ' entries.
            idx = mEventCount
            GasEvents(idx).Gas1Event = -101
            GasEvents(idx).Gas2Event = -101
            GasEvents(idx).Gas3Event = -101
            GasEvents(idx).Gas4Event = -101
            GasEvents(idx).Gas5Event = -101
            GasEvents(idx).Gas6Event = -101
            ' All six columns start at -101 so that later events at the same time can claim them.
            mEventCount += 1
        End If
        Select Case GasNo
            Case 0
                GasEvents(idx).Gas1Event = EventNo
            Case 1
                GasEvents(idx).Gas2Event = EventNo
            Case 2
                GasEvents(idx).Gas3Event = EventNo
            Case 3
                GasEvents(idx).Gas4Event = EventNo
            Case 4
                GasEvents(idx).Gas5Event = EventNo
            Case 5
                GasEvents(idx).Gas6Event = EventNo
        End Select
        ' These fields are overwritten even when merging, so the last call's BaseDate and
        ' CommonData win for a shared row.
        GasEvents(idx).Dates = Dates
        GasEvents(idx).BaseDate = BaseDate
        GasEvents(idx).CommonData = CommonDat
        Return idx
    End Function

    ''' <summary>
    ''' Writes one Log_Head row for the current header and one Interval_Event row per GasEvents
    ''' entry, linked back through RelNo.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim idx As Integer
        Dim FileName As String
        Dim fs As Integer
        Dim RcdCount As Long
        Dim SeqNo As Long
        Dim STR As String
        ' Nothing is written when Sampling is 1 without BarHole. Otherwise the insert goes ahead
        ' only if CheckDuplicate returns a negative value for the interval header type.
        If GasBase.Sampling = 1 And Not GasBase.BarHole Then
        ElseIf CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadInterval) < 0 Then
            Dim o As Object

            ' A row counts as a unit event when some gas column holds -137, or Gas1 holds -173,
            ' -174 or -175, and none of Gas2 to Gas6 holds another code below -101. Because -137
            ' is matched first, it never adds to cntVal_1. For example, Gas1 = -137 with the rest
            ' -101 is counted, but Gas1 = -137 with Gas3 = -150 is not. Codes below -101 in Gas1
            ' other than those listed are ignored.
            mUnitEventCount = 0
            For idx = 0 To mEventCount - 1
                Dim cntValNo As Integer = 0
                Dim cntVal_1 As Integer = 0
                With GasEvents(idx)
                    Select Case .Gas1Event
                        Case -173, -174, -175
                            cntValNo += 1
                        Case -137
                            cntValNo += 1
                    End Select
                    Select Case .Gas2Event
                        Case -137
                            cntValNo += 1
                        Case Is < -101
                            cntVal_1 += 1
                    End Select
                    Select Case .Gas3Event
                        Case -137
                            cntValNo += 1
                        Case Is < -101
                            cntVal_1 += 1
                    End Select
                    Select Case .Gas4Event
                        Case -137
                            cntValNo += 1
                        Case Is < -101
                            cntVal_1 += 1
                    End Select
                    Select Case .Gas5Event
                        Case -137
                            cntValNo += 1
                        Case Is < -101
                            cntVal_1 += 1
                    End Select
                    Select Case .Gas6Event
                        Case -137
                            cntValNo += 1
                        Case Is < -101
                            cntVal_1 += 1
                    End Select

                    If cntValNo > 0 And cntVal_1 = 0 Then
                        mUnitEventCount += 1
                    End If
                End With
            Next

            ' Dcount counts records of 32 bytes in the named trend file, plus the events, minus
            ' the unit events. For example, a 3200-byte file with 10 events, 2 of them unit
            ' events, gives 100 + 10 - 2 = 108.
            If Not GasBase.Names = "" Then
                FileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                fs = FreeFile()
                ' The file is opened read-only just to take its length with LOF.
                FileOpen(fs, FileName, OpenMode.Binary, OpenAccess.Read)
                GasBase.Dcount = (LOF(fs) / 32) + mEventCount - mUnitEventCount
                FileClose(fs)
            Else
                GasBase.Dcount = mEventCount - mUnitEventCount
            End If

            ' The new header number is one past the current maximum, and MAX on an empty table
            ' gives DBNull, so the first header gets 1.
            STR = "SELECT MAX(SEQNO)+1"
            STR = STR & " FROM Log_Head"
            o = logOleDB.SelectSqlScalar(STR)
            If o Is DBNull.Value Then SeqNo = 1 Else SeqNo = CType(o, Long)

            ' The columns cover Gas1 to Gas5, 21 per gas after the 21 header columns. The values
            ' loop adds 21 per sensor, so the statement lines up only when SensorCount is 5.
            STR = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            STR = STR & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            STR = STR & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            STR = STR & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            STR = STR & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            STR = STR & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            STR = STR & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            STR = STR & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            STR = STR & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            STR = STR & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            STR = STR & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            STR = STR & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            STR = STR & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            STR = STR & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            STR = STR & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            STR = STR & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            STR = STR & ") Values ("
            STR = STR & SeqNo & ","
            ' Single quotes are doubled for the SQL literal, and an empty name is stored as one
            ' space.
            STR = STR & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            STR = STR & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            STR = STR & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            STR = STR & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            STR = STR & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            STR = STR & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types is 1 for Sampling 0 and 9 for any other Sampling value.
            If GasBase.Sampling = 0 Then
                STR = STR & 1 & ","
            Else
                STR = STR & 9 & ","
            End If
            ' The Model text depends on the m_Customize setting.
            If Me.m_Customize.Read = 1 Then
                STR &= "'" & "Gas Tracer" & "',"
            Else
                STR &= "'" & "GX-2012" & "',"
            End If
            STR &= Me.RomNumber.Read & ","
            STR = STR & GasBase.Interval & ","
            STR = STR & GasBase.Sampling & ","
            STR = STR & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            STR = STR & GasBase.Dcount & ","
            STR = STR & GasBase.LunchBreak & ","
            STR = STR & GasBase.LEL_lo & ","
            STR = STR & GasBase.LEL_hi & ","
            STR = STR & GasBase.ppm_lo & ","
            STR = STR & GasBase.ppm_hi & ","
            STR = STR & GasBase.vol_lo & ","
            STR = STR & GasBase.vol_hi & ","
            For i = 0 To Me.SensorCount - 1
                ' FullScale and Digit, like Max, Avr, Min, Warning, Alarm, Stel and Twa below, go
                ' in as quoted text. Enabled, Points, Ratio and the IR_Hi numbers go in unquoted.
                STR = STR & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                STR = STR & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                STR = STR & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                STR = STR & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                STR = STR & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                STR = STR & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                ' The last sensor closes the statement with ");", and every other sensor ends with
                ' a comma.
                STR = STR & IIf(i = SensorCount - 1, ");", ",")

            Next
            logOleDB.ExecuteSql(STR)
            ' Interval_Event numbers continue from that table's own maximum, and every event row
            ' carries the header SeqNo as RelNo.
            STR = "SELECT MAX(SEQNO)+1"
            STR = STR & " FROM INTERVAL_EVENT"
            o = logOleDB.SelectSqlScalar(STR)
            If o Is DBNull.Value Then RcdCount = 1 Else RcdCount = CType(o, Long)

            ' Every GasEvents row is inserted, including the unit events left out of Dcount.
            For i = 0 To mEventCount - 1
                STR = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                STR = STR & "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
                STR = STR & RcdCount & "," & SeqNo & ","
                STR = STR & "#" & Format(GasEvents(i).Dates, LocaleDateFormat) & "#,"
                STR = STR & "#" & Format(GasEvents(i).BaseDate, LocaleDateFormat) & "#,"
                STR = STR & GasEvents(i).Gas1Event & ","
                STR = STR & GasEvents(i).Gas2Event & ","
                STR = STR & GasEvents(i).Gas3Event & ","
                STR = STR & GasEvents(i).Gas4Event & ","
                STR = STR & GasEvents(i).Gas5Event & ","
                STR = STR & GasEvents(i).Gas6Event & ","
                STR = STR & "'" & Replace(GasEvents(i).CommonData, "'", "''") & "');"
                logOleDB.ExecuteSql(STR)
                RcdCount = RcdCount + 1
            Next
        End If
    End Sub

End Class
