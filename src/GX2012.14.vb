' Reads calibration history from a binary flash-dump file into the log database, and writes a leak
' snapshot as a Log_Head row plus a linked LEAK row. CalibrationHistoryFileRead walks the
' calibration area page by page. Page headers decide when a group of readings ends, and each
' reading goes to SetCalData, which fills GasDataHist rows indexed by mCount and keeps each row's
' date in mDates. Buffered rows go to InsertCalHist whenever the header date changes and once more
' after the last page. All inserts build SQL text directly, wrapping dates in # and doubling
' single quotes.
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Public Class GX2012 : Inherits BaseDevice
    '//////////////////////////////////////////////
    '// Private Function
    '//////////////////////////////////////////////
    Private Sub InsertLeakSnap(ByVal logOleDB As General.OleDbCon)
        Dim i As Integer
        Dim logHeadNo As Long
        Dim leakNo As Long
        Dim sql As String
        Dim strT As String
        Dim obj As Object

        ' A negative result from CheckDuplicate means no matching snapshot header is stored yet;
        ' otherwise the method inserts nothing at all.
        logHeadNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadLeakSnapShot)
        If logHeadNo < 0 Then
            ' The new key is one past the largest SeqNo, for example 41 gives 42; MAX over an
            ' empty table returns DBNull, so the first row gets 1.
            sql = "SELECT MAX(SEQNO)+1"
            sql += " FROM Log_Head"
            obj = logOleDB.SelectSqlScalar(sql)
            If obj Is System.DBNull.Value Then
                logHeadNo = 1
            Else
                logHeadNo = CLng(obj)
            End If
            strT = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strT += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strT += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strT += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

            strT += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strT += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strT += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"

            strT += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strT += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strT += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

            strT += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strT += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strT += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"

            strT += "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strT += "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strT += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            strT += ") Values ("
            strT += CStr(logHeadNo) & ","
            ' An empty name is written as a single space, and embedded apostrophes are doubled so
            ' the quoted literal stays intact.
            strT += "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates become #...# literals formatted with the shared locale date format.
            strT += "#" & Format(GasBase.Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
            strT += "#" & Format(GasBase.Last, mdlCalibrationStation.LocaleDateFormat) & "#,"
            strT += "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strT += "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strT += "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Types is written as the constant 13, and the Model text depends on whether the
            ' customization register reads 1.
            strT += 13 & ","
            If m_Customize.Read = 1 Then
                strT += "'Gas Tracer',"
            Else
                strT += "'GX-2012',"
            End If
            strT += RomNumber.Read & ","
            strT += GasBase.Interval & ","
            strT += GasBase.Sampling & ","
            strT += "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            strT += GasBase.Dcount & ","
            strT += GasBase.LunchBreak & ","
            strT += GasBase.LEL_lo & ","
            strT += GasBase.LEL_hi & ","
            strT += GasBase.ppm_lo & ","
            strT += GasBase.ppm_hi & ","
            strT += GasBase.vol_lo & ","
            strT += GasBase.vol_hi & ","

            ' One value group per sensor. The last sensor's group closes the VALUES list with ");"
            ' and every other group ends in a comma, so SensorCount has to match the five Gas
            ' column groups named above.
            For i = 0 To SensorCount - 1
                strT += "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                ' FullScale, Digit, Max, Avr, Min, Warning, Alarm, Stel and Twa are inserted as
                ' quoted text, while Points, Ratio and the IR_Hi fields go in as bare numbers.
                strT += GasLists(i).FullScale & "','"
                strT += GasLists(i).Digit & "',"
                ' Enabled becomes the bare True or False keyword, not a quoted string.
                strT += IIf(GasLists(i).Enabled, "True", "False") & ","

                strT += GasLists(i).Points & ",'"
                strT += IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"

                strT += "'" & GasLists(i).Max & "','"
                strT += GasLists(i).Avr & "','"
                strT += GasLists(i).Min & "',"
                strT += "#" & Format(GasLists(i).MaxDate, mdlCalibrationStation.LocaleDateFormat) & "#,#"
                strT += Format(GasLists(i).MinDate, mdlCalibrationStation.LocaleDateFormat) & "#,'"
                strT += GasLists(i).Warning & "','"
                strT += GasLists(i).Alarm & "','"
                strT += GasLists(i).Stel & "','"
                strT += GasLists(i).Twa & "',"
                strT += GasLists(i).Ratio & ","

                strT += GasLists(i).IR_Hi_FullScale & ","
                strT += GasLists(i).IR_Hi_Chg & ","
                strT += GasLists(i).IR_Hi_Point & ",'"
                strT += Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                strT += IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(strT)

            ' The LEAK key uses the same MAX+1 scheme as Log_Head, with 1 when the table is empty.
            sql = "SELECT MAX(SEQNO)+1"
            sql += " FROM LEAK"
            obj = logOleDB.SelectSqlScalar(sql)
            If obj Is System.DBNull.Value Then
                leakNo = 1
            Else
                leakNo = CLng(obj)
            End If
            strT = "Insert Into LEAK (SeqNo,"
            strT += "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates, FolderID, Mode ,"
            strT += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts) values ("
            ' RelNo carries the Log_Head key just inserted, which ties this LEAK row to its
            ' header.
            strT += leakNo & "," & logHeadNo & ","
            strT += "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strT += "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strT += "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"
            ' WriteDates records the PC clock at insert time, while Dates repeats the header date.
            strT += "#" & Format(Now, mdlCalibrationStation.LocaleDateFormat) & "#,"
            strT += "#" & Format(GasBase.Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
            strT += "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            ' A LunchBreak value of 2 marks the snapshot as PEAK; any other value is stored as
            ' BASE.
            strT += IIf(GasBase.LunchBreak = 2, "'PEAK'", "'BASE'") & ","
            ' Only the fourth sensor (index 3) goes into the LEAK row, filling the Gas4 columns.
            i = 3
            strT += "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
            strT += "'" & GasLists(i).FullScale & "',"
            strT += "'" & GasLists(i).Digit & "',"
            strT += GasLists(i).Points & ",'"
            strT += IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
            strT += IIf(GasLists(i).Enabled, "True", "False") & ","

            ' The reading and its event code come from the snapshot buffer for that same sensor.
            strT += "'" & GasDatasSnap(i).Values & "',"
            strT += GasDatasSnap(i).Events & ");"
            logOleDB.ExecuteSql(strT)
        End If
    End Sub
    '//////////////////////////////////////////////
    '// For Reading Data
    '//////////////////////////////////////////////
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        ' LogNo and LunchBreak are reset to 0, and identity fields are copied from the device's
        ' current user, station and serial number.
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0

        ' Setting mCount to 1 marks one history row, dated by mDates(0), as already filled.
        mDates(0) = dates
        mCount = 1
    End Sub
    '/////////////////////////////////////////////
    '// Calibration History
    '/////////////////////////////////////////////
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As General.OleDbCon, fpath As String, ByVal subtrans As Boolean) As Integer
        Dim fnum As Integer
        Dim usepos As Long
        Dim vData() As Byte
        Dim lblines As Long
        Dim xst As Long
        Dim xsp As Long
        Dim xep As Long
        Dim i As Integer

        Try
            ' With subtrans set, the caller already holds the outer transaction, so only a nested
            ' one is opened. Otherwise a top-level transaction starts, and each group insert below
            ' gets its own nested Begin/CommitSubTrans.
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans() '//Transaction Begin
            End If

            ' The dump is opened read-only in binary mode; the Finally block closes it on every
            ' path.
            fnum = FreeFile()
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)
            vData = getFlashDump(fnum, CalibrationSectorEp, 2)
            If vData(0) = &HFF And vData(1) = &HFF Then
                usepos = CalibrationSectorSp
            Else
                usepos = CalibrationSectorEp
            End If
            ' The buffers are cleared first so rows from an earlier read cannot be inserted again.
            ClearHeaderBuffer()
            ClearHistBuffer()

            ' The scan runs from the start of the calibration area through the last byte of the
            ' end sector, one fixed-size page per step.
            xsp = CalibrationSectorSp
            xep = CalibrationSectorEp + CalibrationSectorSz - 1
            For xst = xsp To xep Step LG_CALIBRATION_SZ
                vData = getFlashDump(fnum, xst, LG_CALIBRATION_SZ)
                ' Only pages starting with the EE EE marker hold records, and m_lastCalpage keeps
                ' the offset of the last such page.
                If vData(0) = &HEE And vData(1) = &HEE Then
                    m_lastCalpage = xst
                    lblines = vData(2) * 256 + vData(3)
                    i = 0
                    GetHeader(vData, i, HeaderTypeEnums.enumHeadCalibration)
                    ' A page whose date is the 1/1/1900 placeholder or equals tmpGasBase.Dates
                    ' continues the current group. Any other date first flushes the buffered rows
                    ' through InsertCalHist, then clears the buffers.
                    If GasBase.Dates = #1/1/1900# OrElse tmpGasBase.Dates = GasBase.Dates Then
                    Else
                        If mCount > 0 Then
                            If subtrans = False Then
                                logOleDB.Begin() '//Transaction Begin
                            End If
                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If subtrans = False Then
                                logOleDB.CommitSubTrans()
                            End If  '//Transaction End
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If
                    i = 0
                    ' i is reset so SetHeader reads the header from the start of the page.
                    SetHeader(vData, i, logOleDB, HeaderTypeEnums.enumHeadCalibration)

                    i += 2
                    ' Each pass handles one record. An EE EE pair is stepped over, an FF byte
                    ' means the rest of the page is erased, and the loop also ends once SetCalData
                    ' has moved i exactly to the page size.
                    While True
                        If vData(i) = &HEE And vData(i + 1) = &HEE Then
                            i += 2
                        End If
                        If vData(i) = &HFF Then Exit While
                        SetCalData(vData, i, logOleDB)
                        If i = LG_CALIBRATION_SZ Then Exit While
                    End While
                End If
            Next xst
            ' No later date change triggers a flush for the final group, so its rows are inserted
            ' here.
            If (mCount > 0) Then
                If subtrans = False Then
                    logOleDB.Begin() '//Transaction Begin
                End If
                InsertCalHist(logOleDB, cradle, calDatePc)
                If subtrans = False Then
                    logOleDB.CommitSubTrans()
                End If  '//Transaction End
            End If
            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            CalibrationHistoryFileRead = 0
        Catch ex As Exception
            ' Any exception is logged with its stack trace, the nested transaction is rolled back
            ' and the function returns -9; success returns 0.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans() '//Transaction Rollback
            CalibrationHistoryFileRead = -9
        Finally
            FileClose(fnum)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one calibration record starting at st and moves st past it by reference; it returns
    ''' False only when an exception occurs, and then st is left unchanged.
    ''' </summary>
    Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Dim idx As Integer
        Dim values As Long
        Dim type As Integer
        Try
            ' The tag byte gives the sensor index and the sampling kind. For example, &H72 is
            ' sensor 2 with Sampling 1, and &H61 is sensor 1 with Sampling 0.
            If vData(st) >= &H70 Then
                idx = vData(st) - &H70
                GasBase.Sampling = 1
            Else
                idx = vData(st) - &H60
                GasBase.Sampling = 0
            End If
            ' Points is the number of decimal places; a sensor whose Points is -101 stores
            ' nothing, but its record is still consumed.
            type = GasLists(idx).Points
            If type <> -101 Then
                ' Records that share the previous row's date reuse that row. For example, a second
                ' sensor dated like row 0 drops mCount back to 0, writes into row 0, and then
                ' raises mCount to 1 again.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount -= 1
                    End If
                End If
                mDates(mCount) = GasBase.Dates
                ' The FE FE pair means no value, which is stored as -118.
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(idx, mCount).After = -118
                    Else
                        GasDataHist(idx, mCount).Before = -118
                    End If
                Else
                    ' Each value is a big-endian 16-bit code converted by code2ppm and then
                    ' divided by 10^Points; a converted value of 1234 with Points 2 gives 12.34.
                    values = g_ClsOther.code2ppm(vData(st + 1) * 256 + vData(st + 2))
                    ' The order of the two values depends on Sampling: with 1 the first pair is
                    ' After and the second is Before, with 0 it is the other way round.
                    If GasBase.Sampling = 1 Then
                        GasDataHist(idx, mCount).After = values / (10 ^ type)
                    Else
                        GasDataHist(idx, mCount).Before = values / (10 ^ type)
                    End If
                End If
                If vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(idx, mCount).Before = -118
                    Else
                        GasDataHist(idx, mCount).After = -118
                    End If
                Else
                    values = g_ClsOther.code2ppm(vData(st + 3) * 256 + vData(st + 4))
                    If GasBase.Sampling = 1 Then
                        GasDataHist(idx, mCount).Before = values / (10 ^ type)
                    Else
                        GasDataHist(idx, mCount).After = values / (10 ^ type)
                    End If
                End If
                If GasBase.Sampling = 1 Then
                    ' Only Sampling 1 records carry a judge byte, stored plus one so a raw 0
                    ' becomes 1; 0 is left for records without a judge.
                    GasDataHist(idx, mCount).BumpJudge = vData(st + 5) + 1
                Else
                    GasDataHist(idx, mCount).BumpJudge = 0
                End If
                mCount += 1
            End If

            ' Record length, including the tag byte, is 6 with the judge byte and 5 without it.
            If GasBase.Sampling = 1 Then
                st += 6
            Else
                st += 5
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
