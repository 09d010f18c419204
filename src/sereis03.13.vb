' Reads a binary flash dump of calibration and bump history and writes it to the database through
' an OleDb connection. CalibrationHistoryFileRead walks the calibration sectors in fixed-size
' blocks. It passes each block header to GetHeader and SetHeader, and each record to SetCalData,
' which fills the shared buffers mDates and GasDataHist and advances mCount. When the header date
' changes, and once more at the end, the buffered rows are flushed with InsertCalHist and the
' buffers are cleared. InsertBumpHist writes a Log_Head row, or reuses one that CheckDuplicate
' finds, then one bump row per buffered date, using GasBase and GasLists as they stand.
Imports DockingE2.General
Imports BaseCommunication

Partial Public Class sereis03
    Inherits BaseDevice

#Region " Variable Definitions "
#End Region

#Region " Calibration History "
    ''' <summary>
    ''' Returns 0 on success and -9 after any exception. When subtrans is True, the whole read runs
    ''' as a sub-transaction of the caller's transaction. Otherwise it opens its own transaction and
    ''' wraps each flush in a separate sub-transaction.
    ''' </summary>
    Friend Overloads Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim fs As Integer
        Dim flPointer As Long 'find next data addr

        Try


            ' Begin is paired with CommitSubTrans and BeginTrans with CommitTrans at the end, so
            ' these branches must stay in step with the commit branch below.
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            fs = FreeFile()
            FileOpen(fs, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Only the first two bytes of the end sector are sampled. Two &HFF bytes there set
            ' AddType to the start sector; anything else sets it to the end sector.
            Dim tmpData() As Byte = getFlashDump(fs, CalibrationSectorEp, 2) 'Quick Address
            Dim AddType As Long
            If (tmpData(0) = &HFF) And (tmpData(1) = &HFF) Then
                AddType = CalibrationSectorSp
            Else
                AddType = CalibrationSectorEp
            End If
            ClearHeaderBuffer()
            ClearHistBuffer()
            ' The loop covers the start sector through the end of the end sector, one
            ' LG_CALIBRATION_SZ block per step. Blocks that do not begin with the EE EE marker are
            ' ignored.
            For flPointer = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ
                Dim vData As Byte() = getFlashDump(fs, flPointer, LG_CALIBRATION_SZ)

                If (vData(0) = &HEE) And (vData(1) = &HEE) Then ''e.g. EE EE |DB DB|...|DD DD|
                    ' Holds the address of the last marked block, so after the loop it points at
                    ' the highest-addressed written page.
                    Me.m_lastCalpage = flPointer
                    Dim lastLoc As Long = vData(2) * 256L + vData(3)
                    Dim st As Integer = 0
                    GetHeader(vData, st, 2)
                    ' If GasBase.Dates is past its default and tmpGasBase.Dates differs from it
                    ' once GetHeader has read this block, a new group starts. The rows gathered
                    ' under the old header are then written before SetHeader replaces it.
                    If (GasBase.Dates <> #1/1/1900#) AndAlso tmpGasBase.Dates <> GasBase.Dates Then
                        If mCount > 0 Then
                            ' With no caller's transaction, each flush gets its own
                            ' sub-transaction inside the one opened above.
                            If Not subtrans Then
                                logOleDB.Begin()
                            End If
                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If Not subtrans Then
                                logOleDB.CommitSubTrans()
                            End If
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    ' st is reset because GetHeader moved it, and SetHeader parses the same header
                    ' bytes again from offset 0.
                    st = 0
                    SetHeader(vData, st, logOleDB, 2) 'version 2
                    ' Skips the two version bytes so st lands on the first record.
                    st += 2 'VERSION Added

                    ' Records follow until an &HFF byte or the end of the block. Each SetCalData
                    ' call moves st past one record.
                    While True
                        ' An embedded EE EE pair is stepped over before the next record is read.
                        If (vData(st) = &HEE) And (vData(st + 1) = &HEE) Then
                            st += 2
                        End If

                        If vData(st) = &HFF Then
                            Exit While

                        Else
                            SetCalData(vData, st, logOleDB)
                        End If
                        ' Only an exact landing on the block size ends the loop here. Indexing
                        ' past the block raises an exception, which the outer handler logs before
                        ' rolling back.
                        If st = LG_CALIBRATION_SZ Then
                            Exit While
                        End If
                    End While
                End If
            Next
            ' Flushes the rows left from the last header, because no date change triggered them.
            If mCount > 0 Then
                If Not subtrans Then
                    logOleDB.Begin()
                End If
                InsertCalHist(logOleDB, cradle, calDatePc)
                If Not subtrans Then
                    logOleDB.CommitSubTrans()
                End If
            End If
            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' Both transaction modes roll back through RollbackSubTrans.
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' Closes the FreeFile handle whether or not parsing succeeded.
            Dim fH(0) As Integer
            fH(0) = fs
            FileClose(fH)
        End Try
    End Function

    ''' <summary>
    ''' Parses one history record at st and moves st past it: 8 bytes in all when the sensor byte is
    ''' &amp;H70 or above, otherwise 7. Returns True, or False after logging an exception, in which
    ''' case st may already have moved by 2.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon) As Boolean
        Try
            Dim LastLuchBrk As Integer = vData(st + 2) * 256L + vData(st + 3)
            ' The first two bytes of each record are skipped, and the sensor byte follows them.
            st += 2
            'Sensor Name
            Dim gIndex As Integer
            ' The sensor byte encodes both the index and the sampling mode. For example, &H72
            ' gives sensor 2 with Sampling 1, and &H61 gives sensor 1 with Sampling 0.
            ' GasBase.Sampling is shared, so the last record parsed also sets the Sampling that
            ' InsertBumpHist writes.
            If vData(st) >= &H70 Then  'after
                gIndex = vData(st) - &H70
                GasBase.Sampling = 1
            Else
                gIndex = vData(st) - &H60
                GasBase.Sampling = 0
            End If
            'SENSOR COUNT
            Dim dCnt As Long
            Dim digit As Integer = GasLists(gIndex).Points
            ' A sensor whose Points is -101 stores nothing. st still advances below, so the next
            ' record stays aligned.
            If digit <> -101 Then
                ' Consecutive records with the same header date share one buffer slot. mCount
                ' steps back so every sensor of that date lands in the same column of GasDataHist.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount -= 1S 'dupulicate history date
                    End If
                End If

                mDates(mCount) = GasBase.Dates
                ' A value pair of FE FE is stored as the -118 sentinel instead of a reading.
                If (vData(st + 1) = &HFE) And (vData(st + 2) = &HFE) Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(gIndex, mCount).After = -118 'Unit
                    Else
                        GasDataHist(gIndex, mCount).Before = -118 'Unit
                    End If
                Else
                    ' The two bytes form a big-endian code; for example, 01 F4 gives 500. code2ppm
                    ' converts it and the result is divided by 10^Points, so a converted 500 with
                    ' Points 1 is stored as 50.
                    dCnt = g_ClsOther.code2ppm(vData(st + 1) * 256L + vData(st + 2))
                    ' With Sampling 1 the first value is After and the second is Before; with
                    ' Sampling 0 the order is reversed.
                    If GasBase.Sampling = 1 Then
                        GasDataHist(gIndex, mCount).After = dCnt / (10 ^ digit)  'Unit
                    Else
                        GasDataHist(gIndex, mCount).Before = dCnt / (10 ^ digit)  'Unit
                    End If
                End If

                If (vData(st + 3) = &HFE) And (vData(st + 4) = &HFE) Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(gIndex, mCount).Before = -118  'Unit
                    Else
                        GasDataHist(gIndex, mCount).After = -118  'Unit
                    End If
                Else
                    dCnt = g_ClsOther.code2ppm(vData(st + 3) * 256L + vData(st + 4))
                    If GasBase.Sampling = 1 Then
                        GasDataHist(gIndex, mCount).Before = dCnt / (10 ^ digit)  'Unit
                    Else
                        GasDataHist(gIndex, mCount).After = dCnt / (10 ^ digit)  'Unit
                    End If
                End If
                ' Only Sampling 1 records carry a judge byte, which is stored plus one, so a byte
                ' of 0 becomes 1. Sampling 0 records store 0.
                If GasBase.Sampling = 1 Then
                    GasDataHist(gIndex, mCount).BumpJudge = vData(st + 5) + 1
                Else
                    GasDataHist(gIndex, mCount).BumpJudge = 0
                End If
                mCount += 1S
            End If

            ' The judge byte is why Sampling 1 records are one byte longer.
            If GasBase.Sampling = 1 Then
                st += 6
            Else
                st += 5
            End If

            Return True
        Catch ex As Exception
            ' Assigning the function name sets the result, and control then falls out of the
            ' function returning False.
            SetCalData = False
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

#End Region


#Region " Bump Test Interface "
    ''' <summary>
    ''' Writes the rows buffered by SetCalData as bump test history. mCount, mDates and GasDataHist
    ''' must already be filled; GasBase and GasLists supply the header and per-sensor columns.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As DockingE2.General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer
        Dim Seqno As Long

        ' A non-negative relno reuses an existing Log_Head row, and a negative one causes a new
        ' header to be inserted.
        Dim relno As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)

        If relno < 0 Then
            Dim tmpDatas As Object
            Dim mSQL As String = "SELECT MAX(SEQNO)+1"
            mSQL &= " FROM Log_Head"

            ' MAX(SEQNO)+1 is DBNull on an empty table, so numbering starts at 1.
            tmpDatas = logOleDB.SelectSqlScalar(mSQL)
            If tmpDatas Is DBNull.Value Then
                relno = 1
            Else
                relno = CLng(tmpDatas)
            End If

            ' Values are appended in the column order listed here. Text has its single quotes
            ' doubled, and dates use #...# literals formatted with LocaleDateFormat.
            mSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            mSQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            mSQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            mSQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            mSQL &= ") Values ("
            mSQL &= relno & ","
            mSQL &= "'Bump Test',"
            mSQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            mSQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            mSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            mSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            mSQL &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            mSQL &= 10 & ","
            mSQL &= "'" & Replace(Model, "'", "''") & "',"
            mSQL &= RomNumber.Read & ","
            mSQL &= GasBase.Interval & ","
            mSQL &= GasBase.Sampling & ","
            mSQL &= "'-----',"
            mSQL &= GasBase.Dcount & ","
            mSQL &= GasBase.LunchBreak & ","
            mSQL &= GasBase.LEL_lo & ","
            mSQL &= GasBase.LEL_hi & ","
            mSQL &= GasBase.ppm_lo & ","
            mSQL &= GasBase.ppm_hi & ","
            mSQL &= GasBase.vol_lo & ","
            mSQL &= GasBase.vol_hi & ","
            ' Each sensor adds one group of values, and the last group closes the statement with
            ' ");".
            For i = 0 To SensorCount - 1
                mSQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                mSQL &= "" & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                mSQL &= GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                mSQL &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                mSQL &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                mSQL &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                mSQL &= IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(mSQL)
        End If

        Dim mBumpSQL As String
        Dim sqlCmd As String
        Dim tmp As Object
        ' Writes one bump row per buffered date. A date is skipped when a row with the same RelNo
        ' and Dates already exists, so reading the same dump again adds no duplicates.
        For i = 0 To mCount - 1
            mBumpSQL = "SELECT count(*)"
            mBumpSQL &= " FROM bump"
            mBumpSQL &= " Where RelNo=" & relno
            mBumpSQL &= " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
            sqlCmd = mBumpSQL
            tmp = logOleDB.SelectSqlScalar(sqlCmd)
            If tmp = 0 Then
                mBumpSQL = "SELECT MAX(SEQNO)+1"
                mBumpSQL &= " FROM bump"
                tmp = logOleDB.SelectSqlScalar(mBumpSQL)

                ' Same numbering rule as the header: 1 when the table is empty.
                If tmp Is DBNull.Value Then
                    Seqno = 1
                Else
                    Seqno = CLng(tmp)
                End If

                mBumpSQL = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                mBumpSQL &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                mBumpSQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                mBumpSQL &= ") Values ("
                mBumpSQL &= "" & Seqno & "," & relno & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16)
                mBumpSQL &= "','" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' cradle, calDatePc and err are recorded only when a PC date was given (not the
                ' sentinel) and the row's date is on or after it. A row dated a day before
                ' calDatePc gets an empty cradle, the sentinel date and 0.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        mBumpSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                    Else
                        mBumpSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                Else
                    mBumpSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                End If

                ' Per-sensor values come from column i of GasDataHist, the slot SetCalData filled
                ' for mDates(i).
                For j As Integer = 0 To SensorCount - 1
                    mBumpSQL &= "'" & Replace(GasLists(j).Names, "'", "''") & "','" & GasLists(j).FullScale & "','" & GasLists(j).Digit & "'," & GasLists(j).Points & ",'" & Replace(GasLists(j).Units, "'", "''") & "'," & GasLists(j).Ratio & ","
                    mBumpSQL &= "" & GasLists(j).Enabled & ",'" & GasDataHist(j, i).Before & "','" & GasDataHist(j, i).After & "'," & GasDataHist(j, i).BumpJudge & ","
                    mBumpSQL &= GasLists(j).IR_Hi_FullScale & "," & GasLists(j).IR_Hi_Chg & "," & GasLists(j).IR_Hi_Point & ",'" & Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"
                    mBumpSQL &= IIf(j = SensorCount - 1, ");", ",")
                Next
                logOleDB.ExecuteSql(mBumpSQL)
            End If
        Next

    End Sub

#End Region

End Class
