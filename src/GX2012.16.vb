' Writes one GX2012 calibration or bump-test session into an OLE DB log database, with
' GasBase.Sampling choosing the kind (0 for calibration, anything else for bump test). A Log_Head
' header row is reused when CheckDuplicate finds one, or inserted with the next free SeqNo. Then
' each of the mCount recorded entries becomes one detail row in cHistory or bump, linked to the
' header through RelNo, unless a row with the same RelNo and Dates is already stored. All
' statements are built by string concatenation, with single quotes in text values doubled and
' dates written as #-delimited literals via LocaleDateFormat.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports DockingBase
Imports DockingE2.General
Imports DockingE2.Utilities
Partial Public Class GX2012
	Inherits BaseDevice
	
    ''' <summary>
    ''' Log_Head Table에 Calibration 결과를 Insert 하기 위한 함수
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As DockingE2.General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer
        ' dbSeq is the SeqNo of the detail row being inserted; nRelNo is the header's SeqNo, which
        ' every detail row stores as RelNo.
        Dim dbSeq, nRelNo As Long
        Dim sSql As String
        Dim tempObject As Object
        ' The kind selected here also picks the header's Names and Types values and which detail
        ' table is filled, so all of these stay consistent for one call.
        If GasBase.Sampling = 0 Then
            nRelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
        Else
            nRelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        End If

        ' A negative result leads to a new header; any other result is taken as the existing
        ' header's SeqNo, no header is written, and the detail rows below attach to it.
        If nRelNo < 0 Then
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"
            ' MAX over an empty table yields NULL, so the first header gets 1; if the highest
            ' existing SeqNo is 41, this header gets 42.
            tempObject = logOleDB.SelectSqlScalar(sSql)
            If tempObject Is System.DBNull.Value Then
                nRelNo = 1
            Else
                nRelNo = tempObject
            End If

            'Only Calibration or BumpTest Data contains GAS Blocks
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql = sSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sSql = sSql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sSql = sSql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sSql = sSql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            sSql = sSql & ") Values ("
            ' Values are appended in exactly the order of the column list above; moving one shifts
            ' every later value into the wrong column.
            sSql = sSql & nRelNo & ","

            If GasBase.Sampling = 0 Then
                sSql = sSql & "'Calibration Histories',"
            Else
                sSql = sSql & "'Bump Test',"
            End If
            ' The # delimiters make these date literals; both are formatted with LocaleDateFormat,
            ' the same format used for every date in this method.
            sSql = sSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types records 3 for calibration and 10 for bump test, paired with the Names text
            ' chosen just above.
            If GasBase.Sampling = 0 Then
                sSql = sSql & 3 & ","
            Else
                sSql = sSql & 10 & ","
            End If

            ' When m_Customize.Read is 1 the model is stored as 'Gas Tracer'; any other value
            ' stores 'GX-2012'.
            If m_Customize.Read = 1 Then
                sSql = sSql & "'Gas Tracer',"
            Else
                sSql = sSql & "'GX-2012',"
            End If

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

            ' Each sensor adds one group of 20 values in the column order above; the last group
            ' ends with ");" instead of a comma, which closes the statement.
            For i = 0 To SensorCount - 1
                ' An empty name is written as a single space rather than an empty string; the
                ' units at the end of this group get the same treatment.
                sSql = sSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ")
                sSql = sSql & "','" & GasLists(i).FullScale
                sSql = sSql & "','" & GasLists(i).Digit
                ' Enabled is written as the literal True or False keyword, not quoted text.
                sSql = sSql & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                sSql = sSql & GasLists(i).Points & ",'"
                sSql = sSql & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                sSql = sSql & "'" & GasLists(i).Max & "','"
                sSql = sSql & GasLists(i).Avr & "','"
                sSql = sSql & GasLists(i).Min & "',"
                ' MaxDate and MinDate are unquoted date literals, while Max, Avr, Min, Warning,
                ' Alarm, Stel and Twa go in as quoted text.
                sSql = sSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#"
                sSql = sSql & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sSql = sSql & GasLists(i).Warning & "','"
                sSql = sSql & GasLists(i).Alarm & "','"
                sSql = sSql & GasLists(i).Stel & "','"
                sSql = sSql & GasLists(i).Twa & "',"
                sSql = sSql & GasLists(i).Ratio & ","
                sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                sSql = sSql & IIf(i = SensorCount - 1, ");", ",")
            Next i
            ' The header is inserted only on this new-header path, before any detail rows that
            ' point to nRelNo.
            logOleDB.ExecuteSql(sSql)
        End If

        Dim j As Integer

        ' CALIBRATION HISTORY 에서 측정된 데이터

        ' BUMP TEST 에서 측정된 데이터

        If GasBase.Sampling = 0 Then
            ' mDates(j) and GasDataHist(i, j) share the index j, so entry j's timestamp and
            ' readings always travel together.
            For j = 0 To mCount - 1
                sSql = "SELECT count(*)"
                sSql = sSql & " FROM cHistory"
                ' A detail row is identified by RelNo plus Dates; importing the same entries again
                ' finds a count above zero and inserts nothing for them.
                sSql = sSql & " Where RelNo=" & nRelNo
                sSql = sSql & " And Dates=#" & Format(mDates(j), LocaleDateFormat) & "#"

                tempObject = logOleDB.SelectSqlScalar(sSql)

                ' With Option Strict Off the scalar count is compared to 0 late-bound, so only a
                ' count of exactly zero leads to an insert.
                If tempObject = 0 Then
                    ' cHistory has its own SeqNo sequence, recomputed for each entry, so each
                    ' insert sees the row added by the previous pass; an empty table starts at 1.
                    sSql = "SELECT MAX(SEQNO)+1"
                    sSql = sSql & " FROM cHistory"

                    tempObject = logOleDB.SelectSqlScalar(sSql)
                    If tempObject Is System.DBNull.Value Then
                        dbSeq = 1
                    Else
                        dbSeq = tempObject
                    End If
                    ' Each sensor group here has 13 columns, and Enable follows Ratio, an order
                    ' that differs from the Log_Head group.
                    sSql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                    sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                    sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                    sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                    sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,"
                    sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
                    sSql = sSql & ") Values ("
                    sSql = sSql & dbSeq & ","
                    sSql = sSql & nRelNo & ",'"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"

                    ' Date.FromOADate(0) means no PC calibration date was passed; then cradle is
                    ' empty, cal_Date_Pc is #12/31/1899# and process_err is 0.
                    If calDatePc <> Date.FromOADate(0) Then
                        ' Only entries dated at or after calDatePc receive cradle, calDatePc and
                        ' err; an entry one minute earlier than calDatePc gets the same defaults
                        ' as the no-date case.
                        If mDates(j) >= calDatePc Then
                            ' WriteDates records when the row is written (Now), while Dates keeps
                            ' the entry's own timestamp used by the duplicate check.
                            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                            sSql = sSql & GasBase.LunchBreak & ",'"
                            sSql = sSql & Replace(cradle, "'", "''") & "',#"
                            sSql = sSql & Format(calDatePc, LocaleDateFormat) & "#,"
                            sSql = sSql & err & ","
                        Else
                            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                            sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If

                    ' Unlike the header loop, an empty name or unit is written as an empty string
                    ' here, not a space.
                    For i = 0 To SensorCount - 1
                        sSql = sSql & "'" & Replace(GasLists(i).Names, "'", "''")
                        sSql = sSql & "','" & GasLists(i).FullScale
                        sSql = sSql & "','" & GasLists(i).Digit & "',"
                        sSql = sSql & GasLists(i).Points & ",'"
                        sSql = sSql & Replace(GasLists(i).Units, "'", "''") & "',"
                        sSql = sSql & GasLists(i).Ratio & ","
                        ' Enabled is concatenated directly, so its string form is written; the
                        ' header uses explicit True/False keywords instead.
                        sSql = sSql & GasLists(i).Enabled & ",'"
                        ' Before and After come from the reading of sensor i in entry j and are
                        ' stored as quoted text.
                        sSql = sSql & GasDataHist(i, j).Before & "','"
                        sSql = sSql & GasDataHist(i, j).After & "',"
                        sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                        sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                        sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                        sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                        sSql = sSql & IIf(i = SensorCount - 1, ");", ",")
                    Next i
                    ' One insert is made per entry not yet stored; already stored entries are
                    ' skipped without touching their rows.
                    logOleDB.ExecuteSql(sSql)
                End If
            Next j
        Else
            ' The bump branch mirrors the calibration branch but writes to bump, stores calDatePc
            ' in Date_Pc, and adds a per-sensor Judge value.
            For j = 0 To mCount - 1
                sSql = "SELECT count(*)"
                sSql = sSql & " FROM bump"
                sSql = sSql & " Where RelNo=" & nRelNo
                sSql = sSql & " And Dates=#" & Format(mDates(j), LocaleDateFormat) & "#"

                tempObject = logOleDB.SelectSqlScalar(sSql)

                ' As in the calibration branch, only entries whose RelNo and Dates pair is not yet
                ' stored get a row.
                If tempObject = 0 Then
                    sSql = "SELECT MAX(SEQNO)+1"
                    sSql = sSql & " FROM bump"

                    ' bump keeps its own SeqNo sequence, independent of cHistory and Log_Head.
                    tempObject = logOleDB.SelectSqlScalar(sSql)
                    If tempObject Is System.DBNull.Value Then
                        dbSeq = 1
                    Else
                        dbSeq = tempObject
                    End If
                    ' Each sensor group here has 14 columns; GasNJudge sits between GasNAfter and
                    ' the four IR high-range columns.
                    sSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                    sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                    sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                    sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                    sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,Gas5Judge,"
                    sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
                    sSql = sSql & ") Values ("
                    sSql = sSql & dbSeq & ","
                    sSql = sSql & nRelNo & ",'"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"

                    ' The same rule as for calibration applies: cradle, calDatePc and err are kept
                    ' only for entries at or after a non-zero calDatePc.
                    If calDatePc <> Date.FromOADate(0) Then
                        If mDates(j) >= calDatePc Then
                            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                            sSql = sSql & GasBase.LunchBreak & ",'"
                            sSql = sSql & Replace(cradle, "'", "''") & "',#"
                            sSql = sSql & Format(calDatePc, LocaleDateFormat) & "#,"
                            sSql = sSql & err & ","
                        Else
                            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                            sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If

                    For i = 0 To SensorCount - 1
                        sSql = sSql & "'" & Replace(GasLists(i).Names, "'", "''")
                        sSql = sSql & "','" & GasLists(i).FullScale
                        sSql = sSql & "','" & GasLists(i).Digit & "',"
                        sSql = sSql & GasLists(i).Points & ",'"
                        sSql = sSql & Replace(GasLists(i).Units, "'", "''") & "',"
                        sSql = sSql & GasLists(i).Ratio & ","
                        sSql = sSql & GasLists(i).Enabled & ",'"
                        sSql = sSql & GasDataHist(i, j).Before & "','"
                        sSql = sSql & GasDataHist(i, j).After & "',"
                        ' BumpJudge is appended without quotes, at the position matching GasNJudge
                        ' in the column list.
                        sSql = sSql & GasDataHist(i, j).BumpJudge & ","
                        sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                        sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                        sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                        sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                        ' The last sensor closes the statement; every other sensor ends with a
                        ' comma so the next group follows.
                        sSql = sSql & IIf(i = SensorCount - 1, ");", ",")
                    Next i
                    ' The statement is sent once per new bump entry; nothing is written for
                    ' entries already present.
                    logOleDB.ExecuteSql(sSql)
                End If
            Next j
        End If

    End Sub
End Class
