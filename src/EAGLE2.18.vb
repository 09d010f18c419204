' Reads calibration history from a binary flash dump file and writes power events into an OLE DB
' log database, all within the EAGLE2 device class. InsertPowerEvent finds or creates a power-type
' Log_Head row, then adds one Power_Event row for each buffered record whose date is not yet
' stored under that header. CalibrationHistoryFileRead walks the calibration sectors page by page,
' parses each page header, and passes each gas entry to SetCalData, which fills GasDataHist and
' mDates at index mCount. Whenever a new header date appears, the history gathered so far is
' flushed through InsertCalHist and the buffers are cleared. These methods share GasBase,
' GasLists, GasDataHist, mDates and mCount.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports DockingE2.mdlCalibrationStation

Partial Public Class EAGLE2
    Inherits BaseDevice

    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim sb As String
        Dim scalar As Object
        Dim sql As String
        Dim i As Integer
        Dim relno As Long
        Dim seqno As Long
        Dim logcnt As Long

        ' A negative result sends control to the insert branch, which creates a new header;
        ' otherwise the existing header only has its Last timestamp refreshed.
        relno = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If relno < 0 Then
            ' The new key is one past the largest SeqNo, so a table whose maximum is 41 gives 42;
            ' an empty table makes MAX return DBNull, and the first row gets 1.
            sql = "SELECT MAX(SEQNO)+1"
            sql = sql & " FROM Log_Head"
            scalar = logOleDB.SelectSqlScalar(sql)

            If scalar Is DBNull.Value Then
                relno = 1
            Else
                relno = CLng(scalar)
            End If

            ' The column list and the values below must stay in the same order: 21 fixed columns,
            ' then 20 columns for each of Gas1 to Gas6.
            sb = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sb = sb & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sb = sb & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sb = sb & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sb = sb & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sb = sb & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sb = sb & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sb = sb & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sb = sb & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sb = sb & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sb = sb & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sb = sb & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sb = sb & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sb = sb & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sb = sb & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sb = sb & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
            sb = sb & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            sb = sb & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            sb = sb & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"

            sb = sb & ") Values ("

            sb = sb & relno & ","

            sb = sb & "'Power Events',"
            ' Both Dates and Last get the current time, written as #-delimited date literals in
            ' LocaleDateFormat.
            sb = sb & "#" & Format(Now, LocaleDateFormat) & "#,"
            sb = sb & "#" & Format(Now, LocaleDateFormat) & "#,"

            sb = sb & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sb = sb & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sb = sb & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            sb = sb & MachineTypeEnums.enumBioCALEPower & ","
            sb = sb & "'" & Replace(Model, "'", "''") & "',"
            sb = sb & RomNumber.Read & ","
            sb = sb & "0," 'gasbase.interval
            sb = sb & "0," 'gasbase.cycle
            sb = sb & "'-----'," 'non using folder
            ' These eight zeros fill Dcount, LunchBreak and the six LEL, ppm and vol range
            ' columns.
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"
            sb = sb & "0,"

            ' Each pass writes twenty values in the same order as one GasN column group. An empty
            ' name or unit is written as a single space, and the sixth gas closes the list with
            ' ");" instead of a comma.
            For i = 0 To 5
                sb = sb & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                sb = sb & GasLists(i).FullScale & ","
                sb = sb & GasLists(i).Digit & ","
                sb = sb & IIf(GasLists(i).Enabled, "True", "False") & ","
                sb = sb & GasLists(i).Points & ",'"
                sb = sb & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"

                sb = sb & GasLists(i).Max & ","
                sb = sb & GasLists(i).Avr & ","
                sb = sb & GasLists(i).Min & ","
                sb = sb & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                sb = sb & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"
                sb = sb & GasLists(i).Warning & ","
                sb = sb & GasLists(i).Alarm & ","
                sb = sb & GasLists(i).Stel & ","
                sb = sb & GasLists(i).Twa & ","
                sb = sb & GasLists(i).Ratio & ","

                sb = sb & GasLists(i).IR_Hi_FullScale & ","
                sb = sb & GasLists(i).IR_Hi_Chg & ","
                sb = sb & GasLists(i).IR_Hi_Point & ",'"
                sb = sb & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                sb = sb & IIf(i = 5, ");", ",")
            Next
        Else
            sb = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & relno
        End If

        logOleDB.ExecuteSql(sb)

        ' A record is skipped if a row with the same RelNo and Dates already exists, so reading
        ' the same device again does not duplicate its events. GasNo goes into the LogCnt column
        ' and Events into Power_Type.
        For logcnt = 0 To mDataCount - 1
            sql = "SELECT count(*)"
            sql = sql & " FROM Power_Event"
            sql = sql & " Where RelNo=" & relno
            sql = sql & " And Dates=#" & Format(GasDatas(logcnt).Dates, LocaleDateFormat) & "# ;"

            scalar = logOleDB.SelectSqlScalar(sql)


            If scalar = 0 Then
                ' Uses the same MAX+1 key scheme as the header, with 1 for an empty table.
                sql = "SELECT MAX(SEQNO)+1"
                sql = sql & " FROM Power_Event"
                scalar = logOleDB.SelectSqlScalar(sql)

                If scalar Is DBNull.Value Then
                    seqno = 1
                Else
                    seqno = CLng(scalar)
                End If

                sql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                sql = sql & seqno & ","
                sql = sql & relno & ","
                sql = sql & GasDatas(logcnt).GasNo & ","
                sql = sql & "#" & Format(GasDatas(logcnt).Dates, LocaleDateFormat) & "#,"
                sql = sql & GasDatas(logcnt).Events & ");"

                logOleDB.ExecuteSql(sql)
            End If
        Next
    End Sub

    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        ' The station and user selections are one-based, while the lists are zero-based, so a
        ' selection of 1 reads List(0).
        GasBase.StationID = StationID.Read.List(Station_User.Read.Station - 1)
        GasBase.UserID = UserID.Read.List(Station_User.Read.User - 1)
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        ' The history buffer restarts with a single slot that holds the given date.
        mDates(0) = dates
        mCount = 1
    End Sub

    ''' <summary>
    ''' Returns 0 on success, or -9 after logging and rolling back on any exception. When subtrans
    ''' is set, the work runs in a nested transaction; otherwise it opens an outer transaction, and
    ''' each flush of history gets its own sub-transaction.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim i As Long
        Dim j As Integer
        Dim fn As Integer
        Dim vData() As Byte
        Dim Progress As Long
        Dim caldatpos As Long
        Try
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If
            fn = FreeFile()
            FileOpen(fn, fpath, OpenMode.Binary, OpenAccess.Read)

            vData = getFlashDump(fn, CalibrationSectorEp, 2)

            If vData(0) = 255 And vData(1) = 255 Then
                caldatpos = CalibrationSectorSp
            Else
                caldatpos = CalibrationSectorEp
            End If

            ClearHeaderBuffer()
            ClearHistBuffer()

            ' Steps through the calibration area one LG_CALIBRATION_SZ page at a time, up to the
            ' end sector plus its size. Only pages that begin with the EE EE marker are parsed.
            For i = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ
                vData = getFlashDump(fn, i, LG_CALIBRATION_SZ)

                'checking calibration page
                If (vData(0) = &HEE And vData(1) = &HEE) Then
                    'getting data relative flash
                    m_lastCalpage = i
                    Progress = vData(2) * 256 + vData(3)

                    j = 0
                    GetHeader(vData, j, 2)

                    ' A header date of 1/1/1900, or a date equal to the current GasBase date,
                    ' means the same session continues. Any other date means the buffered history
                    ' belongs to the previous session, so it is written out before the buffers are
                    ' cleared.
                    If GasBase.Dates = #1/1/1900# OrElse tmpGasBase.Dates = GasBase.Dates Then
                        'nothing to do
                    Else
                        If mCount > 0 Then
                            If Not subtrans Then logOleDB.Begin()
                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If Not subtrans Then logOleDB.CommitSubTrans()
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    j = 0
                    SetHeader(vData, j, logOleDB, 2)
                    ' After the header, two more bytes are skipped to reach the first gas entry.
                    j = j + 2

                    ' Each gas entry is consumed by SetCalData. An EE EE pair inside the page is
                    ' skipped, an FF byte marks unused space and ends the page, and so does
                    ' reaching exactly the page size.
                    Do
                        If vData(j) = &HEE And vData(j + 1) = &HEE Then j += 2
                        If vData(j) = &HFF Then Exit Do
                        SetCalData(vData, j, logOleDB)
                        If j = LG_CALIBRATION_SZ Then Exit Do
                    Loop
                End If
            Next

            ' Flushes the session still buffered after the last page.
            If mCount > 0 Then
                If Not subtrans Then logOleDB.Begin()
                InsertCalHist(logOleDB, cradle, calDatePc)
                If Not subtrans Then logOleDB.CommitSubTrans()
            End If
            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' Rolls back with RollbackSubTrans in both transaction modes.
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' The dump file is closed on both the success and the failure path.
            FileClose(fn)
        End Try
    End Function

    ''' <summary>
    ''' Parses one ten-byte gas entry starting at st and advances st by ten. The first byte is
    ''' &amp;H60 plus the gas index, so &amp;H62 means gas 2. Returns False after logging if any
    ''' exception occurs.
    ''' </summary>
    Function SetCalData(ByVal vData As Byte(), ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            Dim GasNo As Integer
            Dim irType As Integer
            Dim ppmValue As Long
            Dim Digit As Integer

            GasNo = vData(st) - &H60
            Digit = GasLists(GasNo).Points

            ' If the last filled slot has the current header date, that slot is reused, so all
            ' gases from one session share one mCount index. For example, with mCount = 3 and
            ' mDates(2) equal to the session date, data goes into slot 2 and mCount returns to 3
            ' at the end.
            If mCount > 0 Then
                If mDates(mCount - 1) = GasBase.Dates Then
                    mCount = mCount - 1
                End If
            End If

            mDates(mCount) = GasBase.Dates

            ' FE FE marks a missing reading, stored as -118. Otherwise the big-endian 16-bit code
            ' is converted by code2ppm and scaled by the gas's decimal points, so 1234 with 1
            ' point gives 123.4.
            If vData(st + 1) = 254 And vData(st + 2) = 254 Then
                GasDataHist(GasNo, mCount).Before = -118
            Else
                ppmValue = g_ClsOther.code2ppm(CInt(vData(st + 1) * 256 + vData(st + 2)))
                GasDataHist(GasNo, mCount).Before = ppmValue / 10 ^ Digit
            End If

            If vData(st + 3) = 254 And vData(st + 4) = 254 Then
                GasDataHist(GasNo, mCount).After = -118
            Else
                ppmValue = g_ClsOther.code2ppm(CInt(vData(st + 3) * 256 + vData(st + 4)))
                GasDataHist(GasNo, mCount).After = ppmValue / 10 ^ Digit
            End If
            st += 5

            ' DD DD in bytes five and six means there is no IR high-range data. Otherwise bytes
            ' five and six hold the full scale, bytes seven and eight the change value, and byte
            ' nine packs the decimal points in its low nibble and the unit code in its high
            ' nibble. For example, a byte of &H23 gives 3 points and unit 2, which is ppm, and
            ' full-scale bytes &H27 &H10 (10000) become 10.000.
            If vData(st) = &HDD And vData(st + 1) = &HDD Then
            Else
                With GasLists(GasNo)
                    irType = vData(st + 4)
                    ' The sum of the four single-bit masks equals irType And 15, the low nibble.
                    .IR_Hi_Point = (irType And 1) + (irType And 2) + (irType And 4) + (irType And 8)
                    ' Rebuilds the high nibble as a value from 0 to 15, the same as shifting
                    ' irType right by four bits.
                    irType = IIf((irType And 16) = 16, 1, 0) + IIf((irType And 32) = 32, 2, 0) + IIf((irType And 64) = 64, 4, 0) + IIf((irType And 128) = 128, 8, 0)
                    Select Case irType
                        Case 0
                            .IR_Hi_Unit = "vol%"
                        Case 1
                            .IR_Hi_Unit = "%LEL"
                        Case 2
                            .IR_Hi_Unit = "ppm"
                        Case 3
                            .IR_Hi_Unit = "ppb"
                        Case Else
                            .IR_Hi_Unit = " "
                    End Select
                    .IR_Hi_FullScale = CInt(vData(st) * 256 + vData(st + 1)) / 10 ^ .IR_Hi_Point
                    .IR_Hi_Chg = CInt(vData(st + 2) * 256 + vData(st + 3)) / 10 ^ .IR_Hi_Point
                End With
            End If
            ' Both st and mCount move forward only after the entry is fully stored.
            mCount += 1
            st += 5

            Return True
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function
End Class
