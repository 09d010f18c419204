' Turns a device's alarm data into database rows through an OleDb connection, writing header rows
' to Log_Head and individual alarm events to Alarm_Event. InsertAlarmTrend writes one alarm-type
' header built from GasBase and the six GasLists slots. AlarmEventFileRead opens a flash dump file
' and walks the alarm event sector in fixed-size blocks. A block that starts with 0xEE 0xEE is
' parsed by SetHeader, then by repeated SetEventData calls that fill GasDatas and raise
' mDataCount, after which InsertAlarmEvent writes the collected events. All of this runs inside
' one transaction that AlarmEventFileRead begins and then commits or rolls back.
Imports DockingBase
Imports DockingE2.BaseCommunication
Partial Public Class EAGLE2 : Inherits BaseDevice

    ''' <summary>
    ''' Writes a single Log_Head row of the alarm header type from the current GasBase and GasLists
    ''' state, unless CheckDuplicate finds a matching header. Its record count depends on the trend
    ''' file on disk and on the event counters mEventCount and mUnitEventCount.
    ''' </summary>
    Private Sub InsertAlarmTrend(ByVal logOleDB As General.OleDbCon)
        Dim fileOne As String
        Dim recValue As Object
        Dim sqlString As String
        Dim fileID As Integer
        Dim recNo As Long
        Dim gasStr As String
        Dim i As Integer


        ' A non-negative result is the SeqNo of a matching existing header; leaving here keeps the
        ' same alarm log from getting a second header row.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) >= 0 Then Exit Sub
        '
        If GasBase.Names <> "" Then
            ' Built as the main data file name plus "_Trend\", then the cleaned serial number, the
            ' switched folder ID and the cleaned log name, with a ".Dat" extension. This only runs
            ' when a log name is present; otherwise Dcount keeps whatever value it already had.
            fileOne = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
            fileID = FreeFile()
            FileOpen(fileID, fileOne, OpenMode.Binary, OpenAccess.Read)
            ' Each trend record takes 32 bytes, so the file length gives the record count, which
            ' is then adjusted by the event counters. For example, a 3200-byte file with
            ' mEventCount 5 and mUnitEventCount 2 gives 100 + 5 - 2 = 103.
            GasBase.Dcount = LOF(fileID) / 32 + mEventCount - mUnitEventCount
            ' Only the file length is needed, so the file is closed straight away and its handle
            ' is not held during the database work.
            FileClose(fileID)
        End If

        '0.Fetch Maximun SeqNo
        sqlString = "SELECT MAX(SEQNO)+1"
        sqlString = sqlString & " FROM Log_Head"
        ' MAX over an empty table returns NULL, so the first header gets SeqNo 1; otherwise the
        ' next number follows the current highest, for example 41 leads to 42.
        recValue = logOleDB.SelectSqlScalar(sqlString)
        If recValue Is System.DBNull.Value Then
            recNo = 1
        Else
            recNo = CLng(recValue)
        End If

        '1  Insert Head Data
        gasStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        gasStr = gasStr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        gasStr = gasStr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        gasStr = gasStr & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        gasStr = gasStr & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
        gasStr = gasStr & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
        gasStr = gasStr & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        gasStr = gasStr & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
        gasStr = gasStr & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
        gasStr = gasStr & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        gasStr = gasStr & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
        gasStr = gasStr & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
        gasStr = gasStr & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        gasStr = gasStr & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
        gasStr = gasStr & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
        gasStr = gasStr & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
        gasStr = gasStr & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
        gasStr = gasStr & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
        gasStr = gasStr & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
        gasStr = gasStr & ") Values ("
        gasStr = gasStr & recNo & ","
        ' Single quotes are doubled so they fit inside the SQL string literal, and an empty name
        ' is written as one space rather than as an empty string.
        gasStr = gasStr & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        ' Dates go between # delimiters, formatted with LocaleDateFormat, so the database reads
        ' them as date literals instead of text.
        gasStr = gasStr & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        gasStr = gasStr & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        gasStr = gasStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        gasStr = gasStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        gasStr = gasStr & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
        ' The Types column receives the numeric enum value, and CheckDuplicate and
        ' InsertAlarmEvent use the same header-type values.
        gasStr = gasStr & HeaderTypeEnums.enumHeadAlarm & ","
        gasStr = gasStr & "'" & Me.Model & "',"
        gasStr = gasStr & Me.RomNumber.Read & ","
        gasStr = gasStr & GasBase.Interval & ","
        gasStr = gasStr & GasBase.Sampling & ","
        gasStr = gasStr & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        gasStr = gasStr & GasBase.Dcount & ","
        gasStr = gasStr & GasBase.LunchBreak & ","
        gasStr = gasStr & GasBase.LEL_lo & ","
        gasStr = gasStr & GasBase.LEL_hi & ","
        gasStr = gasStr & GasBase.ppm_lo & ","
        gasStr = gasStr & GasBase.ppm_hi & ","
        gasStr = gasStr & GasBase.vol_lo & ","
        gasStr = gasStr & GasBase.vol_hi & ","
        ' Each of the six gas slots adds exactly 20 values in the same order as the column list
        ' above, so the column list and this loop must change together. Digit fills the DESIT
        ' column.
        For i = 0 To 5
            gasStr = gasStr & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
            gasStr = gasStr & GasLists(i).FullScale & ","
            gasStr = gasStr & GasLists(i).Digit & ","
            ' The Enabled flag is written as a bare True/False keyword rather than as a quoted
            ' string.
            gasStr = gasStr & IIf(GasLists(i).Enabled, "True", "False") & ","
            gasStr = gasStr & GasLists(i).Points & ",'"
            gasStr = gasStr & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
            gasStr = gasStr & GasLists(i).Max & ","
            gasStr = gasStr & GasLists(i).Avr & ","
            gasStr = gasStr & GasLists(i).Min & ","
            gasStr = gasStr & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
            gasStr = gasStr & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"
            gasStr = gasStr & GasLists(i).Warning & ","
            gasStr = gasStr & GasLists(i).Alarm & ","
            gasStr = gasStr & GasLists(i).Stel & ","
            gasStr = gasStr & GasLists(i).Twa & ","
            gasStr = gasStr & GasLists(i).Ratio & ","
            gasStr = gasStr & GasLists(i).IR_Hi_FullScale & ","
            gasStr = gasStr & GasLists(i).IR_Hi_Chg & ","
            gasStr = gasStr & GasLists(i).IR_Hi_Point & ",'"
            ' Unlike the name and unit fields, an empty IR unit is written as '' with no space put
            ' in its place.
            gasStr = gasStr & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
            ' The last gas slot ends the VALUES list with ");"; every earlier slot ends with a
            ' comma.
            gasStr = gasStr & IIf(i = 5, ");", ",")
        Next
        logOleDB.ExecuteSql(gasStr)
    End Sub

    'Monitor Event
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer


        ' Returns 0 after committing every block it read, or -9 after logging the exception and
        ' rolling back the transaction opened by logOleDB.Begin.
        Dim fileID As Integer
        Dim vData() As Byte
        Dim TotalLen As Long
        Dim len As Long

        Dim st As Integer

        Dim XStartAddr As Long
        Try
            logOleDB.Begin()
            fileID = FreeFile()
            FileOpen(fileID, fpath, OpenMode.Binary, OpenAccess.Read)

            'Monitor Event Data Size
            vData = getFlashDump(fileID, EventAlarmSectorEp, 2)

            ' Two 0xFF bytes at the end-pointer address select the sector start as TotalLen; any
            ' other value selects the end pointer.
            If (vData(0) = &HFFUL And vData(1) = &HFFUL) Then
                TotalLen = EventAlarmSectorSp
            Else
                TotalLen = EventAlarmSectorEp
            End If
            ' Clearing before the scan means the mDataCount check after the first block cannot
            ' pick up events left from an earlier read.
            ClearHeaderBuffer()
            ClearEventBuffer()
            'Loop Read Log Data
            For XStartAddr = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ
                ' Each pass reads one block of LG_ALARM_EVENT_SZ bytes, stepping from the sector
                ' start to the last block that begins before EventAlarmSectorEp +
                ' EventAlarmSectorSz.
                vData = getFlashDump(fileID, XStartAddr, LG_ALARM_EVENT_SZ)
                'head
                If (vData(0) = &HEE And vData(1) = &HEE) Then
                    ' Bytes 2 and 3 form a big-endian length; for example 0x01, 0x2C gives 1 * 256
                    ' + 44 = 300.
                    len = CLng(vData(2)) * 256 + vData(3)
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    st = 0
                    ' Each head block resets the header and event buffers before SetHeader parses
                    ' it, so its events are not mixed with those of an earlier block.
                    SetHeader(vData, st, logOleDB, 2)
                    st += 2 ' 0xEEEE
                    ' SetEventData moves st forward by two bytes per event through its ByRef
                    ' parameter. For example, with events at offsets 2, 4 and 6 and 0xFF at offset
                    ' 8, three events are collected. The loop also stops when st reaches exactly
                    ' the block size.
                    Do 'event
                        If vData(st) = &HFFUL Then
                            Exit Do
                        Else
                            SetEventData(vData, st, logOleDB)
                            If st = LG_ALARM_EVENT_SZ Then
                                Exit Do
                            End If
                        End If
                    Loop
                End If
                ' This check runs after every block, not only after head blocks, so any events
                ' still held in the buffer are passed to InsertAlarmEvent.
                If mDataCount > 0 Then
                    InsertAlarmEvent(logOleDB)
                End If
            Next

            ' The commit happens only once, after all blocks, so a failure part way through the
            ' scan leaves none of this call's rows committed.
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' Runs on both success and failure, so the dump file handle is always released.
            FileClose(fileID)
        End Try
    End Function
    ''' <summary>
    ''' Appends one two-byte event record from vData at offset st to GasDatas and advances st past
    ''' it. The caller's Do loop relies on that advance to move forward and to stop. It returns
    ''' False, after logging, when any step throws.
    ''' </summary>
    Private Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Try
            ' Subtracting the PGNO code turns the device's gas code into a zero-based slot index.
            ' For example, a byte equal to PGNO + 2 gives slot 2, the third gas. InsertAlarmEvent
            ' uses this index directly into GasLists, whose slots run from 0 to 5.
            GasDatas(mDataCount).GasNo = CInt(vData(st)) - CInt(EnumEPGasNo.PGNO)
            st += 1

            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CInt(vData(st)))
            st += 1

            ' Every event in a block takes the header's date, not a time of its own.
            GasDatas(mDataCount).Dates = GasBase.Dates

            mDataCount += 1

            Return True
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Attaches the buffered events to an alarm-event Log_Head row, creating that row only when
    ''' CheckDuplicate finds none. It then inserts each event that Alarm_Event does not already
    ''' hold. Exceptions are logged and not rethrown, so AlarmEventFileRead still commits whatever
    ''' rows were written before the failure.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As General.OleDbCon)
        Dim recNo As Long
        Dim EventNo As Long
        Dim recValue As Object
        Dim sqlString As String

        Dim i As Integer

        Try
            ' An existing header's SeqNo is reused as EventNo, so events read again from the same
            ' dump attach to the same RelNo.
            EventNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
            If EventNo < 0 Then
                '0.Fetch Maximun SeqNo
                sqlString = "SELECT MAX(SEQNO)+1"
                sqlString = sqlString & " FROM Log_Head"
                recValue = logOleDB.SelectSqlScalar(sqlString)
                If recValue Is System.DBNull.Value Then
                    EventNo = 1
                Else
                    EventNo = CLng(recValue)
                End If

                '1  Insert Head Data
                sqlString = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
                sqlString = sqlString & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                sqlString = sqlString & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                sqlString = sqlString & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                sqlString = sqlString & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                sqlString = sqlString & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
                sqlString = sqlString & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                sqlString = sqlString & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                sqlString = sqlString & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
                sqlString = sqlString & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                sqlString = sqlString & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
                sqlString = sqlString & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
                sqlString = sqlString & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                sqlString = sqlString & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
                sqlString = sqlString & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
                sqlString = sqlString & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
                sqlString = sqlString & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
                sqlString = sqlString & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
                sqlString = sqlString & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
                sqlString = sqlString & ") Values ("
                sqlString = sqlString & EventNo & ","
                ' Event headers are stored under the fixed name 'Alarm Events' and, below, the
                ' fixed folder text '-----', not the values held in GasBase.
                sqlString = sqlString & "'Alarm Events',"
                sqlString = sqlString & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                sqlString = sqlString & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
                sqlString = sqlString & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                sqlString = sqlString & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                sqlString = sqlString & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' Recording the alarm-event type here is what lets a later CheckDuplicate call for
                ' enumHeadAlarmEvent find this row.
                sqlString = sqlString & HeaderTypeEnums.enumHeadAlarmEvent & ","
                sqlString = sqlString & "'" & Me.Model & "',"
                sqlString = sqlString & Me.RomNumber.Read & ","
                sqlString = sqlString & GasBase.Interval & ","
                sqlString = sqlString & GasBase.Sampling & ","
                sqlString = sqlString & "'-----',"
                sqlString = sqlString & GasBase.Dcount & ","
                sqlString = sqlString & GasBase.LunchBreak & ","
                sqlString = sqlString & GasBase.LEL_lo & ","
                sqlString = sqlString & GasBase.LEL_hi & ","
                sqlString = sqlString & GasBase.ppm_lo & ","
                sqlString = sqlString & GasBase.ppm_hi & ","
                sqlString = sqlString & GasBase.vol_lo & ","
                sqlString = sqlString & GasBase.vol_hi & ","
                For i = 0 To 5
                    sqlString = sqlString & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                    sqlString = sqlString & GasLists(i).FullScale & ","
                    sqlString = sqlString & GasLists(i).Digit & ","
                    sqlString = sqlString & IIf(GasLists(i).Enabled, "True", "False") & ","
                    sqlString = sqlString & GasLists(i).Points & ",'"
                    sqlString = sqlString & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                    sqlString = sqlString & GasLists(i).Max & ","
                    sqlString = sqlString & GasLists(i).Avr & ","
                    sqlString = sqlString & GasLists(i).Min & ","
                    sqlString = sqlString & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                    sqlString = sqlString & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"
                    sqlString = sqlString & GasLists(i).Warning & ","
                    sqlString = sqlString & GasLists(i).Alarm & ","
                    sqlString = sqlString & GasLists(i).Stel & ","
                    sqlString = sqlString & GasLists(i).Twa & ","
                    sqlString = sqlString & GasLists(i).Ratio & ","
                    sqlString = sqlString & GasLists(i).IR_Hi_FullScale & ","
                    sqlString = sqlString & GasLists(i).IR_Hi_Chg & ","
                    sqlString = sqlString & GasLists(i).IR_Hi_Point & ",'"
                    sqlString = sqlString & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                    sqlString = sqlString & IIf(i = 5, ");", ",")
                Next
                logOleDB.ExecuteSql(sqlString)
            End If

            'Loop Insert Event Data
            For i = 0 To CInt(mDataCount - 1)
                '2 Insert Event Data
                'Check a record exist
                sqlString = "SELECT count(*)"
                ' An event counts as already stored when its RelNo, GasNo, Dates and Alarm_Type
                ' all match, which lets the same dump be imported more than once without creating
                ' duplicate events.
                sqlString = sqlString & " FROM Alarm_Event"
                sqlString = sqlString & " Where RelNo=" & EventNo
                sqlString = sqlString & " And GasNo=" & GasDatas(i).GasNo
                sqlString = sqlString & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#"
                sqlString = sqlString & " And Alarm_Type = " & GasDatas(i).Events & ";"
                recValue = logOleDB.SelectSqlScalar(sqlString)
                If recValue = 0 Then
                    '0.Fetch Maximun SeqNo
                    sqlString = "SELECT MAX(SEQNO)+1"
                    sqlString = sqlString & " FROM Alarm_Event"
                    ' Alarm_Event keeps its own SeqNo sequence, separate from Log_Head, and starts
                    ' at 1 when the table is empty.
                    recValue = logOleDB.SelectSqlScalar(sqlString)
                    If recValue Is System.DBNull.Value Then
                        recNo = 1
                    Else
                        recNo = CLng(recValue)
                    End If

                    sqlString = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                    sqlString = sqlString & recNo & ","
                    sqlString = sqlString & EventNo & ","
                    sqlString = sqlString & GasDatas(i).GasNo & ","
                    ' The gas label is built from the GasLists slot chosen by GasNo, using its
                    ' name, unit, full scale and decimal points, with any single quotes doubled.
                    sqlString = sqlString & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(i).GasNo).Names, GasLists(GasDatas(i).GasNo).Units, GasLists(GasDatas(i).GasNo).FullScale, GasLists(GasDatas(i).GasNo).Points), "'", "''") & "',"
                    sqlString = sqlString & GasDatas(i).Events & ","
                    sqlString = sqlString & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#)"
                    logOleDB.ExecuteSql(sqlString)
                End If
            Next 'Loop
        Catch ex As Exception
            ' Logging here without rethrowing keeps the caller's Try block from seeing the
            ' failure, so the caller neither rolls back nor returns -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

End Class
