' Reads alarm and trouble event records from a binary flash dump file and stores them in the log
' database through OleDbCon. AlarmEventFileRead and TroubleEventFileRead walk the file in
' fixed-size records inside one transaction. For each record that starts with two &HEE bytes,
' SetHeader parses the header and SetEventData collects the event pairs into GasDatas, counted by
' mDataCount. After each record, InsertAlarmEvent or InsertTroubleEvent writes the collected
' events. InsertAlarmEvent creates a Log_Head row when CheckDuplicate returns a negative value and
' then adds the Alarm_Event detail rows. InsertAlarmTrend writes only a Log_Head row of alarm
' type, built from the same GasBase and GasLists state.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class sereis03
    Inherits BaseDevice

#Region "Member varliable... "
#End Region

#Region "Read/Write EEProm"

    ''' <summary>
    ''' 경보이력를 Db에 Insert시킴
    ''' </summary>
    ''' <param name="logOleDB"></param>
    ''' <remarks></remarks>
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)

        ' A Log_Head row is added only when CheckDuplicate returns a negative value for the alarm
        ' header type; otherwise the method writes nothing. It neither begins nor commits a
        ' transaction, so the caller decides whether this insert is part of one.
        Dim sSql As String
        Dim i As Integer
        Dim RelID As Long
        Dim rstData As Object
        Dim chkSql As String

        '-----------------------------------------------------
        ' Step.1 Insert Main Data to LOG_HEAD  
        '-----------------------------------------------------
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) < 0 Then

            ' The new SeqNo is MAX(SEQNO)+1. On an empty table MAX yields NULL, which comes back
            ' as DBNull and is replaced by 1; a table whose highest SeqNo is 41 gives 42.
            chkSql = "SELECT MAX(SEQNO)+1"
            chkSql = chkSql & " FROM Log_Head"
            rstData = logOleDB.SelectSqlScalar(chkSql)
            If rstData Is DBNull.Value Then
                RelID = 1
            Else
                RelID = CLng(rstData)
            End If

            ' The INSERT is built as literal text. String values are wrapped in single quotes with
            ' embedded quotes doubled, empty names and folder IDs become a single space, and dates
            ' are formatted with LocaleDateFormat between # delimiters, the Jet/Access date
            ' literal syntax.
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"        'LEL High 경보처리
            sSql = sSql & ") Values ("
            sSql = sSql & RelID & ","
            sSql = sSql & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            sSql = sSql & "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types stores the header kind, here enumHeadAlarm, which separates these heads from
            ' the enumHeadAlarmEvent heads written by InsertAlarmEvent.
            sSql = sSql & HeaderTypeEnums.enumHeadAlarm & ","
            sSql = sSql & "'" & Replace(Model, "'", "''") & "',"
            sSql = sSql & RomNumber.Read & ","
            sSql = sSql & GasBase.Interval & ","
            sSql = sSql & GasBase.Sampling & ","
            sSql = sSql & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            sSql = sSql & GasBase.Dcount & ","
            sSql = sSql & GasBase.LunchBreak & ","
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","

            ' Each sensor appends twenty values in the order of the Gas1 column list, with Digit
            ' going to Gas1DESIT. A comma separates one sensor from the next, and after the last
            ' sensor ");" closes the VALUES list.
            For i = 0 To (SensorCount - 1)
                sSql = sSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"         'Gas Name
                sSql = sSql & GasLists(i).FullScale & "','"                                                 'FullScale
                sSql = sSql & GasLists(i).Digit & "',"                                                      'Digit
                ' Enabled is written as the bare word True or False, so the column receives a
                ' boolean literal rather than quoted text.
                sSql = sSql & IIf(GasLists(i).Enabled = True, "True", "False") & ","                        'Use
                sSql = sSql & GasLists(i).Points & ",'"                                                     'Decimal Point
                sSql = sSql & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"               'Unit
                sSql = sSql & GasLists(i).Max & "','"                                                       'MaxValue
                sSql = sSql & GasLists(i).Avr & "','"                                                       'Average Value
                sSql = sSql & GasLists(i).Min & "',"                                                        'MinValue
                sSql = sSql & "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'" 'Max Date &MinDate
                sSql = sSql & GasLists(i).Warning & "','"                                                   'WarningValue
                sSql = sSql & GasLists(i).Alarm & "','"                                                     'AlarmValue
                sSql = sSql & GasLists(i).Stel & "','"                                                      'Stel Value
                sSql = sSql & GasLists(i).Twa & "',"                                                        'Twa Value
                sSql = sSql & GasLists(i).Ratio & ","                                                       'Ratio

                'LEL High 경보처리----------------------------------------------------------------------------------------------------------
                sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                ' The IR unit is the only text value in the IR High block. It is quoted with
                ' embedded quotes doubled but, unlike Names and Units, is not replaced by a space
                ' when empty.
                sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                'LEL High 경보처리----------------------------------------------------------------------------------------------------------
                sSql = sSql & IIf(i = (SensorCount - 1), ");", ",")
            Next

            logOleDB.ExecuteSql(sSql)

        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------------------

#Region "Trouble & Alarm Event "

    'Alarm Event를 읽는다
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        ' The file number comes from FreeFile. The Finally block closes it on both the success and
        ' the failure path.
        Dim FFN As Integer

        ' Begin opens one transaction for the whole file. CommitSubTrans runs only after every
        ' record has been processed. Any exception logs the message and stack trace, rolls back
        ' with RollbackSubTrans and returns -9 instead of 0.
        Try

            logOleDB.Begin()
            FFN = FreeFile()
            FileOpen(FFN, fpath, OpenMode.Binary, OpenAccess.Read)

            'Fetch current data frame from the device
            Dim buf() As Byte
            Dim ep, j As Long
            Dim x, k As Integer

            ' The loop walks the alarm area in steps of LG_ALARM_EVENT_SZ, from EventAlarmSectorSp
            ' up to EventAlarmSectorEp + EventAlarmSectorSz - 1. Each step reads one whole record
            ' with getFlashDump at offset ep.
            For ep = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ

                'Get Alarm event data Step -3
                buf = getFlashDump(FFN, ep, LG_ALARM_EVENT_SZ)
                ' Only records that begin with the marker bytes &HEE &HEE are parsed. The insert
                ' below still runs after every record whenever mDataCount is above zero.
                If (buf(0) = &HEE And buf(1) = &HEE) Then
                    ' Bytes 2 and 3 are read as one big-endian number; for example, 0x01 and 0x2C
                    ' give 1*256 + 44 = 300.
                    j = buf(2) * 256 + buf(3)
                    ' Both buffers are cleared before this record's header and events are parsed
                    ' into them.
                    Call ClearHeaderBuffer() : Call ClearEventBuffer()
                    ' x is handed to SetHeader as the parse position starting at 0, and the
                    ' following x + 2 moves two bytes further before the event pairs are read.
                    x = 0 : Call SetHeader(buf, x, logOleDB, HeaderTypeEnums.enumHeadAlarm)
                    x = x + 2

                    'Get Alarm Log Data Step -5
                    While buf(x) <> &HFF
                        ' Each successful SetEventData call consumes two bytes, one for the gas
                        ' number and one for the event, so events are read pair by pair until an
                        ' &HFF byte stands where the next pair would begin.
                        Call SetEventData(buf, x, logOleDB)
                        ' The loop also stops when the position reaches exactly LG_ALARM_EVENT_SZ,
                        ' the end of the record buffer, because no terminator byte is left to test
                        ' there.
                        If x = LG_ALARM_EVENT_SZ Then Exit While 'DataGap
                    End While
                End If

                ' The events of this record are written right after parsing, using the header
                ' values just set by SetHeader.
                If mDataCount > 0 Then Call InsertAlarmEvent(logOleDB)
            Next

            logOleDB.CommitSubTrans()

            AlarmEventFileRead = 0


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans() : AlarmEventFileRead = -9
        Finally
            FileClose(FFN)
        End Try

    End Function

    ''' <summary>
    ''' Stores one two-byte event at position st into GasDatas(mDataCount) and advances st by
    ''' reference, so the caller's loop position moves along the record. The gas number is the byte
    ''' minus 112, so 113 gives gas 1. The event code comes from CheckToEventValue applied to the
    ''' byte's decimal text. The date is GasBase.Dates, so all events of one record share the header
    ''' date. Any exception returns False instead of propagating.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            GasDatas(mDataCount).GasNo = vData(st) - 112
            st += 1

            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(vData(st)))
            st += 1

            GasDatas(mDataCount).Dates = GasBase.Dates

            ' 데이타 갯수 증가
            mDataCount = mDataCount + 1
            SetEventData = True

        Catch ex As Exception
            SetEventData = False
        End Try
    End Function

    '경보발생을 DB에 저장
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)

        Dim sSql As String
        Dim i As Integer
        Dim RelID As Long
        Dim SeqID As Long
        Dim rstData As Object
        Dim chkSql As String

        ' RelID is either the non-negative value returned by CheckDuplicate for the alarm-event
        ' header type, or the SeqNo of a new Log_Head row created below. The Alarm_Event rows link
        ' to it through RelNo.
        RelID = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        If RelID < 0 Then

            chkSql = "SELECT MAX(SEQNO)+1"
            chkSql = chkSql & " FROM Log_Head"
            rstData = logOleDB.SelectSqlScalar(chkSql)
            If rstData Is DBNull.Value Then
                RelID = 1
            Else
                RelID = CLng(rstData)
            End If

            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"        'LEL High 경보처리
            sSql = sSql & ") Values ("

            sSql = sSql & RelID & ","
            ' Event heads use the fixed name 'Alarm Events', the folder ID '-----' and the type
            ' enumHeadAlarmEvent instead of the device's own name and folder.
            sSql = sSql & "'Alarm Events',"
            sSql = sSql & "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            sSql = sSql & HeaderTypeEnums.enumHeadAlarmEvent & ","
            sSql = sSql & "'" & Replace(Model, "'", "''") & "',"
            sSql = sSql & RomNumber.Read & ","
            sSql = sSql & GasBase.Interval & ","
            sSql = sSql & GasBase.Sampling & ","
            sSql = sSql & "'-----',"
            sSql = sSql & GasBase.Dcount & ","
            sSql = sSql & GasBase.LunchBreak & ","
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","

            ' These are the same twenty per-sensor values as in InsertAlarmTrend, in the same
            ' column order and with the same closing ");" after the last sensor.
            For i = 0 To (SensorCount - 1)
                sSql = sSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"         'Gas Name
                sSql = sSql & GasLists(i).FullScale & "','"                                                 'FullScale
                sSql = sSql & GasLists(i).Digit & "',"                                                      'Digit
                sSql = sSql & IIf(GasLists(i).Enabled = True, "True", "False") & ","                        'Use
                sSql = sSql & GasLists(i).Points & ",'"                                                     'Decimal Point
                sSql = sSql & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"               'Unit
                sSql = sSql & GasLists(i).Max & "','"                                                       'MaxValue
                sSql = sSql & GasLists(i).Avr & "','"                                                       'Average Value
                sSql = sSql & GasLists(i).Min & "',"                                                        'MinValue
                sSql = sSql & "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'" 'Max Date &MinDate
                sSql = sSql & GasLists(i).Warning & "','"                                                   'WarningValue
                sSql = sSql & GasLists(i).Alarm & "','"                                                     'AlarmValue
                sSql = sSql & GasLists(i).Stel & "','"                                                      'Stel Value
                sSql = sSql & GasLists(i).Twa & "',"                                                        'Twa Value
                sSql = sSql & GasLists(i).Ratio & ","                                                       'Ratio

                'LEL High 경보처리----------------------------------------------------------------------------------------------------------
                sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                'LEL High 경보처리----------------------------------------------------------------------------------------------------------

                sSql = sSql & IIf(i = (SensorCount - 1), ");", ",")
            Next

            logOleDB.ExecuteSql(sSql)

        End If

        '-----------------------------------------------------
        ' Step 4 Insert Alarm Data to ALARM_EVENT
        '-----------------------------------------------------
        For i = 0 To (mDataCount - 1)
            ' Each collected event is matched against Alarm_Event by head, gas number, date and
            ' alarm type, and is inserted only when the count is zero. An identical event under
            ' the same head is therefore stored once, even when several records repeat it.
            chkSql = "SELECT count(*)"
            chkSql = chkSql & " FROM Alarm_Event"
            chkSql = chkSql & " Where RelNo=" & RelID
            chkSql = chkSql & " And GasNo=" & GasDatas(i).GasNo
            chkSql = chkSql & " And Dates=#" & Format$(GasDatas(i).Dates, LocaleDateFormat) & "#"
            chkSql = chkSql & " And Alarm_Type = " & GasDatas(i).Events & ";"
            rstData = logOleDB.SelectSqlScalar(chkSql)
            ' Because Option Strict is Off, the Object returned by the COUNT query is compared to
            ' 0 through late binding.
            If rstData = 0 Then

                ' Alarm_Event SeqNo follows the same MAX+1 rule as Log_Head and is queried again
                ' for every inserted row. Consecutive inserts into an empty table therefore get 1,
                ' 2, 3 in turn.
                chkSql = "SELECT MAX(SEQNO)+1"
                chkSql = chkSql & " FROM Alarm_Event"
                rstData = logOleDB.SelectSqlScalar(chkSql)
                If rstData Is DBNull.Value Then
                    SeqID = 1
                Else
                    SeqID = CLng(rstData)
                End If

                sSql = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                sSql = sSql & SeqID & ","
                sSql = sSql & RelID & ","
                sSql = sSql & GasDatas(i).GasNo & ","
                ' GasName is the display text built by GasNameAndUnitStr from the sensor's name,
                ' units, full scale and decimal points. GasNo is used directly as the index into
                ' GasLists.
                sSql = sSql & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(i).GasNo).Names, GasLists(GasDatas(i).GasNo).Units, GasLists(GasDatas(i).GasNo).FullScale, GasLists(GasDatas(i).GasNo).Points), "'", "''") & "',"
                sSql = sSql & GasDatas(i).Events & ","

                sSql = sSql & "#" & Format$(GasDatas(i).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(sSql)

            End If
        Next
    End Sub

    '고장이력을  읽는다
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        ' Uses the same transaction, file handling, record walk and -9/0 result as
        ' AlarmEventFileRead, but over the trouble area and stepping by LG_TROUBLE_EVENT_SZ. Each
        ' record's events go to InsertTroubleEvent.
        Dim FFN As Integer

        Try

            logOleDB.Begin()
            FFN = FreeFile()
            FileOpen(FFN, fpath, OpenMode.Binary, OpenAccess.Read)

            Dim buf() As Byte
            Dim ep As Long
            Dim j, j1 As Long
            Dim x, k As Integer

            '--------------------------------
            'Check EventTroubleSectorEp 
            '--------------------------------
            buf = getFlashDump(FFN, EventTroubleSectorEp, 2)
            ' j1 becomes EventTroubleSectorSp when both bytes at EventTroubleSectorEp are &HFF,
            ' and EventTroubleSectorEp otherwise.
            If buf(0) = &HFF And buf(1) = &HFF Then
                j1 = EventTroubleSectorSp
            Else
                j1 = EventTroubleSectorEp
            End If

            'Get Trouble event data from flash
            For ep = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ

                'Get Alarm event data Step -3
                buf = getFlashDump(FFN, ep, LG_TROUBLE_EVENT_SZ)
                ' As in the alarm walk, only records starting with &HEE &HEE are parsed, and the
                ' header is read with the alarm header type.
                If (buf(0) = &HEE And buf(1) = &HEE) Then
                    j = buf(2) * 256 + buf(3)
                    Call ClearHeaderBuffer() : Call ClearEventBuffer()
                    x = 0 : Call SetHeader(buf, x, logOleDB, HeaderTypeEnums.enumHeadAlarm)
                    x = x + 2

                    'Get Alarm Log Data Step -5
                    While buf(x) <> &HFF
                        ' This loop has no record-size check, so it ends only when an &HFF byte
                        ' stands where the next event pair would start.
                        Call SetEventData(buf, x, logOleDB)
                    End While
                End If

                ' Events are written once per record, directly after the record has been parsed.
                If mDataCount > 0 Then Call InsertTroubleEvent(logOleDB)
            Next

            logOleDB.CommitSubTrans()

            TroubleEventFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' The caller receives -9 after the rollback, and 0 after a full commit.
            logOleDB.RollbackSubTrans() : TroubleEventFileRead = -9
        Finally
            FileClose(FFN)
        End Try

    End Function

#End Region

#End Region

End Class
