' Reads trouble-event and power on/off logs from a binary flash dump file into the log database.
' Each reader opens a transaction, scans fixed-size records across its sector range, and parses
' them into the shared GasBase, GasLists and GasDatas buffers, with mDataCount as the fill count.
' It then passes the buffers to an insert routine and commits. Any exception is logged, rolled
' back and reported as -9. Trouble events are stored under a Log_Head row that is either found by
' CheckDuplicate or newly inserted, and repeated event rows are skipped by a count query.
Imports DockingE2.General
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseDevice
Imports System.Math
Partial Public Class EAGLE2
    Inherits BaseDevice


    ''' <summary>
    ''' Returns 0 on success or -9 after any exception; the file handle is closed in Finally on both
    ''' paths.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim ngf As Integer
        Dim cur_addr As Long
        Dim rData() As Byte
        Dim last_log As Long
        Dim log_size As Long

        Try
            ' Begin opens the transaction that CommitSubTrans closes on success, or that
            ' RollbackSubTrans in the Catch closes on failure.
            logOleDB.Begin()
            ngf = FreeFile()
            FileOpen(ngf, fpath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)

            ' Probes the first two bytes at the sector end address; if both are 0xFF, last_log
            ' becomes the sector start, otherwise it is the sector end.
            rData = getFlashDump(ngf, EventTroubleSectorEp, 2)
            If (rData(0) = &HFF And rData(1) = &HFF) Then
                last_log = EventTroubleSectorSp
            Else
                last_log = EventTroubleSectorEp
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()

            ' Reads one LG_TROUBLE_EVENT_SZ record per pass, from the start address through the
            ' last byte of the end sector, so the end sector is scanned in full.
            For cur_addr = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ
                rData = getFlashDump(ngf, cur_addr, LG_TROUBLE_EVENT_SZ)
                ' Only records tagged 0xEE 0xEE are parsed, and the buffers are cleared first so
                ' each record's header and events stand alone.
                If (rData(0) = &HEE And rData(1) = &HEE) Then
                    ' Big-endian length from bytes 2 and 3, for example 0x01 0x20 gives 1*256+32 =
                    ' 288.
                    log_size = rData(2) * 256 + rData(3)
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    Dim ip As Integer = 0
                    SetHeader(rData, ip, logOleDB, 2)

                    ' Skips two more bytes after the header; events are then read until a 0xFF
                    ' byte, so SetEventData must advance ip on each call or this loop never ends.
                    ip = ip + 2

                    Do Until rData(ip) = &HFF
                        SetEventData(rData, ip, logOleDB)
                    Loop
                End If
                ' Runs after every record while mDataCount is positive, not only after tagged
                ' ones; the per-event count check in InsertTroubleEvent keeps an event already
                ' stored from being inserted again.
                If mDataCount > 0 Then InsertTroubleEvent(logOleDB)
            Next
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(ngf)
        End Try
    End Function
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim Sql As String
        Dim Max_ As Object
        Dim RelNo As Long
        Dim RelSeqno As Long

        ' A negative result means no matching header row exists, so a new one is created;
        ' otherwise the events attach to the returned RelNo.
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        If RelNo < 0 Then
            ' The next key is MAX+1, for example 41 gives RelNo 42; on an empty table MAX is NULL,
            ' which arrives as DBNull, so numbering starts at 1.
            Sql = "SELECT MAX(SEQNO)+1"
            Sql = Sql & " FROM Log_Head"
            Max_ = logOleDB.SelectSqlScalar(Sql)
            If Max_ Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(Max_)
            End If

            ' The column order here must match the values appended below; each gas adds 20 values
            ' in the same order as its 20 columns, from Name to IRHiUnit.
            Sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Sql = Sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Sql = Sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Sql = Sql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Sql = Sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Sql = Sql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            Sql = Sql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Sql = Sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Sql = Sql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            Sql = Sql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Sql = Sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Sql = Sql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            Sql = Sql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Sql = Sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Sql = Sql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            Sql = Sql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
            Sql = Sql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            Sql = Sql & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            Sql = Sql & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
            Sql = Sql & ") Values ("
            Sql = Sql & RelNo & ","
            ' Trouble headers always get this fixed name, their header type as Types, and '-----'
            ' as FolderID.
            Sql = Sql & "'Trouble Events',"
            Sql = Sql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Sql = Sql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Sql = Sql & "'" & SqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            Sql = Sql & HeaderTypeEnums.enumHeadTrouble & ","
            Sql = Sql & "'" & SqlText(Model) & "',"
            Sql = Sql & RomNumber.Read & ","
            Sql = Sql & GasBase.Interval & ","
            Sql = Sql & GasBase.Sampling & ","
            Sql = Sql & "'-----',"
            Sql = Sql & GasBase.Dcount & ","
            Sql = Sql & GasBase.LunchBreak & ","
            Sql = Sql & GasBase.LEL_lo & ","
            Sql = Sql & GasBase.LEL_hi & ","
            Sql = Sql & GasBase.ppm_lo & ","
            Sql = Sql & GasBase.ppm_hi & ","
            Sql = Sql & GasBase.vol_lo & ","
            Sql = Sql & GasBase.vol_hi & ","

            For ii As Integer = 0 To 5
                ' Empty names and units are written as a single space rather than an empty string.
                Sql = Sql & "'" & SqlText(IIf(Len(GasLists(ii).Names) > 0, GasLists(ii).Names, " ")) & "',"
                Sql = Sql & GasLists(ii).FullScale & ","
                Sql = Sql & GasLists(ii).Digit & ","
                Sql = Sql & IIf(GasLists(ii).Enabled, "True", "False") & ","
                Sql = Sql & GasLists(ii).Points & ",'" & SqlText(IIf(Len(GasLists(ii).Units) > 0, GasLists(ii).Units, " ")) & "',"

                Sql = Sql & GasLists(ii).Max & ","
                Sql = Sql & GasLists(ii).Avr & ","
                Sql = Sql & GasLists(ii).Min & ","
                Sql = Sql & "#" & Format(GasLists(ii).MaxDate, LocaleDateFormat) & "#,"
                Sql = Sql & "#" & Format(GasLists(ii).MinDate, LocaleDateFormat) & "#,"
                Sql = Sql & GasLists(ii).Warning & ","
                Sql = Sql & GasLists(ii).Alarm & ","
                Sql = Sql & GasLists(ii).Stel & ","
                Sql = Sql & GasLists(ii).Twa & ","
                Sql = Sql & GasLists(ii).Ratio & ","

                Sql = Sql & GasLists(ii).IR_Hi_FullScale & ","
                Sql = Sql & GasLists(ii).IR_Hi_Chg & ","
                Sql = Sql & GasLists(ii).IR_Hi_Point & ",'" & SqlText(GasLists(ii).IR_Hi_Unit) & "'"
                ' Only the sixth gas (ii = 5) closes the VALUES list; every earlier gas ends with
                ' a comma.
                Sql = Sql & IIf(ii = 5, ");", ",")
            Next
            logOleDB.ExecuteSql(Sql)
        End If

        ' Inserts each buffered event only when no row with the same RelNo, GasNo, Dates and
        ' Alarm_Type exists yet.
        For ii As Integer = 0 To mDataCount - 1
            Sql = "SELECT count(*)"
            Sql = Sql & " FROM Trouble_Event"
            Sql = Sql & " Where RelNo=" & RelNo
            Sql = Sql & " And GasNo=" & GasDatas(ii).GasNo
            Sql = Sql & " And Dates=#" & Format(GasDatas(ii).Dates, LocaleDateFormat) & "#"
            Sql = Sql & " And Alarm_Type = " & GasDatas(ii).Events & ";"

            Max_ = logOleDB.SelectSqlScalar(Sql)
            If Max_ = 0 Then
                ' Trouble_Event keys follow the same MAX+1 rule as Log_Head, starting at 1 when
                ' the table is empty.
                Sql = "SELECT MAX(SEQNO)+1"
                Sql = Sql & " FROM Trouble_Event"
                Max_ = logOleDB.SelectSqlScalar(Sql)
                If Max_ Is DBNull.Value Then
                    RelSeqno = 1
                Else
                    RelSeqno = CLng(Max_)
                End If

                Sql = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                Sql = Sql & RelSeqno & ","
                Sql = Sql & RelNo & ","
                Sql = Sql & GasDatas(ii).GasNo & ","
                ' GasNo 15 is labelled 'Body' with no GasLists lookup; any other GasNo indexes
                ' GasLists directly, so it must be a valid index there.
                If (GasDatas(ii).GasNo = 15) Then
                    Sql = Sql & "'Body',"
                Else
                    Sql = Sql & "'" & SqlText(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(ii).GasNo).Names, GasLists(GasDatas(ii).GasNo).Units, GasLists(GasDatas(ii).GasNo).FullScale, GasLists(GasDatas(ii).GasNo).Points)) & "',"
                End If
                Sql = Sql & GasDatas(ii).Events & ","
                Sql = Sql & "#" & Format(GasDatas(ii).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(Sql)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Doubles each single quote so text can sit inside a SQL literal, for example O'Neil becomes
    ''' O''Neil; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        Return CStr(value).Replace("'", "''")
    End Function

    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim ngf As Integer
        Dim cur_addr As Long
        Dim rData() As Byte
        Dim last_log As Long
        Dim log_size As Long

        Try
            logOleDB.Begin()
            ngf = FreeFile()
            FileOpen(ngf, fpath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)

            ' Same end-of-sector probe as in the trouble reader, applied to the power sectors.
            rData = getFlashDump(ngf, PowerSectorEp, 2)
            If (rData(0) = &HFF And rData(1) = &HFF) Then
                last_log = PowerSectorSp
            Else
                last_log = PowerSectorEp
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()

            ' The station and user selections are 1-based, so User = 1 picks List(0); a value of 0
            ' gives index -1, which throws and is caught, returning -9.
            GasBase.UserID = UserID.Read.List(Station_User.Read.User - 1)
            GasBase.StationID = StationID.Read.List(Station_User.Read.Station - 1)
            GasBase.SerialNo = SerialNumber.Read

            For cur_addr = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                rData = getFlashDump(ngf, cur_addr, LG_POWER_SZ)
                ' Every record not starting with 0xFF 0xFF is appended to one shared buffer, and
                ' all of them are inserted together once after the scan.
                If Not (rData(0) = &HFF And rData(1) = &HFF) Then
                    log_size = rData(0) * 256 + rData(1)
                    SetPowerData(rData)
                End If
            Next
            If mDataCount > 0 Then InsertPowerEvent(logOleDB)
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(ngf)
        End Try
    End Function
    ''' <summary>
    ''' Appends at index mDataCount with no capacity check, so GasDatas must have room. GasNo is
    ''' taken big-endian from bytes 0 and 1 (0x00 0x0F gives 15), the date is read by logDate
    ''' starting at byte 2, and Events is True only when byte 8 equals 1. Always returns True.
    ''' </summary>
    Public Function SetPowerData(ByVal vData As Byte()) As Boolean
        With GasDatas(mDataCount)
            .GasNo = CInt(vData(0) * 256 + vData(1))
            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = &H1, True, False)          'Power
        End With
        mDataCount = mDataCount + 1

        Return True
    End Function
End Class
