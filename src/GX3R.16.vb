' Reads trouble-event records from a binary flash dump of a GX3R and saves them, along with alarm
' events, into a log database over an OLE DB connection. TroubleEventFileRead walks the
' trouble-event sector in fixed-size records. For each record marked with two 0xEE bytes it fills
' the header and event buffers through SetHeader and SetEventData, then calls InsertTroubleEvent.
' InsertAlarmEvent and InsertTroubleEvent follow the same two steps: find or create one Log_Head
' row, then add each buffered GasDatas entry to their event table unless an identical row already
' exists. Both depend on GasBase, GasLists, GasDatas and mDataCount being filled beforehand, and
' the file read runs inside one transaction that is committed at the end or rolled back on error.
Option Strict Off
Option Explicit On

Imports DockingE2.BaseCommunication
Imports DockingE2.General
Imports DockingE2.mdlCalibrationStation

Partial Public Class GX3R
    Inherits DockingE2.BaseDevice


#Region "Event Save"

#Region "Alarm Event"

    ''' <summary>
    ''' Writes the buffered alarm events to Alarm_Event under one Log_Head row named 'Alarm Events'
    ''' with Types 5. GasBase, GasLists, SensorCount, GasDatas and mDataCount must already describe
    ''' the same record when this is called, because every value is read straight from them.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer

        Dim SeqNo As Long
        Dim MySQL As String
        Dim Parent_MySQL As String
        Dim objValue As Object
        Dim RelNo As Long
        Dim GasNo As Long

        '-----------------------------------------------------------------------------------
        'Header에 대한 Information을 Insert
        '-----------------------------------------------------------------------------------
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        ' CheckDuplicate is asked for a header of the alarm-event kind. A negative result makes
        ' this block build a new Log_Head row. Any other result is used as RelNo as it stands,
        ' linking the events to that existing header.
        If RelNo < 0 Then
            ' The next header key is the current maximum plus one, so 41 becomes 42. On an empty
            ' table MAX returns NULL, which comes back as DBNull and is turned into 1 below.
            Parent_MySQL = "SELECT MAX(SEQNO)+1"
            Parent_MySQL = Parent_MySQL & " FROM Log_Head"

            objValue = logOleDB.SelectSqlScalar(Parent_MySQL)

            If objValue Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(objValue)
            End If

            ' The column list has 22 fixed columns and then 21 columns for each of Gas1 to Gas5.
            ' The sensor loop below must emit its values in exactly this order: 6 descriptive, 11
            ' reading and alarm, and 4 IR_Hi fields per gas.
            Parent_MySQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H,"
            Parent_MySQL = Parent_MySQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Parent_MySQL = Parent_MySQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,Gas1Third,"
            Parent_MySQL = Parent_MySQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Parent_MySQL = Parent_MySQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,Gas2Third,"
            Parent_MySQL = Parent_MySQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Parent_MySQL = Parent_MySQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,Gas3Third,"
            Parent_MySQL = Parent_MySQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Parent_MySQL = Parent_MySQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,Gas4Third,"
            Parent_MySQL = Parent_MySQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Parent_MySQL = Parent_MySQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,Gas5Third,"
            Parent_MySQL = Parent_MySQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            Parent_MySQL = Parent_MySQL & ") Values ("
            Parent_MySQL = Parent_MySQL & RelNo & ","
            Parent_MySQL = Parent_MySQL & "'Alarm Events',"
            ' Dates are written as #...# literals formatted with LocaleDateFormat, and the event
            ' rows and the duplicate check use the same format.
            Parent_MySQL = Parent_MySQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Parent_MySQL = Parent_MySQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            ' UserID and StationID go through ChkNullsQuotes with a limit of 16. SerialNo goes
            ' through ChkNulls with 20 and is then passed to SqlText.
            Parent_MySQL = Parent_MySQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Parent_MySQL = Parent_MySQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Parent_MySQL = Parent_MySQL & "'" & SqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"

            ' Types is hard-coded here as 5, while the trouble-event header uses 6, so the two
            ' kinds of header stay apart in Log_Head.
            Parent_MySQL = Parent_MySQL & 5 & ","                       '장비 번호
            Parent_MySQL = Parent_MySQL & "'" & SqlText(Model) & "',"

            Parent_MySQL = Parent_MySQL & "'" & SqlText(RomNumber.Read) & "',"  '센서 번호

            Parent_MySQL = Parent_MySQL & GasBase.Interval & ","
            Parent_MySQL = Parent_MySQL & GasBase.Sampling & ","
            ' FolderID always receives the fixed text '-----' for these headers.
            Parent_MySQL = Parent_MySQL & "'-----',"
            Parent_MySQL = Parent_MySQL & GasBase.Dcount & ","
            Parent_MySQL = Parent_MySQL & GasBase.LunchBreak & ","
            Parent_MySQL = Parent_MySQL & GasBase.LEL_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.LEL_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.ppm_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.ppm_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.vol_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.vol_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.A1H & ","
            ' Each sensor adds its 21 values. The last sensor ends the statement with ");" and
            ' every earlier one ends with a comma, so SensorCount decides how many gas column
            ' groups receive values.
            For i = 0 To SensorCount - 1
                ' An empty Names is written as a single space rather than an empty string. Units
                ' gets the same treatment on the Points line below.
                Parent_MySQL = Parent_MySQL & "'" & SqlText(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "','"
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).FullScale) & "','" & SqlText(GasLists(i).Digit) & "',"
                ' Enabled is written as an unquoted True or False literal, while Points, Ratio and
                ' the IR_Hi numbers go in as bare numbers.
                Parent_MySQL = Parent_MySQL & IIf(GasLists(i).Enabled = True, "True", "False") & ","
                Parent_MySQL = Parent_MySQL & GasLists(i).Points & ",'" & SqlText(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "','"
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).Max) & "','" & SqlText(GasLists(i).Avr) & "','" & SqlText(GasLists(i).Min) & "',"
                Parent_MySQL = Parent_MySQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                ' AlarmH fills the GasNThird column, and Ratio is the only value on this line
                ' written without quotes.
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).Warning) & "','" & SqlText(GasLists(i).Alarm) & "','" & SqlText(GasLists(i).Stel) & "','" & SqlText(GasLists(i).Twa) & "'," & GasLists(i).Ratio & ",'" & SqlText(GasLists(i).AlarmH) & "',"
                Parent_MySQL = Parent_MySQL & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & SqlText(GasLists(i).IR_Hi_Unit) & "'"
                Parent_MySQL = Parent_MySQL & IIf(i = SensorCount - 1, ");", ",")
            Next

            ' The header row is inserted before any event row, so the RelNo used below already
            ' exists in Log_Head.
            logOleDB.ExecuteSql(Parent_MySQL)
        End If

        '-----------------------------------------------------------------------------------
        'Data에 대한 Information을 Insert
        '-----------------------------------------------------------------------------------
        For GasNo = 0 To mDataCount - 1
            ' Looks for an event row that already matches on RelNo, gas number, timestamp and
            ' event type. This lets the same dump be imported again without creating duplicate
            ' Alarm_Event rows.
            MySQL = "SELECT count(*)"
            MySQL = MySQL & " FROM Alarm_Event"
            MySQL = MySQL & " Where RelNo=" & RelNo
            MySQL = MySQL & " And GasNo=" & GasDatas(GasNo).GasNo
            MySQL = MySQL & " And Dates=#" & Format(GasDatas(GasNo).Dates, LocaleDateFormat) & "#"
            MySQL = MySQL & " And Alarm_Type = " & GasDatas(GasNo).Events & ";"

            objValue = logOleDB.SelectSqlScalar(MySQL)

            ' With Option Strict Off, the Object returned by the scalar query can be compared with
            ' 0 directly. Any count above zero skips the event.
            If objValue = 0 Then
                ' The key is queried again for every event, so each insert sees the row added just
                ' before it, for example giving 7 and then 8.
                MySQL = "SELECT MAX(SEQNO)+1"
                MySQL = MySQL & " FROM Alarm_Event"

                objValue = logOleDB.SelectSqlScalar(MySQL)

                If objValue Is DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = CLng(objValue)
                End If

                MySQL = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                MySQL = MySQL & SeqNo & ","
                MySQL = MySQL & RelNo & ","
                MySQL = MySQL & GasDatas(GasNo).GasNo & ","
                '2012_2_16 데이터베이스 용량 수정 Body의 경우 Gasnone 대신 Body로 보이게

                If GasDatas(GasNo).GasNo = 15 Then
                    MySQL = MySQL & "'Body',"
                Else
                    ' For any other gas number, the value is used directly as an index into
                    ' GasLists. GasNameAndUnitStr combines that entry's name, units, full scale
                    ' and points into the single GasName text.
                    MySQL = MySQL & "'" & SqlText(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(GasNo).GasNo).Names, GasLists(GasDatas(GasNo).GasNo).Units, GasLists(GasDatas(GasNo).GasNo).FullScale, GasLists(GasDatas(GasNo).GasNo).Points)) & "',"
                End If
                ' The event code from the device goes into the Alarm_Type column.
                MySQL = MySQL & GasDatas(GasNo).Events & ","
                MySQL = MySQL & "#" & Format(GasDatas(GasNo).Dates, LocaleDateFormat) & "#)"


                logOleDB.ExecuteSql(MySQL)
            End If
        Next

    End Sub


