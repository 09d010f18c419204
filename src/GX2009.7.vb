' Gathers a device's datalogger header, history and event data into shared buffers, then writes an
' interval log to an OLE DB database. setHeaderBuffer resets the GasBase header and the per-gas
' GasLists from values read from the device. setHistBuffer and setBumpBuffer fill GasDataHist, and
' AddEvents merges per-gas events that share a timestamp into GasEvents rows. InsertInterval then
' counts some of those rows, derives the record count, and inserts one Log_Head row plus one
' Interval_Event row per event, linked by the header's sequence number. Channels map to ports
' through ch2port, where -1 means no port; -101 and 1/1/1900 mark values not filled.
Imports DockingE2.BaseCommunication
Imports DockingE2.Language
Partial Public Class GX2009
    Inherits BaseDevice

#Region "Datalogger Data"
    ''' <summary>
    ''' cntEvent and curDate are only reset in this code, to 0 and 1/1/1900 by setHeaderBuffer.
    ''' </summary>
    Private cntEvent As Integer
    Private curDate As Date
    ''' <summary>
    ''' Number of GasEvents rows that InsertInterval subtracts from Dcount; it is recomputed on each
    ''' insert pass.
    ''' </summary>
    Private mUnitEventCount As Long
    ''' <summary>
    ''' Count of used GasEvents rows: AddEvents appends at this index, and InsertInterval writes
    ''' rows 0 to mEventCount-1.
    ''' </summary>
    Private mEventCount As Long
#End Region
    ''' <summary>
    ''' Must run before events are added, because it also zeroes mEventCount and so empties the
    ''' event table that AddEvents fills.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()
        With GasBase
            .LogNo = -1
            .Names = ""
            ' Dates and Last both start at the current time, so a header with no later updates
            ' records a zero-length span.
            .Dates = Now
            .Last = Now
            .SerialNo = SerialNumber.Read
            .StationID = Station
            .UserID = User
            .FolderID = ""
            .Interval = IntervalTrendCycle.Read
            .Sampling = 0
            .BarHole = False
            .Dcount = 0
            .LunchBreak = 0
            .LEL_lo = 0
            .LEL_hi = 0
            .ppm_lo = 0
            .ppm_hi = 0
            .vol_lo = 0
            .vol_hi = 0
        End With
        Dim i, 戻り値gas As Integer
        ' Each GasLists slot i is treated as channel i and read through its mapped port; an
        ' unmapped channel gets placeholder values and Enabled = False.
        For i = 0 To GasLists.Length - 1
            戻り値gas = ch2port(CShort(i))
            With GasLists(i)
                If 戻り値gas <> -1 Then
                    .Names = Name.Read.Data(戻り値gas)
                    .FullScale = FullScale.Read.Data(戻り値gas)
                    .Digit = Digit.Read.Data(戻り値gas)
                    .Points = Point.Read.Point(戻り値gas)
                    .Units = g_ClsOther.CodeUnitStr(Unit.Read.Data(戻り値gas))
                    .Warning = FirstAlarm.Read.SensorValue(戻り値gas)
                    .Alarm = SecondAlarm.Read.SensorValue(戻り値gas)
                    .Stel = STELAlarm.Read.SensorValue(戻り値gas)
                    .Twa = TWAAlarm.Read.SensorValue(戻り値gas)
                    ' Only port 0 reads Ratio. Other mapped ports keep whatever Ratio the slot
                    ' already held.
                    If 戻り値gas = 0 Then
                        .Ratio = Ratio.Read.Data(戻り値gas)
                    End If
                    .Enabled = True
                Else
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
                End If
                ' Statistics are reset whether or not the channel is mapped, so InsertInterval
                ' writes -101 and 1/1/1900 unless something fills them in later.
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
                TimeCount(i) = 0
            End With
        Next i
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub
    ''' <summary>
    ''' Stores bump results in GasDataHist at row index equal to the port number, not the channel
    ''' number. A channel with no port is ignored.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal before_concentration As Single, ByVal judge As Single)
        Dim 戻り値gas As Integer
        戻り値gas = ch2port(gasNo)
        If 戻り値gas <> -1 Then
            GasDataHist(戻り値gas, 0).After = after_result
            GasDataHist(戻り値gas, 0).Before = before_concentration
            GasDataHist(戻り値gas, 0).BumpJudge = judge
        End If
    End Sub
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Try
            ' The buffer is cleared, then only the first date slot is used, so mCount is 1 after
            ' every call.
            ClearHistBuffer()
            mDates(0) = dates
            mCount = 1
            Dim ch_no As Short, 戻り値gas As Integer
            For ch_no = 0 To m_SensorDataCount - 1
                With GasDataHist(ch_no, 0)
                    戻り値gas = ch2port(ch_no)
                    If 戻り値gas <> -1 Then
                        .GasName = Name.Read.Data(戻り値gas)
                        .FullScale = FullScale.Read.Data(戻り値gas)
                        ' As in setHeaderBuffer, only port 0 sets Ratio. An unmapped channel gets
                        ' Ratio -101.
                        If 戻り値gas = 0 Then
                            .Ratio = Ratio.Read.Data(戻り値gas)
                        End If
                        .Digit = Digit.Read.Data(戻り値gas)
                        .point = Point.Read.Point(戻り値gas)
                        .unit = g_ClsOther.CodeUnitStr(Unit.Read.Data(戻り値gas))

                    Else
                        .GasName = ""
                        .FullScale = -101
                        .Ratio = -101
                        .Digit = -101
                        .point = -101
                        .unit = ""

                    End If
                    ' These fields take the same defaults on every channel, mapped or not.
                    .LunchBreak = 0
                    .IR_Hi_Chg = -101
                    .IR_Hi_FullScale = -101
                    .IR_Hi_Point = -101
                    .IR_Hi_Unit = ""

                End With
            Next ch_no
            Exit Sub
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Merges events that share a timestamp into one GasEvents row, one slot per gas, and returns
    ''' the row index. Example: a gas 0 event at t creates row 0. A gas 1 event at t then fills
    ''' Gas2Event of row 0. A second gas 0 event at t finds Gas1Event already set, so it appends row
    ''' 1.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        Dim lp, ubound As Integer
        Dim ret As Integer = -1

        ' The search takes the first row with an equal Dates whose slot for this gas is still
        ' -101, meaning empty.
        Select Case GasNo
            Case 0
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas1Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
            Case 1
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas2Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
            Case 2
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas3Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
            Case 3
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas4Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
            Case 4
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas5Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
            Case 5
                For lp = 0 To mEventCount - 1
                    If GasEvents(lp).Dates = Dates Then
                        If GasEvents(lp).Gas6Event = -101 Then
                            ret = lp
                            Exit For
                        End If
                    End If
                Next lp
        End Select
        ' With no match, a new row is appended at mEventCount with every slot cleared to -101;
        ' GasEvents must have room at that index.
        If ret < 0 Then
            ret = mEventCount
            GasEvents(ret).Gas1Event = -101
            GasEvents(ret).Gas2Event = -101
            GasEvents(ret).Gas3Event = -101
            GasEvents(ret).Gas4Event = -101
            GasEvents(ret).Gas5Event = -101
            GasEvents(ret).Gas6Event = -101
            mEventCount = mEventCount + 1
        End If
        ' A GasNo outside 0–5 matches no case in either Select, so the call appends a row whose
        ' six slots all stay -101.
        Select Case GasNo
            Case 0 : GasEvents(ret).Gas1Event = EventNo
            Case 1 : GasEvents(ret).Gas2Event = EventNo
            Case 2 : GasEvents(ret).Gas3Event = EventNo
            Case 3 : GasEvents(ret).Gas4Event = EventNo
            Case 4 : GasEvents(ret).Gas5Event = EventNo
            Case 5 : GasEvents(ret).Gas6Event = EventNo
        End Select
        ' Dates, BaseDate and CommonData are overwritten even on a reused row, so the last
        ' caller's BaseDate and CommonData win.
        GasEvents(ret).Dates = Dates
        GasEvents(ret).BaseDate = BaseDate
        GasEvents(ret).CommonData = CommonDat
        Return ret
    End Function
    ''' <summary>
    ''' Writes the buffered header and events as one Log_Head row plus its Interval_Event rows. It
    ''' needs setHeaderBuffer and AddEvents to have filled GasBase, GasLists and GasEvents first.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As General.OleDbCon)
        Dim logFile As String
        Dim FreeHandle As Integer
        Dim logNo As Long
        ' Nothing is written when Sampling is 1 without BarHole.
        If GasBase.Sampling = 1 And GasBase.BarHole = False Then Exit Sub

        ' The insert runs only when CheckDuplicate returns a negative value.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) < 0 Then

            'リレーイベントのレコード数を計算
            mUnitEventCount = 0
            Dim l As Integer
            Dim flag1, flag2 As Boolean
            ' A row counts as a unit event when flag1 is set and flag2 is not. flag1 comes from
            ' Gas1Event being -173, -174, -175 or -137, or from any other slot being -137. flag2
            ' comes from any of Gas2–Gas6 holding another value below -101.
            For l = 0 To mEventCount - 1
                flag1 = False
                flag2 = False
                Select Case GasEvents(l).Gas1Event
                    Case -173 : flag1 = True
                    Case -174 : flag1 = True
                    Case -175 : flag1 = True
                    Case -137 : flag1 = True
                End Select
                Select Case GasEvents(l).Gas2Event
                    ' Select Case stops at its first match, so -137 sets flag1 here and never
                    ' reaches Is < -101. That keeps -137 from also setting flag2.
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
                Select Case GasEvents(l).Gas3Event
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
                Select Case GasEvents(l).Gas4Event
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
                Select Case GasEvents(l).Gas5Event
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
                Select Case GasEvents(l).Gas6Event
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
                ' Example: Gas1Event -174 with all other slots -101 counts. The same row with
                ' Gas3Event -150 does not count.
                If flag1 And Not flag2 Then
                    mUnitEventCount = mUnitEventCount + 1
                End If
            Next l


            ' When the header has a name, its trend file under the data location's "_Trend"
            ' folder, serial and folder subfolders is opened. Each 32 bytes of that file is
            ' counted as one record.
            If GasBase.Names <> "" Then
                logFile = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                FreeHandle = FreeFile()
                FileOpen(FreeHandle, logFile, OpenMode.Binary, OpenAccess.Read)
                ' Example: a 320-byte file, 5 event rows and 2 unit events give 10 + 5 - 2 = 13.
                GasBase.Dcount = LOF(FreeHandle) / 32 + mEventCount - mUnitEventCount
                FileClose(FreeHandle)
            Else
                GasBase.Dcount = mEventCount - mUnitEventCount
            End If
            Dim sql As String
            ' The next header number is one past the largest SEQNO. An empty table returns DBNull,
            ' which gives 1.
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM Log_Head"
            Dim ret As Object = logOleDB.SelectSqlScalar(sql)
            If ret Is DBNull.Value Then
                logNo = 1
            Else
                logNo = CLng(ret)
            End If
            ' Values are concatenated into the SQL text. Text fields have single quotes doubled,
            ' and an empty name, folder or unit is sent as a single space. Dates are written as
            ' #...# literals in LocaleDateFormat.
            sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sql &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sql &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sql &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sql &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sql &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sql &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sql &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sql &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sql &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            sql &= ") Values ("
            sql &= logNo & ","
            sql &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

            ' Types is written as 1 for Sampling 0 and as 9 for any other Sampling value.
            If GasBase.Sampling = 0 Then
                sql &= 1 & ","
            Else
                sql &= 9 & ","
            End If
            sql &= "'" & Model & "',"
            sql &= RomNumber.Read & ","
            sql &= GasBase.Interval & ","
            sql &= GasBase.Sampling & ","
            sql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            sql &= GasBase.Dcount & ","
            sql &= GasBase.LunchBreak & ","
            sql &= GasBase.LEL_lo & ","
            sql &= GasBase.LEL_hi & ","
            sql &= GasBase.ppm_lo & ","
            sql &= GasBase.ppm_hi & ","
            sql &= GasBase.vol_lo & ","
            sql &= GasBase.vol_hi & ","
            ' Each pass emits the 20 values of one GasN column group in column order, with Digit
            ' going to the DESIT column. FullScale, Digit, Max, Avr, Min and the alarm values are
            ' written quoted, while Ratio and the IR values are bare. The last pass closes the
            ' statement with ");".
            For l = 0 To SensorCount - 1
                sql &= "'" & IIf(Len(GasLists(l).Names) > 0, Replace(GasLists(l).Names, "'", "''"), " ") & "','" & GasLists(l).FullScale
                sql &= "','" & GasLists(l).Digit & "'," & IIf(GasLists(l).Enabled, "True", "False") & ","
                sql &= GasLists(l).Points & ",'" & IIf(Len(GasLists(l).Units) > 0, Replace(GasLists(l).Units, "'", "''"), " ") & "','"
                sql &= GasLists(l).Max & "','" & GasLists(l).Avr & "','" & GasLists(l).Min & "',"
                sql &= "#" & Format(GasLists(l).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(l).MinDate, LocaleDateFormat) & "#,'"
                sql &= GasLists(l).Warning & "','" & GasLists(l).Alarm & "','" & GasLists(l).Stel & "','" & GasLists(l).Twa & "'," & GasLists(l).Ratio & ","
                sql &= GasLists(l).IR_Hi_FullScale & "," & GasLists(l).IR_Hi_Chg & "," & GasLists(l).IR_Hi_Point & ",'" & Replace(GasLists(l).IR_Hi_Unit, "'", "''") & "'"
                sql &= IIf(l = SensorCount - 1, ");", ",")
            Next l
            logOleDB.ExecuteSql(sql)

            ' Event numbers continue from the largest existing SEQNO in INTERVAL_EVENT, or start
            ' at 1 when the table is empty.
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM INTERVAL_EVENT"
            ret = logOleDB.SelectSqlScalar(sql)
            Dim evNo As Long
            If ret Is DBNull.Value Then
                evNo = 1
            Else
                evNo = CLng(ret)
            End If

            ' One row is inserted per GasEvents entry, in buffer order, with evNo increasing by
            ' one each time.
            For l = 0 To mEventCount - 1
                sql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                sql &= "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
                ' RelNo carries logNo, which ties each event row to the Log_Head row just
                ' inserted.
                sql &= evNo & "," & logNo & ","
                sql &= "#" & Format(GasEvents(l).Dates, LocaleDateFormat) & "#,"
                sql &= "#" & Format(GasEvents(l).BaseDate, LocaleDateFormat) & "#,"
                sql &= GasEvents(l).Gas1Event & ","
                sql &= GasEvents(l).Gas2Event & ","
                sql &= GasEvents(l).Gas3Event & ","
                sql &= GasEvents(l).Gas4Event & ","
                sql &= GasEvents(l).Gas5Event & ","
                sql &= GasEvents(l).Gas6Event & ","
                sql &= "'" & Replace(GasEvents(l).CommonData, "'", "''") & "');"
                logOleDB.ExecuteSql(sql)
                evNo += 1
            Next l
        End If
    End Sub
End Class
