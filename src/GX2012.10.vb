' Reads alarm trend and alarm event records from a binary flash dump and stores them as Log_Head
' rows, with trend samples also written to per-header .Dat files. AlarmTrendFileRead walks the
' header sectors. For each marked header it fills the shared header state through SetHeader,
' writes that header's trend page with SetAlarmData, and then saves the header with
' InsertAlarmTrend, which first asks CheckDuplicate whether the row already exists.
' AlarmEventFileRead scans the event blocks in the same way, collecting two-byte events through
' SetEventData into GasDatas and mDataCount before InsertAlarmEvent stores them. Both readers work
' inside one transaction on logOleDB, committed at the end or rolled back on any exception.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Structures"

#End Region

#Region "Temp Data Structure"
#End Region

    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row that matches the current GasBase serial number,
    ''' user and station plus a per-type filter, or -1 when nothing matches; callers read a negative
    ''' result as "not yet stored", so GasBase must already hold the parsed header.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim dReader As System.Data.Common.DbDataReader
        Dim Fcount As Long = 0
        Dim SQL As String

        SQL = "Select SEQNO From Log_Head Where "
        ' Single quotes in the serial number are doubled so that the value stays one literal
        ' inside the SQL text.
        SQL = SQL & " SerialNo='" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "'"
        SQL = SQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        SQL = SQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"

        ' VB Case branches do not fall through, so a Case with an empty body adds no further
        ' condition to the query.
        Select Case typ
            Case HeaderTypeEnums.enumHeadAbnormal
            Case HeaderTypeEnums.enumHeadAlarm
                ' Alarm headers also match on their exact start date; Sampling 0 looks for Types
                ' enumHeadAlarm and any other value for enumHeadPeak, mirroring how the header was
                ' typed.
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadAlarm & ";"
                Else
                    SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadPeak & ";"
                End If
            Case HeaderTypeEnums.enumHeadAlarmEvent
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadAlarmEvent & ";"
            ' Calibration and check headers match on type alone, so any stored header of that type
            ' for this instrument, user and station counts as a duplicate whatever its date.
            Case HeaderTypeEnums.enumHeadCalib
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadCalib & ";"
            Case HeaderTypeEnums.enumHeadCheck
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadCheck & ";"
            Case HeaderTypeEnums.EnumHeadMaintenance
            Case HeaderTypeEnums.enumHeadChangeData
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadChangeData & ";"
            Case HeaderTypeEnums.enumHeadModelChange
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadModelChange & ";"
            Case HeaderTypeEnums.EnumHeadFlowFail
                SQL = SQL & " And Types=" & HeaderTypeEnums.EnumHeadFlowFail & ";"
            Case HeaderTypeEnums.enumHeadUnitChange
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadUnitChange & ";"
            Case HeaderTypeEnums.enumHeadAutoZero
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & HeaderTypeEnums.enumHeadAutoZero & ";"

            Case HeaderTypeEnums.enumHeadLicense
            Case HeaderTypeEnums.enumHeadPeak
            Case HeaderTypeEnums.enumHeadInterval
                ' One header per interval log, written with Types 1 (Sampling 0) or 9 (GX2012.9.vb).
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & IIf(GasBase.Sampling = 0, 1, 9) & ";"
            Case HeaderTypeEnums.enumHeadHistory, HeaderTypeEnums.enumHeadBumpTest, HeaderTypeEnums.enumHeadTrouble, _
                 HeaderTypeEnums.enumHeadPower, HeaderTypeEnums.enumHeadSnapShot, HeaderTypeEnums.enumHeadLeakSnapShot
                ' One header per detector, under the Types its insert writes (3, 10, 6, 7, 11, 13).
                SQL = SQL & " And Types=" & CInt(typ) & ";"
        End Select

        ' Only the first row is read; if several rows match, the first SEQNO the reader yields is
        ' returned, and the reader is closed before returning.
        dReader = logOleDB.SelectSql(SQL)

        If dReader.Read Then
            Fcount = CLng(dReader.GetValue(0))
        Else
            Fcount = -1
        End If
        dReader.Close()

        Return Fcount
    End Function

    ''' <summary>
    ''' Returns enumRxConfirm after all headers between the start and stop sectors have been stored,
    ''' enumRxErrorDb after a rollback, or False (0) when there is no trend.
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
            ' getAlarmSp fills its ByRef arguments: the first header sector (EndTrend), the sector
            ' to stop at (EndEvent) and the walk mode StrtPnt, where 3 means the walk wraps at the
            ' end of the header area.
            getAlarmSp(fpath, EndTrend, EndEvent, StrtPnt)

            ' No alarm trend: False converts to 0, the same as enumRxConfirm.
            If EndTrend = -1 Or StrtPnt = 0 Then
                Return False
            Else
                ' Every insert for this dump runs in one transaction, so a failure part way leaves
                ' no partial set of headers.
                logOleDB.Begin()
                cFile = FreeFile()

                FileOpen(cFile, fpath, OpenMode.Binary, OpenAccess.Read)

                ' NextHead False means a parsed header is still waiting; it is inserted only when
                ' the next marked sector or the end of the walk is reached, after its trend
                ' samples have been written.
                NextHead = True
                sendCnt = EndTrend
                Do
                    DataBuff = getFlashDump(cFile, sendCnt, AlarmHeadSectorSz)
                    DataLp = 0

                    ' Only sectors starting with EE EE hold a header; other sectors are skipped
                    ' but still advance sendCnt.
                    If DataBuff(DataLp) = &HEE And DataBuff(DataLp + 1) = &HEE Then
                        'Get trend count
                        TrendCnt = DataBuff(DataLp + 2) * 256 + DataBuff(DataLp + 3)

                        If Not NextHead Then
                            ' The waiting header must be inserted before ClearHeaderBuffer and
                            ' SetHeader overwrite the shared header state.
                            InsertAlarmTrend(logOleDB)
                            NextHead = True
                        End If

                        ClearHeaderBuffer()
                        SetHeader(DataBuff, DataLp, logOleDB, 1)
                        NextHead = False

                        ' The path is the data location's main file name plus
                        ' "_Trend\serial\folder\name.Dat"; InsertAlarmTrend rebuilds the same path
                        ' to size Dcount, so the two must stay in step.
                        DirPath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend" & "\"
                        DirPath = DirPath & ValideName(Trim$(GasBase.SerialNo)) & "\"
                        DirPath = DirPath & g_ClsOther.SwitchRL(GasBase.FolderID) & "\"
                        DirPath = DirPath & ValideName(GasBase.Names) & ".Dat"

                        Tfno = FreeFile()
                        FileOpen(Tfno, DirPath, OpenMode.Binary, OpenAccess.Write)

                        Try
                            '-- 1st Trend page
                            DataBuff = getFlashDump(cFile, AlarmTrendSectorSp + (TrendCnt * AlarmTrendSectorSz) + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)

                            DataLp = 0

                            ' Apnt is the sample index relative to the alarm; SetAlarmData
                            ' multiplies it by Interval, so with Interval 1 the first sample lies
                            ' 360 s before GasBase.Dates and samples from Apnt 0 on are at or
                            ' after it.
                            Apnt = -360
                            For trendLoop = 1 To LG_ALARM_RECORD

                                ' DataLp goes in ByRef and SetAlarmData advances it 16 bytes per
                                ' record, so records are read back to back.
                                SetAlarmData(DataBuff, DataLp, logOleDB, Tfno, Apnt)
                                Apnt += 1
                            Next trendLoop
                        Finally
                            ' Closing in Finally keeps the trend file from staying open when a
                            ' record fails; the exception still reaches the outer Catch and its
                            ' rollback.
                            FileClose(Tfno)
                        End Try
                    End If

                    ' In linear mode the walk steps one sector at a time until sendCnt reaches
                    ' EndEvent; in wrap mode it runs to AlarmHeadSectorEp, restarts at
                    ' AlarmHeadSectorSp and sets StrtPnt to -1 so the rest runs in linear mode.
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

                ' The last parsed header has no following marker, so it is flushed here.
                If Not NextHead Then
                    InsertAlarmTrend(logOleDB)
                    NextHead = True
                End If

                logOleDB.CommitSubTrans()
                Return CommTxRx.enumRxConfirm
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return CommTxRx.enumRxErrorDb
        Finally
            FileClose(cFile)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one 16-byte trend record at vData(st): two prefix bytes, six big-endian words for
    ''' channels 1 to 6, then two skipped bytes. Each value goes to file Tfno through PutData, and
    ''' st is advanced past the record.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim DataLp As Integer
        Dim lLoop As Integer
        Dim AssignPoint As Integer
        Dim GData As Long
        Dim tDate As Date
        Dim ConcCode As Integer

        Dim fData As Single

        Dim htIndex As Integer
        Dim htDate As Date
        Dim htData As Single

        'trend point
        AssignPoint = vData(st + 1)

        st += 2

        DataLp = 0

        For lLoop = st To st + 12 - 1 Step 2
            ' TimeCount keeps a running sample index per channel across calls and is handed to
            ' PutData with each value.
            TimeCount(DataLp) += 1
            tDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)

            ' isConcentration returns 0 for an ordinary reading; any other code is written as the
            ' value itself.
            ConcCode = isConcentration(vData(lLoop), vData(lLoop + 1))
            Select Case ConcCode
                Case 0
                    If GasLists(DataLp).Points <> -101 Then
                        ' The word is read high byte first, converted with code2ppm, then scaled
                        ' by the channel's decimal points, e.g. GData 1234 with Points 2 gives
                        ' 12.34; Points -101 stores -101 instead.
                        GData = g_ClsOther.code2ppm(vData(lLoop) * 256 + vData(lLoop + 1))
                        fData = CSng(GData / (10 ^ GasLists(DataLp).Points))
                    Else
                        fData = -101
                    End If
                Case Else
                    fData = ConcCode
            End Select

            PutData(TimeCount(DataLp), Tfno, DataLp + 1, fData, tDate)

            ' For the multi-calibration model, from the alarm on, channel 4's word is rescaled
            ' with gas 5's Points and rewritten as channel 5; iteration 3 stores it before
            ' iteration 4 uses it.
            If Apnt >= 0 And m_Customize.Read = enumModelCalibDef.enumModelMultiClb Then
                'Event Point
                Select Case DataLp
                    Case 3
                        ConcCode = isConcentration(vData(lLoop), vData(lLoop + 1))
                        Select Case ConcCode
                            Case 0
                                If GasLists(4).Points <> -101 Then
                                    GData = g_ClsOther.code2ppm(vData(lLoop) * 256 + vData(lLoop + 1))
                                    fData = CSng(GData / (10 ^ GasLists(4).Points))
                                Else
                                    fData = -101
                                End If
                            Case Else
                                fData = ConcCode
                        End Select

                        'Copy for Gas5
                        htIndex = TimeCount(DataLp)
                        htData = fData
                        htDate = tDate
                    Case 4
                        ' This second write uses channel 4's time index and date and follows
                        ' channel 5's own PutData in the same iteration.
                        PutData(htIndex, Tfno, DataLp + 1, htData, htDate)
                End Select
            End If
            DataLp += 1
        Next lLoop

        ' The loop read 12 bytes from st; adding 14 also skips the two trailing bytes, so with the
        ' earlier 2 the record is 16 bytes.
        st += 14

        Return True
    End Function

    ''' <summary>
    ''' Writes the current header as a new Log_Head row, doing nothing when CheckDuplicate finds a
    ''' row with the same serial, user, station, date and alarm or peak type.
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

                ' Dcount counts 32-byte trend records plus mEventCount minus mUnitEventCount, e.g.
                ' a 6400-byte file with 3 events and 1 unit event gives 200 + 3 - 1 = 202; with an
                ' empty name it keeps its earlier value.
                GasBase.Dcount = ((LOF(Fno) / 32) + mEventCount) - mUnitEventCount
                FileClose(Fno)
            End If

            'Check MaxId in Header
            SQL = "SELECT MAX(SEQNO)+1"
            SQL = SQL & " FROM Log_Head"
            ' MAX on an empty table yields NULL, so the first row gets SEQNO 1 and later rows one
            ' more than the highest.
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
            SQL = SQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            SQL = SQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SQL = SQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SQL = SQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            SQL = SQL & ") Values ("
            SQL = SQL & ID & ","
            ' Empty text becomes a single space, and single quotes are doubled.
            SQL = SQL & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            SQL = SQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            SQL = SQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL = SQL & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            SQL = SQL & enumUserTypes.SysDefault & ","

            ' The Model text depends on the calibration customization.
            If m_Customize.Read = enumModelCalibDef.enumModelMultiClb Then SQL &= "'Gas Tracer'," Else SQL &= "'GX-2012',"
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

            ' Each sensor adds 20 values for one GasN group; the column list names five groups, so
            ' the values line up only when SensorCount is 5, and the last sensor closes the
            ' statement with ");".
            For ListIdx = 0 To SensorCount - 1
                SQL = SQL & "'" & IIf(Len(GasLists(ListIdx).Names) > 0, Replace(GasLists(ListIdx).Names, "'", "''"), " ") & "',"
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

                SQL = SQL & IIf(ListIdx = SensorCount - 1, ");", ",")

            Next ListIdx

            logOleDB.ExecuteSql(SQL)
        End If
    End Sub

    ''' <summary>
    ''' Scans the whole event area block by block; a block starting with EE EE holds a header
    ''' followed by two-byte events, which are stored with InsertAlarmEvent. Transaction and return
    ''' values work as in AlarmTrendFileRead.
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

            ' The loop covers every block from EventAlarmSectorSp through the end of the block at
            ' EventAlarmSectorEp, stepping LG_ALARM_EVENT_SZ bytes at a time.
            For stp = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ


                DataBuff = getFlashDump(cFile, stp, LG_ALARM_EVENT_SZ)

                If DataBuff(0) = &HEE And DataBuff(1) = &HEE Then
                    TrendCnt = DataBuff(2) * 256 + DataBuff(3)

                    'Clear Header
                    ClearHeaderBuffer()
                    ' Both buffers are reset so that the previous block's header and events do not
                    ' carry into this one.
                    ClearEventBuffer()

                    DataLp = 0

                    'Insert Event Header
                    SetHeader(DataBuff, DataLp, logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

                    DataLp += 2

                    Do
                        ' Events end at the first FF byte or at the block end; each SetEventData
                        ' call consumes two bytes.
                        If DataBuff(DataLp) = &HFFUL Then Exit Do
                        SetEventData(DataBuff, DataLp, logOleDB)
                        If DataLp = LG_ALARM_EVENT_SZ Then Exit Do
                    Loop
                End If

                ' Headers with no collected events are not inserted.
                If mDataCount > 0 Then
                    InsertAlarmEvent(logOleDB)
                End If

            Next

            logOleDB.CommitSubTrans()
            Return CommTxRx.enumRxConfirm
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return CommTxRx.enumRxErrorDb
        Finally
            FileClose(cFile)
        End Try
    End Function

    ''' <summary>
    ''' Appends one event from two bytes at st to GasDatas(mDataCount) and advances st by 2; every
    ''' event takes the header's date because the bytes carry no timestamp. It returns False on an
    ''' exception such as an index past GasDatas, leaving mDataCount unchanged.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' The gas number is the byte minus 112, e.g. 113 gives gas 1.
            GasDatas(mDataCount).GasNo = vData(st) - 112 'Range : p ~
            st += 1
            ' The event byte is passed to CheckToEventValue as its decimal text, e.g. 5 becomes
            ' "5".
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(vData(st)))
            st += 1
            GasDatas(mDataCount).Dates = GasBase.Dates

            mDataCount += 1

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
