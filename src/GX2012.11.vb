' Reads trouble-event records from a binary flash dump and stores alarm and trouble events in an
' OLE DB log database. TroubleEventFileRead walks the dump in fixed-size records inside one
' transaction. It fills the shared header and event buffers through SetHeader and SetEventData,
' then hands each parsed batch to InsertTroubleEvent. InsertAlarmEvent and InsertTroubleEvent
' share one pattern: reuse or create a Log_Head row, then add one event row for each buffered
' entry not already stored. Both read GasBase, GasLists, GasDatas and mDataCount, so these must be
' filled before either is called.
Partial Public Class GX2012
    Inherits BaseDevice


#Region "Alarm Event"

    ''' <summary>
    ''' Writes the buffered events to Alarm_Event under a Log_Head row whose Names is 'Alarm Events'
    ''' and Types is 5, creating that header first when CheckDuplicate finds no match.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As General.OleDbCon)
        Dim ii As Integer
        Dim ds_No As Long
        ' A non-negative result is an existing header number and is used directly as RelNo. A
        ' negative result means a new header must be inserted below.
        Dim rel_No As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        Dim sSql As String
        Dim sScl As Object
        Dim Seq As String
        Dim cnt As Object
        Dim Jj As Long

        ' The new header number is one past the largest SeqNo. For example, a maximum of 41 gives
        ' 42, and an empty table makes MAX return NULL, which becomes 1.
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
            ' The column order here must match the order in which the values are appended below,
            ' group by group.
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
            Seq = Seq & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Seq = Seq & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Seq = Seq & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            Seq = Seq & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            Seq = Seq & ") Values ("
            ' rel_No becomes the SeqNo of the new header and also the RelNo of every event row
            ' inserted afterwards.
            Seq = Seq & rel_No & ","
            Seq = Seq & "'Alarm Events',"
            ' Dates are written as #...# literals in LocaleDateFormat, so the database must read
            ' that format as a date.
            Seq = Seq & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Seq = Seq & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            ' UserID and StationID go through ChkNullsQuotes with a length argument of 16, while
            ' SerialNo gets a limit of 20 and has its quotes doubled here.
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Seq = Seq & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types 5 marks this header as an alarm-event header, whereas InsertTroubleEvent
            ' writes 6.
            Seq = Seq & 5 & ","
            ' The Model text depends on m_Customize: a value of 1 selects the alternate model
            ' name.
            If m_Customize.Read = 1 Then
                Seq = Seq & "'Gas Tracer',"
            Else
                Seq = Seq & "'GX-2012',"
            End If
            Seq = Seq & RomNumber.Read & ","
            Seq = Seq & GasBase.Interval & ","
            Seq = Seq & GasBase.Sampling & ","
            ' FolderID is always stored as the dash placeholder.
            Seq = Seq & "'-----',"
            Seq = Seq & GasBase.Dcount & ","
            Seq = Seq & GasBase.LunchBreak & ","
            Seq = Seq & GasBase.LEL_lo & ","
            Seq = Seq & GasBase.LEL_hi & ","
            Seq = Seq & GasBase.ppm_lo & ","
            Seq = Seq & GasBase.ppm_hi & ","
            Seq = Seq & GasBase.vol_lo & ","
            Seq = Seq & GasBase.vol_hi & ","

            ' The column list names exactly five gas groups, so SensorCount must be 5 for the
            ' value count to match the column count.
            For ii = 0 To SensorCount - 1
                ' An empty gas name or unit is stored as a single space instead of an empty
                ' string, and any quotes in it are doubled.
                Seq = Seq & "'" & IIf(Len(GasLists(ii).Names) > 0, Replace(GasLists(ii).Names, "'", "''"), " ") & "','" & GasLists(ii).FullScale & "','" & GasLists(ii).Digit & "'," & IIf(GasLists(ii).Enabled, "True", "False") & ","
                Seq = Seq & GasLists(ii).Points & ",'" & IIf(Len(GasLists(ii).Units) > 0, Replace(GasLists(ii).Units, "'", "''"), " ") & "',"
                Seq = Seq & "'" & GasLists(ii).Max & "','" & GasLists(ii).Avr & "','" & GasLists(ii).Min & "',"
                Seq = Seq & "#" & Format(GasLists(ii).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(ii).MinDate, LocaleDateFormat) & "#,'"
                Seq = Seq & GasLists(ii).Warning & "','" & GasLists(ii).Alarm & "','" & GasLists(ii).Stel & "','" & GasLists(ii).Twa & "'," & GasLists(ii).Ratio & ","
                Seq = Seq & GasLists(ii).IR_Hi_FullScale & "," & GasLists(ii).IR_Hi_Chg & "," & GasLists(ii).IR_Hi_Point & ",'" & Replace(GasLists(ii).IR_Hi_Unit, "'", "''") & "'"
                ' Only the last sensor closes the statement with ");". Every earlier sensor ends
                ' with a comma so the next group follows.
                Seq = Seq & IIf(ii = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(Seq)
        End If

        ' Each buffered event is inserted only if no row with the same RelNo, GasNo, Dates and
        ' Alarm_Type exists, so reading the same data again adds no duplicates.
        For Jj = 0 To (mDataCount - 1)

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Alarm_Event"
            sSql = sSql & " Where RelNo=" & rel_No
            sSql = sSql & " And GasNo=" & GasDatas(Jj).GasNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#"
            sSql = sSql & " And Alarm_Type = " & GasDatas(Jj).Events & ";"
            cnt = logOleDB.SelectSqlScalar(sSql)
            If cnt = 0 Then

                ' The next SeqNo is read again before every insert, so consecutive new events get
                ' increasing numbers, for example 7 and then 8.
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
                ' GasName is built from the sensor at index GasNo in GasLists, so every event's
                ' GasNo must be a valid sensor index.
                Seq = Seq & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(Jj).GasNo).Names, GasLists(GasDatas(Jj).GasNo).Units, GasLists(GasDatas(Jj).GasNo).FullScale, GasLists(GasDatas(Jj).GasNo).Points), "'", "''") & "',"
                Seq = Seq & GasDatas(Jj).Events & ","
                Seq = Seq & "#" & Format(GasDatas(Jj).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(Seq)

            End If
        Next
    End Sub


#End Region

#Region "Trouble Event"

    ''' <summary>
    ''' Returns 0 when the whole dump was parsed and committed. On any exception it logs the error,
    ''' rolls back and returns -9.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer

        Dim fnum As Integer
        Dim dump() As Byte
        Dim ep As Long
        Dim ptr As Integer
        Dim addr As Long

        Try
            Dim i As Long
            ' All inserts for this file share one transaction, which is committed only after every
            ' record has been processed.
            logOleDB.Begin()
            ClearEventBuffer() ' events of the previous reader belong to no header here

            fnum = FreeFile()
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)

            ' If the first two bytes at the end-sector address are both 0xFF, ep is set to the
            ' start sector; otherwise it is set to that end-sector address.
            dump = getFlashDump(fnum, EventTroubleSectorEp, 2)
            If dump(0) = &HFF And dump(1) = &HFF Then
                ep = EventTroubleSectorSp
            Else
                ep = EventTroubleSectorEp
            End If

            ' Walks every record slot from the start sector through the last byte of the end
            ' sector, in steps of one trouble-event record.
            For addr = EventTroubleSectorSp To (EventTroubleSectorEp + EventTroubleSectorSz - 1) Step LG_TROUBLE_EVENT_SZ
                dump = getFlashDump(fnum, addr, LG_TROUBLE_EVENT_SZ)
                ' A slot is parsed only when it begins with the 0xEE 0xEE marker. Any other slot
                ' is skipped.
                If (dump(0) = &HEE And dump(1) = &HEE) Then
                    ' The record number is big-endian in bytes 2 and 3. For example, 0x01 and 0x02
                    ' give 1*256+2 = 258.
                    i = (CLng(dump(2)) * 256 + CLng(dump(3)))

                    ' Both buffers are cleared for each record, so every record's header and
                    ' events are inserted on their own.
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    ptr = 0
                    SetHeader(dump, ptr, logOleDB, 2)
                    ' ptr moves two bytes further after SetHeader, skipping past the record marker
                    ' bytes.
                    ptr = ptr + 2

                    ' The loop stops only at a 0xFF byte at ptr, so each SetEventData call must
                    ' move ptr forward or the loop never ends.
                    Do
                        If (dump(ptr) = &HFF) Then Exit Do
                        SetEventData(dump, ptr, logOleDB)
                    Loop
                End If

                ' The insert is made only when events are buffered, so no empty header row is
                ' created.
                If mDataCount > 0 Then
                    Call InsertTroubleEvent(logOleDB)
                End If

            Next


            logOleDB.CommitSubTrans()
            Return 0                    '2010.02.10

        Catch ex As Exception
            ' Both the exception message and the stack trace go to the application log before the
            ' rollback.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' The file is closed on both the success path and the failure path.
            FileClose(fnum)
        End Try

    End Function

    ''' <summary>
    ''' Works like InsertAlarmEvent but writes to Trouble_Event, under a header named 'Trouble
    ''' Events' with Types 6. It also stores GasNo 15 as the body instead of as a sensor.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As General.OleDbCon)
        Dim ii As Integer
        Dim ds_No As Long
        ' A negative result means no matching trouble header exists yet, so one is inserted below.
        ' Otherwise the returned number is used as RelNo.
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
            ' An empty Log_Head makes MAX(SEQNO)+1 return NULL, so the first header gets number 1.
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
            Seq = Seq & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Seq = Seq & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Seq = Seq & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            Seq = Seq & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            Seq = Seq & ") Values ("
            Seq = Seq & rel_No & ","
            Seq = Seq & "'Trouble Events',"
            Seq = Seq & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Seq = Seq & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Seq = Seq & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Seq = Seq & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types 6 separates trouble headers from alarm headers, which use 5.
            Seq = Seq & 6 & ","
            If m_Customize.Read = 1 Then
                Seq = Seq & "'Gas Tracer',"
            Else
                Seq = Seq & "'GX-2012',"
            End If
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

            ' As in the alarm header, this must produce five gas groups to match the five groups
            ' in the column list.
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

        ' The duplicate check covers RelNo, GasNo, Dates and Alarm_Type, so a re-read record
        ' inserts only the events that are new.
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

                ' An empty Trouble_Event table makes MAX return NULL, and the first row gets SeqNo
                ' 1.
                If sScl Is DBNull.Value Then
                    ds_No = 1
                Else
                    ds_No = sScl
                End If
                Seq = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                Seq = Seq & ds_No & ","
                Seq = Seq & rel_No & ","
                Seq = Seq & GasDatas(Jj).GasNo & ","
                ' GasNo 15 stands for the body, not a sensor, so it is stored as 'Body' and is
                ' never used as an index into GasLists.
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


#End Region

End Class
