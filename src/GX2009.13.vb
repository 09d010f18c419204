' Reads the alarm-trend, alarm-event, trouble-event and power on/off logs from a flash dump file
' and stores them as Log_Head headers, with their points or event rows, in the log database. Each
' FileRead routine opens a sub-transaction with Begin and walks its sector range in fixed-size
' records. It fills the shared GasBase, GasLists and GasDatas buffers through ClearHeaderBuffer,
' SetHeader and the Set*Data helpers, then hands each complete header to its Insert routine. At
' the end it commits, or after any exception it rolls back and returns -9. Every insert first asks
' CheckDuplicate for a stored header, so reading the same dump again reuses headers rather than
' adding new ones. The two calibration inserts at the end build parameterized queries with
' ParamList and ScalarOf.
Imports DockingE2.General

''' <summary>
''' The GX-2009's alarm-trend, alarm-event, trouble-event and power on/off log readers and the header
''' lookup they share. The flash layout and record formats are the GX-2012's (the constructors set
''' the same sectors), so these follow GX2012.10-12 with the GX-2009's four gases.
''' </summary>
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Control characters of the command frames.
    ''' </summary>
    Private NotInheritable Class ASCII
        Public Const EOT As String = ChrW(4)
        Public Const ACK As String = ChrW(6)
    End Class

    ''' <summary>
    ''' inRecord's result for the first block of a sector pair: 1 = only empty records (the log
    ''' starts in the end sector), 2 = only data (read on in the start sector), 3 = both.
    ''' </summary>
    Private Enum EnumInRecord
        Beginning = 1
        Middle = 2
        Ending = 3
    End Enum

    ''' <summary>
    ''' Returns the SEQNO of the Log_Head row of this serial, user and station that the header in
    ''' GasBase would duplicate, or -1 when there is none. Interval, alarm-trend and alarm-event
    ''' headers are told apart by their date; the other kinds keep one header per type.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim dReader As System.Data.Common.DbDataReader
        Dim Fcount As Long
        ' SerialNo, UserID and StationID go through ChkNulls with the widths 20, 16 and 16, the
        ' same widths the insert routines use, so the lookup compares values the way they were
        ' stored.
        Dim SQL As String = "Select SEQNO From Log_Head Where SerialNo=@p0 And UserID=@p1 And StationID=@p2 And Types=@p3"
        ' Starts as the enum value of the header kind. Only the interval case replaces it, because
        ' those headers are stored with Types 1 or 9.
        Dim types As Integer = typ

        Select Case typ
            Case HeaderTypeEnums.enumHeadInterval
                ' Interval headers are written with Types 1 (Sampling 0) or 9, as InsertInterval does.
                If GasBase.Sampling = 0 Then types = 1
                SQL &= " And Dates=@p4"
            Case HeaderTypeEnums.enumHeadAlarm, HeaderTypeEnums.enumHeadAlarmEvent
                SQL &= " And Dates=@p4"
        End Select

        ' GasBase.Dates is passed for every kind, but only the interval, alarm-trend and
        ' alarm-event queries name @p4. Power and trouble headers therefore match on serial, user,
        ' station and type alone, which keeps one such header per unit.
        dReader = logOleDB.SelectSql(SQL, g_ClsOther.ChkNulls(GasBase.SerialNo, 20), g_ClsOther.ChkNulls(GasBase.UserID, 16), _
                                     g_ClsOther.ChkNulls(GasBase.StationID, 16), types, GasBase.Dates)
        ' Only the first matching row is read. If several headers match, the SEQNO that the
        ' database returns first is the one used.
        If dReader.Read Then
            Fcount = CLng(dReader.GetValue(0))
        Else
            Fcount = -1
        End If
        ' Callers run further queries on the same connection right after this, so the reader is
        ' closed before the SEQNO is returned.
        dReader.Close()
        Return Fcount
    End Function

    ''' <summary>
    ''' Walks the alarm head sector in AlarmHeadSectorSz blocks, starting at EndTrend. Each header
    ''' block marks a trend; its points go to a .Dat file, and its Log_Head row is written by
    ''' InsertAlarmTrend once the next header is met or the walk ends. Returns 0 on success,
    ''' including when there is no trend, and -9 after any exception, with the sub-transaction
    ''' rolled back.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim cFile As Integer
        Dim sendCnt As Long

        Dim EndTrend As Long
        Dim EndEvent As Long
        Dim trendLoop As Integer
        Dim DataLp As Integer

        Dim StrtPnt As Integer
        Dim DataBuff() As Byte

        Dim DirPath As String
        Dim NextHead As Boolean
        Dim Tfno As Integer

        Dim TrendCnt As Long
        Dim Apnt As Integer

        Try
            ' getAlarmSp sets EndTrend, EndEvent and StrtPnt by reference from the dump. EndTrend
            ' is where the walk begins, and StrtPnt decides how it ends.
            getAlarmSp(fpath, EndTrend, EndEvent, StrtPnt)

            ' No alarm trend: False converts to 0, the success result.
            If EndTrend = -1 Or StrtPnt = 0 Then
                Return False
            Else
                ' Begin opens the sub-transaction that CommitSubTrans or RollbackSubTrans closes
                ' at the end of the routine.
                logOleDB.Begin()
                cFile = FreeFile()

                FileOpen(cFile, fpath, OpenMode.Binary, OpenAccess.Read)

                ' NextHead True means no header is waiting to be stored. It turns False once
                ' SetHeader has filled GasBase.
                NextHead = True
                sendCnt = EndTrend
                Do
                    DataBuff = getFlashDump(cFile, sendCnt, AlarmHeadSectorSz)
                    DataLp = 0

                    ' Only blocks whose first two bytes are 0xEE are headers; other blocks just
                    ' advance sendCnt. Bytes 2 and 3 form the big-endian trend number, so 0x00
                    ' then 0x05 gives trend 5.
                    If DataBuff(DataLp) = &HEE And DataBuff(DataLp + 1) = &HEE Then
                        'Get trend count
                        TrendCnt = DataBuff(DataLp + 2) * 256 + DataBuff(DataLp + 3)

                        ' The previous header is written only now, after its points are in its
                        ' .Dat file, because InsertAlarmTrend sizes Dcount from that file's
                        ' length.
                        If Not NextHead Then
                            InsertAlarmTrend(logOleDB)
                            NextHead = True
                        End If

                        ClearHeaderBuffer()
                        ' SetHeader reads the header from DataBuff at DataLp in its alarm-trend
                        ' form (1). The path built below depends on the GasBase fields it leaves.
                        SetHeader(DataBuff, DataLp, logOleDB, 1)
                        NextHead = False

                        ' The path is <data file main name>_Trend\<serial>\<folder>\<name>.Dat,
                        ' with the parts passed through ValideName and SwitchRL. InsertAlarmTrend
                        ' rebuilds this same path to count records, so the two must stay in step.
                        DirPath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend" & "\"
                        DirPath = DirPath & ValideName(Trim$(GasBase.SerialNo)) & "\"
                        DirPath = DirPath & g_ClsOther.SwitchRL(GasBase.FolderID) & "\"
                        DirPath = DirPath & ValideName(GasBase.Names) & ".Dat"

                        Tfno = FreeFile()
                        FileOpen(Tfno, DirPath, OpenMode.Binary, OpenAccess.Write)

                        ' The trend's page starts at AlarmTrendSectorSp + TrendCnt *
                        ' AlarmTrendSectorSz + AlarmTrendSectorGap. For example, trend 5 with a
                        ' 4096-byte size and gap 0 starts 20480 bytes after AlarmTrendSectorSp.
                        Try
                            '-- 1st Trend page
                            DataBuff = getFlashDump(cFile, AlarmTrendSectorSp + (TrendCnt * AlarmTrendSectorSz) + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)

                            DataLp = 0

                            ' Apnt places each point relative to the header time. The first of the
                            ' LG_ALARM_RECORD points is stamped 360 intervals before
                            ' GasBase.Dates, so with Interval 5 it is 1800 s (30 minutes) earlier,
                            ' and the 361st point falls exactly on Dates.
                            Apnt = -360
                            For trendLoop = 1 To LG_ALARM_RECORD

                                ' SetAlarmData moves DataLp to the next record through its ByRef
                                ' parameter, 16 bytes per call.
                                SetAlarmData(DataBuff, DataLp, logOleDB, Tfno, Apnt)
                                Apnt += 1
                            Next trendLoop
                        Finally
                            ' The .Dat file is closed even when a record throws, before the outer
                            ' Catch rolls back.
                            FileClose(Tfno)
                        End Try
                    End If

                    ' Without a wrap the walk stops once sendCnt reaches EndEvent. With StrtPnt 3
                    ' it runs on to AlarmHeadSectorEp, jumps back to AlarmHeadSectorSp and sets
                    ' StrtPnt to -1, so from then on it ends at EndEvent like the unwrapped case.
                    If Not StrtPnt = 3 Then
                        If sendCnt < EndEvent Then
                            sendCnt += AlarmHeadSectorSz
                        Else
                            Exit Do
                        End If
                    Else
                        If sendCnt < AlarmHeadSectorEp Then
                            sendCnt += AlarmHeadSectorSz
                        Else
                            sendCnt = AlarmHeadSectorSp
                            StrtPnt = -1
                        End If
                    End If
                Loop

                ' The last header has no following header to trigger its insert, so it is stored
                ' here.
                If Not NextHead Then
                    InsertAlarmTrend(logOleDB)
                    NextHead = True
                End If

                logOleDB.CommitSubTrans()
                Return 0
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(cFile)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one 16-byte trend record at st: a two-byte lead whose second byte is the point
    ''' number, six two-byte big-endian concentration codes (one per gas slot 0 to 5), then two more
    ''' bytes. Each code becomes a value written to the .Dat file by PutData. Always returns True.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim DataLp As Integer
        Dim lLoop As Integer
        Dim AssignPoint As Integer
        Dim GData As Long
        Dim tDate As Date
        Dim ConcCode As Integer

        Dim fData As Single

        'trend point
        AssignPoint = vData(st + 1)

        st += 2

        DataLp = 0

        ' Six code pairs. DataLp is the gas slot 0 to 5, and PutData receives it as 1 to 6.
        For lLoop = st To st + 12 - 1 Step 2
            ' TimeCount keeps a running point count per gas across calls, and PutData receives it
            ' as the point's index.
            TimeCount(DataLp) += 1
            ' All gases of one record share the time Dates + Apnt * Interval seconds.
            tDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)

            ' isConcentration returns 0 for a normal reading. Any other code is stored as the
            ' value itself.
            ConcCode = isConcentration(vData(lLoop), vData(lLoop + 1))
            Select Case ConcCode
                Case 0
                    If GasLists(DataLp).Points <> -101 Then
                        ' The code is read high byte first, so bytes 0x01 then 0xF4 give 500. If
                        ' code2ppm returns 500 and Points is 1, the stored value is 500 / 10 =
                        ' 50.0.
                        GData = g_ClsOther.code2ppm(vData(lLoop) * 256 + vData(lLoop + 1))
                        fData = CSng(GData / (10 ^ GasLists(DataLp).Points))
                    Else
                        ' A gas whose Points is -101 is stored as -101, whatever its code says.
                        fData = -101
                    End If
                Case Else
                    fData = ConcCode
            End Select

            PutData(TimeCount(DataLp), Tfno, DataLp + 1, fData, tDate)

            DataLp += 1
        Next lLoop

        ' Skips the 12 code bytes plus 2 more; together with the earlier +2, each call advances st
        ' by 16.
        st += 14

        Return True
    End Function

    ''' <summary>
    ''' Writes a Log_Head row of type enumHeadAlarm for the header in GasBase and GasLists, unless
    ''' CheckDuplicate finds one with the same serial, user, station and date. The SQL is built as
    ''' text: strings in quotes with single quotes doubled, dates as #...# in LocaleDateFormat, and
    ''' booleans as True or False.
    ''' </summary>
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)
        Dim Fno As Integer
        Dim SelCount As Long

        Dim SQL As String
        Dim MaxId As Object
        Dim ID As Long
        Dim ListIdx As Integer

        Dim FilePath As String
        Dim Strs(7) As String

        SelCount = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm)
        If SelCount < 0 Then
            ' Dcount is recomputed from the .Dat file only for a named header. Otherwise it keeps
            ' the value GasBase already holds.
            If Not GasBase.Names = "" Then
                Strs(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                Strs(1) = "_Trend" & "\"
                Strs(2) = ValideName(Trim$(GasBase.SerialNo))
                Strs(3) = "\"
                Strs(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
                Strs(5) = "\"
                Strs(6) = ValideName(GasBase.Names)
                Strs(7) = ".Dat"

                FilePath = Strs(0) & Strs(1) & Strs(2) & Strs(3) & Strs(4) & Strs(5) & Strs(6) & Strs(7)

                Fno = FreeFile()
                FileOpen(Fno, FilePath, OpenMode.Binary, OpenAccess.Read)

                ' LOF / 32 counts 32-byte records. For example, a 3200-byte file with mEventCount
                ' 2 and mUnitEventCount 0 gives Dcount 100 + 2 - 0 = 102.
                GasBase.Dcount = ((LOF(Fno) / 32) + mEventCount) - mUnitEventCount
                FileClose(Fno)
            End If

            'Check MaxId in Header
            SQL = "SELECT MAX(SEQNO)+1"
            SQL = SQL & " FROM Log_Head"
            ' The new SEQNO is MAX(SEQNO)+1, or 1 when the table is empty and the query returns
            ' DBNull.
            MaxId = logOleDB.SelectSqlScalar(SQL)

            If MaxId Is DBNull.Value Then
                ID = 1
            Else
                ID = CLng(MaxId)
            End If

            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            SQL = SQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL = SQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQL = SQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            SQL = SQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SQL = SQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SQL = SQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            SQL = SQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SQL = SQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SQL = SQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            SQL = SQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SQL = SQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SQL = SQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            SQL = SQL & ") Values ("
            SQL = SQL & ID & ","
            SQL = SQL & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            SQL = SQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            SQL = SQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL = SQL & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types is the enum value itself, the same value CheckDuplicate searches for alarm
            ' headers.
            SQL = SQL & HeaderTypeEnums.enumHeadAlarm & ","

            SQL = SQL & "'" & Replace(Model, "'", "''") & "',"
            SQL = SQL & RomNumber.Read & ","
            SQL = SQL & GasBase.Interval & ","
            SQL = SQL & GasBase.Sampling & ","
            SQL = SQL & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            SQL = SQL & GasBase.Dcount & ","
            SQL = SQL & GasBase.LunchBreak & ","
            SQL = SQL & GasBase.LEL_lo & ","
            SQL = SQL & GasBase.LEL_hi & ","
            SQL = SQL & GasBase.ppm_lo & ","
            SQL = SQL & GasBase.ppm_hi & ","
            SQL = SQL & GasBase.vol_lo & ","
            SQL = SQL & GasBase.vol_hi & ","

            ' The column list names four gases. SensorCount must be 4 so that the value groups
            ' match the columns.
            For ListIdx = 0 To SensorCount - 1
                SQL = SQL & "'" & IIf(Len(GasLists(ListIdx).Names) > 0, Replace(GasLists(ListIdx).Names, "'", "''"), " ") & "',"
                ' FullScale, Digit, Max, Avr, Min and the alarm levels go into text columns, so
                ' they are quoted.
                SQL = SQL & "'" & GasLists(ListIdx).FullScale & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Digit & "',"
                SQL = SQL & IIf(GasLists(ListIdx).Enabled, "True", "False") & ","
                SQL = SQL & GasLists(ListIdx).Points & ","
                SQL = SQL & "'" & IIf(Len(GasLists(ListIdx).Units) > 0, Replace(GasLists(ListIdx).Units, "'", "''"), " ") & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Max & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Avr & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Min & "',"
                SQL = SQL & "#" & Format(GasLists(ListIdx).MaxDate, LocaleDateFormat) & "#,"
                SQL = SQL & "#" & Format(GasLists(ListIdx).MinDate, LocaleDateFormat) & "#,"
                SQL = SQL & "'" & GasLists(ListIdx).Warning & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Alarm & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Stel & "',"
                SQL = SQL & "'" & GasLists(ListIdx).Twa & "',"
                SQL = SQL & GasLists(ListIdx).Ratio & ","

                SQL = SQL & GasLists(ListIdx).IR_Hi_FullScale & ","
                SQL = SQL & GasLists(ListIdx).IR_Hi_Chg & ","
                SQL = SQL & GasLists(ListIdx).IR_Hi_Point & ","
                SQL = SQL & "'" & Replace(GasLists(ListIdx).IR_Hi_Unit, "'", "''") & "'"

                ' The last gas closes the Values list with ");" instead of adding a comma.
                SQL = SQL & IIf(ListIdx = SensorCount - 1, ");", ",")

            Next ListIdx

            logOleDB.ExecuteSql(SQL)
        End If
    End Sub

    ''' <summary>
    ''' Scans the whole alarm-event range, from EventAlarmSectorSp to the end of the
    ''' EventAlarmSectorEp sector, in LG_ALARM_EVENT_SZ records. A record starting with two 0xEE
    ''' bytes holds a header followed by two-byte events, and its events are stored through
    ''' InsertAlarmEvent. Returns 0, or -9 after rolling back on any exception.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim cFile As Integer
        Dim sendCnt As Long
        Dim DataBuff() As Byte
        Dim DataLp As Integer
        Dim TrendCnt As Long

        Dim stp As Long

        Try
            logOleDB.Begin()
            ClearEventBuffer() ' events of the previous reader belong to no header here
            cFile = FreeFile()
            FileOpen(cFile, fpath, OpenMode.Binary, OpenAccess.Read)

            DataBuff = getFlashDump(cFile, EventAlarmSectorEp, 2)

            If DataBuff(0) = &HFFUL And DataBuff(1) = &HFFUL Then
                sendCnt = EventAlarmSectorSp
            Else
                sendCnt = EventAlarmSectorEp
            End If

            ' For example, Sp 0, Ep 4096, Sz 4096 and 64-byte records give addresses 0 to 8128,
            ' which is 128 records.
            For stp = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ


                DataBuff = getFlashDump(cFile, stp, LG_ALARM_EVENT_SZ)

                If DataBuff(0) = &HEE And DataBuff(1) = &HEE Then
                    TrendCnt = DataBuff(2) * 256 + DataBuff(3)

                    'Clear Header
                    ClearHeaderBuffer()
                    ' Both buffers are emptied at each header, so events from one record never
                    ' land under another record's header.
                    ClearEventBuffer()

                    DataLp = 0

                    'Insert Event Header
                    SetHeader(DataBuff, DataLp, logOleDB, 2)

                    ' Steps two bytes past where SetHeader left DataLp, to reach the first event.
                    DataLp += 2

                    Do
                        ' A 0xFF byte in the gas position ends the list. Otherwise the list ends
                        ' when DataLp reaches the record size.
                        If DataBuff(DataLp) = &HFFUL Then Exit Do
                        SetEventData(DataBuff, DataLp, logOleDB)
                        If DataLp = LG_ALARM_EVENT_SZ Then Exit Do
                    Loop
                End If

                ' Events are stored right after their record is parsed, while GasBase still holds
                ' that record's header and date.
                If mDataCount > 0 Then
                    InsertAlarmEvent(logOleDB)
                End If

            Next

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(cFile)
        End Try
    End Function

    ''' <summary>
    ''' Appends one two-byte event to GasDatas and moves st on by two. Returns False on any
    ''' exception, leaving mDataCount unchanged.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' The gas byte counts from "p" (112): "p" is gas 0 and "r" is gas 2. The second byte
            ' goes to CheckToEventValue as its decimal text.
            GasDatas(mDataCount).GasNo = vData(st) - 112 'Range : p ~
            st += 1
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(vData(st)))
            st += 1
            GasDatas(mDataCount).Dates = GasBase.Dates

            ' Each event is stamped with the header date GasBase.Dates, not a time of its own.
            mDataCount += 1

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Finds or creates the "Alarm Events" header (Types 5, FolderID "-----") for the serial, user,
    ''' station and GasBase.Dates. It then adds each GasDatas event that is not already stored under
    ''' that header with the same gas, date and type. New rows take MAX(SEQNO)+1, so rows added in
    ''' one call are numbered consecutively.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As General.OleDbCon)
        Dim ii As Integer
        Dim ds_No As Long
        Dim rel_No As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        Dim sSql As String
        Dim sScl As Object
        Dim Seq As String
        Dim cnt As Object
        Dim Jj As Long

        If rel_No < 0 Then
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"

            sScl = logOleDB.SelectSqlScalar(sSql)
            If sScl Is DBNull.Value Then
                rel_No = 1
            Else
                rel_No = sScl
            End If

            'Insert Log_Head Table
            Seq = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            Seq = Seq & "LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Seq = Seq & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Seq = Seq & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Seq = Seq & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Seq = Seq & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Seq = Seq & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            Seq = Seq & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Seq = Seq & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Seq = Seq & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            Seq = Seq & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Seq = Seq & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Seq = Seq & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            Seq = Seq & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            Seq = Seq & ") Values ("
            ' rel_No is both this header's SEQNO and the RelNo of the event rows inserted below.
            Seq = Seq & rel_No & ","
            Seq = Seq & "'Alarm Events',"
            Seq = Seq & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Seq = Seq & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Seq = Seq & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            Seq = Seq & 5 & ","
            Seq = Seq & "'" & Replace(Model, "'", "''") & "',"
            Seq = Seq & RomNumber.Read & ","
            Seq = Seq & GasBase.Interval & ","
            Seq = Seq & GasBase.Sampling & ","
            Seq = Seq & "'-----',"
            Seq = Seq & GasBase.Dcount & ","
            Seq = Seq & GasBase.LunchBreak & ","
            Seq = Seq & GasBase.LEL_lo & ","
            Seq = Seq & GasBase.LEL_hi & ","
            Seq = Seq & GasBase.ppm_lo & ","
            Seq = Seq & GasBase.ppm_hi & ","
            Seq = Seq & GasBase.vol_lo & ","
            Seq = Seq & GasBase.vol_hi & ","

            For ii = 0 To SensorCount - 1
                Seq = Seq & "'" & IIf(Len(GasLists(ii).Names) > 0, Replace(GasLists(ii).Names, "'", "''"), " ") & "','" & GasLists(ii).FullScale & "','" & GasLists(ii).Digit & "'," & IIf(GasLists(ii).Enabled, "True", "False") & ","
                Seq = Seq & GasLists(ii).Points & ",'" & IIf(Len(GasLists(ii).Units) > 0, Replace(GasLists(ii).Units, "'", "''"), " ") & "',"
                Seq = Seq & "'" & GasLists(ii).Max & "','" & GasLists(ii).Avr & "','" & GasLists(ii).Min & "',"
                Seq = Seq & "#" & Format(GasLists(ii).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(ii).MinDate, LocaleDateFormat) & "#,'"
                Seq = Seq & GasLists(ii).Warning & "','" & GasLists(ii).Alarm & "','" & GasLists(ii).Stel & "','" & GasLists(ii).Twa & "'," & GasLists(ii).Ratio & ","
                Seq = Seq & GasLists(ii).IR_Hi_FullScale & "," & GasLists(ii).IR_Hi_Chg & "," & GasLists(ii).IR_Hi_Point & ",'" & Replace(GasLists(ii).IR_Hi_Unit, "'", "''") & "'"
                Seq = Seq & IIf(ii = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(Seq)
        End If

        For Jj = 0 To (mDataCount - 1)

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Alarm_Event"
            sSql = sSql & " Where RelNo=" & rel_No
            sSql = sSql & " And GasNo=" & GasDatas(Jj).GasNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#"
            sSql = sSql & " And Alarm_Type = " & GasDatas(Jj).Events & ";"
            cnt = logOleDB.SelectSqlScalar(sSql)
            ' A count of 0 means no identical event exists under this header, so reading the same
            ' dump again adds no duplicate rows.
            If cnt = 0 Then

                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM Alarm_Event"
                sScl = logOleDB.SelectSqlScalar(sSql)

                If sScl Is DBNull.Value Then
                    ds_No = 1
                Else
                    ds_No = sScl
                End If
                Seq = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                Seq = Seq & ds_No & ","
                Seq = Seq & rel_No & ","
                Seq = Seq & GasDatas(Jj).GasNo & ","
                ' GasName is built from the GasLists entry at the event's GasNo, using its name,
                ' unit, full scale and points.
                Seq = Seq & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(Jj).GasNo).Names, GasLists(GasDatas(Jj).GasNo).Units, GasLists(GasDatas(Jj).GasNo).FullScale, GasLists(GasDatas(Jj).GasNo).Points), "'", "''") & "',"
                Seq = Seq & GasDatas(Jj).Events & ","
                Seq = Seq & "#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(Seq)

            End If
        Next
    End Sub




    ''' <summary>
    ''' Performs the alarm-event scan over the trouble-event sectors in LG_TROUBLE_EVENT_SZ records,
    ''' storing each header record's events through InsertTroubleEvent. The event list of a record
    ''' ends only at a 0xFF gas byte. Returns 0, or -9 after rolling back.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer

        Dim fnum As Integer
        Dim dump() As Byte
        Dim ep As Long
        Dim ptr As Integer
        Dim addr As Long

        Try
            Dim i As Long
            logOleDB.Begin()
            ClearEventBuffer() ' events of the previous reader belong to no header here

            fnum = FreeFile()
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)

            dump = getFlashDump(fnum, EventTroubleSectorEp, 2)
            If dump(0) = &HFF And dump(1) = &HFF Then
                ep = EventTroubleSectorSp
            Else
                ep = EventTroubleSectorEp
            End If

            For addr = EventTroubleSectorSp To (EventTroubleSectorEp + EventTroubleSectorSz - 1) Step LG_TROUBLE_EVENT_SZ
                dump = getFlashDump(fnum, addr, LG_TROUBLE_EVENT_SZ)
                If (dump(0) = &HEE And dump(1) = &HEE) Then
                    ' i is the big-endian record number from bytes 2 and 3: 0x01 then 0x02 gives
                    ' 258. The CLng casts do the arithmetic in Long.
                    i = (CLng(dump(2)) * 256 + CLng(dump(3)))

                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    ptr = 0
                    SetHeader(dump, ptr, logOleDB, 2)
                    ptr = ptr + 2

                    Do
                        If (dump(ptr) = &HFF) Then Exit Do
                        SetEventData(dump, ptr, logOleDB)
                    Loop
                End If

                If mDataCount > 0 Then
                    Call InsertTroubleEvent(logOleDB)
                End If

            Next


            logOleDB.CommitSubTrans()
            Return 0                    '2010.02.10

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fnum)
        End Try

    End Function

    ''' <summary>
    ''' Works like InsertAlarmEvent, but writes a "Trouble Events" header (Types 6) and
    ''' Trouble_Event rows. CheckDuplicate looks this header up without a date, so one header per
    ''' serial, user and station is reused for every dump.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As General.OleDbCon)
        Dim ii As Integer
        Dim ds_No As Long
        Dim rel_No As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        Dim sSql As String
        Dim sScl As Object
        Dim Seq As String
        Dim cnt As Object
        Dim Jj As Long

        If rel_No < 0 Then
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"

            sScl = logOleDB.SelectSqlScalar(sSql)
            If sScl Is DBNull.Value Then
                rel_No = 1
            Else
                rel_No = sScl
            End If

            'Insert Log_Head Table
            Seq = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,"
            Seq = Seq & "LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Seq = Seq & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Seq = Seq & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Seq = Seq & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Seq = Seq & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Seq = Seq & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            Seq = Seq & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Seq = Seq & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Seq = Seq & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            Seq = Seq & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Seq = Seq & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Seq = Seq & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            Seq = Seq & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            Seq = Seq & ") Values ("
            Seq = Seq & rel_No & ","
            Seq = Seq & "'Trouble Events',"
            Seq = Seq & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Seq = Seq & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Seq = Seq & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            Seq = Seq & 6 & ","
            Seq = Seq & "'" & Replace(Model, "'", "''") & "',"
            Seq = Seq & RomNumber.Read & ","
            Seq = Seq & GasBase.Interval & ","
            Seq = Seq & GasBase.Sampling & ","
            Seq = Seq & "'-----',"
            Seq = Seq & GasBase.Dcount & ","
            Seq = Seq & GasBase.LunchBreak & ","
            Seq = Seq & GasBase.LEL_lo & ","
            Seq = Seq & GasBase.LEL_hi & ","
            Seq = Seq & GasBase.ppm_lo & ","
            Seq = Seq & GasBase.ppm_hi & ","
            Seq = Seq & GasBase.vol_lo & ","
            Seq = Seq & GasBase.vol_hi & ","

            For ii = 0 To SensorCount - 1
                Seq = Seq & "'" & IIf(Len(GasLists(ii).Names) > 0, Replace(GasLists(ii).Names, "'", "''"), " ") & "','" & GasLists(ii).FullScale & "','" & GasLists(ii).Digit & "'," & IIf(GasLists(ii).Enabled, "True", "False") & ","
                Seq = Seq & GasLists(ii).Points & ",'" & IIf(Len(GasLists(ii).Units) > 0, Replace(GasLists(ii).Units, "'", "''"), " ") & "',"
                Seq = Seq & "'" & GasLists(ii).Max & "','" & GasLists(ii).Avr & "','" & GasLists(ii).Min & "',"
                Seq = Seq & "#" & Format(GasLists(ii).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(ii).MinDate, LocaleDateFormat) & "#,'"
                Seq = Seq & GasLists(ii).Warning & "','" & GasLists(ii).Alarm & "','" & GasLists(ii).Stel & "','" & GasLists(ii).Twa & "'," & GasLists(ii).Ratio & ","
                Seq = Seq & GasLists(ii).IR_Hi_FullScale & "," & GasLists(ii).IR_Hi_Chg & "," & GasLists(ii).IR_Hi_Point & ",'" & Replace(GasLists(ii).IR_Hi_Unit, "'", "''") & "'"
                Seq = Seq & IIf(ii = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(Seq)
        End If

        For Jj = 0 To (mDataCount - 1)

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Trouble_Event"
            sSql = sSql & " Where RelNo=" & rel_No
            sSql = sSql & " And GasNo=" & GasDatas(Jj).GasNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#"
            sSql = sSql & " And Alarm_Type = " & GasDatas(Jj).Events & ";"
            cnt = logOleDB.SelectSqlScalar(sSql)
            If cnt = 0 Then

                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM Trouble_Event"
                sScl = logOleDB.SelectSqlScalar(sSql)

                If sScl Is DBNull.Value Then
                    ds_No = 1
                Else
                    ds_No = sScl
                End If
                Seq = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                Seq = Seq & ds_No & ","
                Seq = Seq & rel_No & ","
                Seq = Seq & GasDatas(Jj).GasNo & ","
                ' GasNo 15 (byte 127) is stored as "Body" instead of taking a name from GasLists.
                If GasDatas(Jj).GasNo = 15 Then
                    Seq = Seq & "'Body',"
                Else
                    Seq = Seq & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(Jj).GasNo).Names, GasLists(GasDatas(Jj).GasNo).Units, GasLists(GasDatas(Jj).GasNo).FullScale, GasLists(GasDatas(Jj).GasNo).Points), "'", "''") & "',"
                End If
                Seq = Seq & GasDatas(Jj).Events & ","
                Seq = Seq & "#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(Seq)

            End If
        Next
    End Sub




    ''' <summary>
    ''' Reads every LG_POWER_SZ record from PowerSectorSp to the end of the PowerSectorEp sector.
    ''' Each non-empty record goes to SetPowerData, and the collected events are stored once,
    ''' through InsertPowerEvent, after the scan. Returns 0, or -9 after rolling back.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim intFileNo As Integer
        Try
            logOleDB.Begin()
            intFileNo = FreeFile() 'Found an open file handle

            FileOpen(intFileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            Dim ptr As Long
            Dim mSeqNumber As Long
            Dim vLineBytes() As Byte = getFlashDump(intFileNo, PowerSectorEp, 2)


            If vLineBytes(0) = &HFF& And vLineBytes(1) = &HFF& Then
                ptr = PowerSectorSp
            Else
                ptr = PowerSectorEp
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()

            ' Power records carry no header, so the serial, user and station come from the unit
            ' itself.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            Dim fromAdd As Long
            Dim toAdd As Long

            fromAdd = PowerSectorSp
            toAdd = PowerSectorEp + PowerSectorSz - 1

            For intLoop As Long = fromAdd To toAdd Step LG_POWER_SZ
                vLineBytes = getFlashDump(intFileNo, intLoop, LG_POWER_SZ)
                If Not (vLineBytes(0) = &HFF& And vLineBytes(1) = &HFF&) Then
                    'Skip the empty (EOL) records
                    mSeqNumber = CUInt(vLineBytes(0)) * 256 + CUInt(vLineBytes(1))

                    ' A record counts as data unless its first two bytes are both 0xFF. mSeqNumber
                    ' is the big-endian number those two bytes form.
                    SetPowerData(vLineBytes)
                End If
            Next
            If mDataCount > 0 Then
                InsertPowerEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)

            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' FileClose takes a ParamArray of file numbers; the one-element array closes
            ' intFileNo.
            Dim closeFile() As Integer = {intFileNo}
            FileClose(closeFile)
        End Try
    End Function

    ''' <summary>
    ''' Stores the bump test the station just ran (frmMain fills the buffers with setHeaderBuffer,
    ''' setBumpBuffer and setHistBuffer). InsertCalHist writes bump rows, under a Bump Test header,
    ''' when Sampling is 1, the value CalibrationHistoryFileRead gives bump records.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        GasBase.Sampling = 1
        InsertCalHist(logOleDB, cradle, calDatePc)
    End Sub


    ''' <summary>
    ''' Replaces the serial/user/station's CLATESTHIST row with the last calibration of every
    ''' sensor. Only sensor 1 has a ratio; the others and the IR-high columns get -101.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim seqNo As Long
        Dim obj As Object
        Dim cols As String = "SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit"
        Dim vals As New List(Of Object)

        ' All rows for this serial, user and station are deleted first, so after the insert
        ' exactly one latest row remains.
        logOleDB.ExecuteSql("Delete From cLatestHist Where SerialNo=@p0 And UserID=@p1 And StationID=@p2", Me.SerialNo, Me.User, Me.Station)
        obj = ScalarOf(logOleDB, "SELECT MAX(SEQNO)+1 FROM cLatestHist")
        If obj Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(obj)

        ' The six base columns take the unit's user, serial and station, the current time, and
        ' CalibrationPeriodCheckMethod as CalLimit.
        vals.AddRange(New Object() {seqNo, User, SerialNo, Station, Now, CalibrationPeriodCheckMethod.Read})
        ' Each of the SensorCmdCount groups adds 15 columns and 15 values, so the parameter list
        ' stays aligned. For example, 4 sensors give 6 + 60 = 66 parameters, @p0 to @p65.
        For k As Integer = 0 To SensorCmdCount - 1
            cols &= String.Format(",Gas{0}Name,Gas{0}Full,Gas{0}Desit,Gas{0}Point,Gas{0}Unit,Gas{0}Ratio,Gas{0}Enable,Gas{0}AutoCal,Gas{0}CalDate,Gas{0}Before,Gas{0}After," & _
                                  "Gas{0}_IRHiFs,Gas{0}_IRHiChg,Gas{0}_IRHiPnt,Gas{0}_IRHiUnit", k + 1)
            ' Enable is True when ch2port maps the sensor index to a port other than -1.
            vals.AddRange(New Object() {Name.Read.Data(k), FullScale.Read.Data(k), Digit.Read.Data(k), Point.Read.Point(k), Unit.Read.Data(k), _
                IIf(k = 0, Ratio.Read.Data(0), -101), ch2port(CShort(k)) <> -1, AutoCALDensity.Read.SensorValue(k), LastCalibration.Read.CalDate(k), _
                LastCalibration.Read.Before(k), LastCalibration.Read.After(k), -101, -101, -101, "-101"})
        Next
        logOleDB.ExecuteSql("Insert Into cLatestHist (" & cols & ") Values (" & ParamList(vals.Count) & ")", vals.ToArray())
    End Sub

    ''' <summary>
    ''' "@p0, @p1, ..." for n values.
    ''' </summary>
    Private Shared Function ParamList(ByVal n As Integer) As String
        ' n = 3 gives "@p0, @p1, @p2". n = 0 makes an empty array, so the result is an empty
        ' string.
        Dim names(n - 1) As String
        For i As Integer = 0 To n - 1
            names(i) = "@p" & i
        Next
        Return String.Join(", ", names)
    End Function

    ''' <summary>
    ''' First column of the first row of a query whose values are the parameters @p0, @p1, ...
    ''' </summary>
    Private Shared Function ScalarOf(ByVal db As OleDbCon, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        ' Returns DBNull.Value when the column is null, as MAX(SEQNO)+1 is on an empty table, and
        ' callers turn that into 1. Nothing is returned only when no row comes back. The Using
        ' closes the reader before the caller's next query.
        Using dr As System.Data.Common.DbDataReader = db.SelectSql(sql, values)
            If dr.Read() Then Return dr.GetValue(0)
        End Using
        Return Nothing
    End Function
End Class