#End Region

#Region "Trouble Event"

    ''' <summary>
    ''' Imports every trouble-event record from the dump file at fpath into logOleDB. It returns 0
    ''' after a commit, and -9 if any exception was logged and the transaction rolled back.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        Dim mFHdl As Integer
        Dim FileLoc As Long
        Dim tmpArr() As Byte
        Dim tmp_LastPs As Long

        Try
            '-------------------------------------------------------------------------------
            'Read Log file and insert data
            '-------------------------------------------------------------------------------
            logOleDB.Begin()

            ' The handle from FreeFile is closed in Finally, on both the success path and the
            ' error path.
            mFHdl = FreeFile()

            FileOpen(mFHdl, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Reads two bytes at EventTroubleSectorEp to choose tmp_LastPs: the sector start when
            ' both bytes are 0xFF, the end position otherwise.
            tmpArr = getFlashDump(mFHdl, EventTroubleSectorEp, 2)

            If tmpArr(0) = &HFFUS And tmpArr(1) = &HFFUS Then
                tmp_LastPs = EventTroubleSectorSp
            Else
                tmp_LastPs = EventTroubleSectorEp
            End If

            ' Steps through the dump one LG_TROUBLE_EVENT_SZ record at a time, starting at
            ' EventTroubleSectorSp. The loop stops at the last byte of the
            ' EventTroubleSectorSz-long block that begins at EventTroubleSectorEp.
            For FileLoc = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ
                tmpArr = getFlashDump(mFHdl, FileLoc, LG_TROUBLE_EVENT_SZ)
                ' Only records that start with two 0xEE bytes are parsed, and every other record
                ' is passed over.
                If tmpArr(0) = &HEEUS And tmpArr(1) = &HEEUS Then
                    Dim readerSize As Long
                    ' Bytes 2 and 3 form a big-endian 16-bit size, so 0x01 followed by 0x20 gives
                    ' 256 + 32 = 288.
                    readerSize = CLng(tmpArr(2)) * 256S + CLng(tmpArr(3))
                    ' Both buffers are cleared so that values left over from the previous record
                    ' cannot leak into this one.
                    ClearHeaderBuffer()
                    ClearEventBuffer()

                    Dim idx As Integer = 0
                    ' System Header 처리 함수
                    SetHeader(tmpArr, idx, logOleDB, 2)
                    ' The header is parsed from idx, then idx moves past the two size bytes before
                    ' SetEventData reads the events.
                    idx += 2            ' Size(2k) 체크
                    SetEventData(tmpArr, idx, logOleDB)
                    ' Save가 Skip되지 않았으면 
                    If mDataCount > 0 Then
                        ' Setting mDataCount back to zero right after the insert keeps the same
                        ' events from being written again by the next record or by the check after
                        ' the loop.
                        InsertTroubleEvent(logOleDB)
                        mDataCount = 0
                    End If
                End If
            Next
            ' Save가 Skip되지 않았으면 
            If mDataCount > 0 Then
                ' Writes any events that are still counted after the last record has been scanned.
                InsertTroubleEvent(logOleDB)
                mDataCount = 0
            End If

            ' This commit pairs with the Begin above, so all records from the file are stored
            ' together.
            logOleDB.CommitSubTrans()

            Return 0

        Catch ex As Exception
            ' The message and stack trace are written in RELEASE log mode before the rollback
            ' discards everything inserted from this file.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9

        Finally
            FileClose(mFHdl)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as InsertAlarmEvent, but the header is named 'Trouble Events' with Types
    ''' 6, and the rows go to Trouble_Event. It is called once for each parsed record, with the
    ''' buffers filled by SetHeader and SetEventData.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer

        Dim SeqNo As Long
        Dim MySQL As String
        Dim Parent_MySQL As String
        Dim objValue As Object
        Dim RelNo As Long
        Dim GasNo As Long

        '-----------------------------------------------------------------------------------
        'Header에 대한 Information을 Insert
        '-----------------------------------------------------------------------------------
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        ' A negative value from CheckDuplicate for the trouble kind leads to a new header.
        ' Otherwise the existing header number is reused, so repeated records from one dump can
        ' share a single Log_Head row.
        If RelNo < 0 Then
            Parent_MySQL = "SELECT MAX(SEQNO)+1"
            Parent_MySQL = Parent_MySQL & " FROM Log_Head"

            objValue = logOleDB.SelectSqlScalar(Parent_MySQL)

            ' DBNull here means Log_Head has no rows yet, and numbering starts at 1.
            If objValue Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(objValue)
            End If

            ' This column list must stay identical to the one in InsertAlarmEvent, since both
            ' write the same Log_Head layout.
            Parent_MySQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H,"
            Parent_MySQL = Parent_MySQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Parent_MySQL = Parent_MySQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,Gas1Third,"
            Parent_MySQL = Parent_MySQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Parent_MySQL = Parent_MySQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,Gas2Third,"
            Parent_MySQL = Parent_MySQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Parent_MySQL = Parent_MySQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,Gas3Third,"
            Parent_MySQL = Parent_MySQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Parent_MySQL = Parent_MySQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,Gas4Third,"
            Parent_MySQL = Parent_MySQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Parent_MySQL = Parent_MySQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Parent_MySQL = Parent_MySQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,Gas5Third,"
            Parent_MySQL = Parent_MySQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            Parent_MySQL = Parent_MySQL & ") Values ("
            Parent_MySQL = Parent_MySQL & RelNo & ","
            Parent_MySQL = Parent_MySQL & "'Trouble Events',"
            Parent_MySQL = Parent_MySQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Parent_MySQL = Parent_MySQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Parent_MySQL = Parent_MySQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Parent_MySQL = Parent_MySQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Parent_MySQL = Parent_MySQL & "'" & SqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            ' Types 6 marks this header as a trouble-event header, while alarm events use 5.
            Parent_MySQL = Parent_MySQL & 6 & ","                       '장비 번호
            Parent_MySQL = Parent_MySQL & "'" & SqlText(Model) & "',"
            Parent_MySQL = Parent_MySQL & "'" & SqlText(RomNumber.Read) & "',"  '센서 번호

            Parent_MySQL = Parent_MySQL & GasBase.Interval & ","
            Parent_MySQL = Parent_MySQL & GasBase.Sampling & ","
            Parent_MySQL = Parent_MySQL & "'-----',"
            Parent_MySQL = Parent_MySQL & GasBase.Dcount & ","
            Parent_MySQL = Parent_MySQL & GasBase.LunchBreak & ","
            Parent_MySQL = Parent_MySQL & GasBase.LEL_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.LEL_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.ppm_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.ppm_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.vol_lo & ","
            Parent_MySQL = Parent_MySQL & GasBase.vol_hi & ","
            Parent_MySQL = Parent_MySQL & GasBase.A1H & ","
            ' Uses the same per-sensor layout as the alarm header: 21 values per sensor, with a
            ' comma between sensors and ");" after the last one.
            For i = 0 To SensorCount - 1
                Parent_MySQL = Parent_MySQL & "'" & SqlText(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "','"
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).FullScale) & "','" & SqlText(GasLists(i).Digit) & "',"
                Parent_MySQL = Parent_MySQL & IIf(GasLists(i).Enabled = True, "True", "False") & ","
                Parent_MySQL = Parent_MySQL & GasLists(i).Points & ",'" & SqlText(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "','"
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).Max) & "','" & SqlText(GasLists(i).Avr) & "','" & SqlText(GasLists(i).Min) & "',"
                Parent_MySQL = Parent_MySQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                Parent_MySQL = Parent_MySQL & SqlText(GasLists(i).Warning) & "','" & SqlText(GasLists(i).Alarm) & "','" & SqlText(GasLists(i).Stel) & "','" & SqlText(GasLists(i).Twa) & "'," & GasLists(i).Ratio & ",'" & SqlText(GasLists(i).AlarmH) & "',"
                Parent_MySQL = Parent_MySQL & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & SqlText(GasLists(i).IR_Hi_Unit) & "'"
                Parent_MySQL = Parent_MySQL & IIf(i = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(Parent_MySQL)
        End If

        '-----------------------------------------------------------------------------------
        'Data에 대한 Information을 Insert
        '-----------------------------------------------------------------------------------
        For GasNo = 0 To mDataCount - 1
            ' The same four-field match as for alarms, run against Trouble_Event, keeps a
            ' re-imported dump from adding duplicate rows.
            MySQL = "SELECT count(*)"
            MySQL = MySQL & " FROM Trouble_Event"
            MySQL = MySQL & " Where RelNo=" & RelNo
            MySQL = MySQL & " And GasNo=" & GasDatas(GasNo).GasNo
            MySQL = MySQL & " And Dates=#" & Format(GasDatas(GasNo).Dates, LocaleDateFormat) & "#"
            MySQL = MySQL & " And Alarm_Type = " & GasDatas(GasNo).Events & ";"

            objValue = logOleDB.SelectSqlScalar(MySQL)

            ' A count of zero means no matching row exists yet, so the event is inserted.
            If objValue = 0 Then
                ' The key comes from Trouble_Event's own maximum and is independent of the
                ' Log_Head and Alarm_Event numbering.
                MySQL = "SELECT MAX(SEQNO)+1"
                MySQL = MySQL & " FROM Trouble_Event"

                objValue = logOleDB.SelectSqlScalar(MySQL)

                If objValue Is DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = CLng(objValue)
                End If

                MySQL = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                MySQL = MySQL & SeqNo & ","
                MySQL = MySQL & RelNo & ","
                MySQL = MySQL & GasDatas(GasNo).GasNo & ","

                ' Gas number 15 is stored as 'Body'. Any other number must be a valid index into
                ' GasLists for the name lookup below.
                If GasDatas(GasNo).GasNo = 15 Then
                    MySQL = MySQL & "'Body',"
                Else
                    MySQL = MySQL & "'" & SqlText(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(GasNo).GasNo).Names, GasLists(GasDatas(GasNo).GasNo).Units, GasLists(GasDatas(GasNo).GasNo).FullScale, GasLists(GasDatas(GasNo).GasNo).Points)) & "',"
                End If
                MySQL = MySQL & GasDatas(GasNo).Events & ","
                MySQL = MySQL & "#" & Format(GasDatas(GasNo).Dates, LocaleDateFormat) & "#)"


                ' Each event row is executed on its own, inside the transaction opened by
                ' TroubleEventFileRead when the call comes from there.
                logOleDB.ExecuteSql(MySQL)
            End If
        Next

    End Sub


#End Region

#End Region

End Class
