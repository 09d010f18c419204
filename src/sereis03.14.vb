' Saves a docked instrument's calibration or bump-test readings into log tables through the OleDb
' connection wrapper, building each SQL statement as concatenated text. InsertCalHist picks its
' mode from GasBase.Sampling: 0 means calibration history and any other value means bump test. It
' finds or creates one Log_Head header row, then writes one detail row per reading date into
' cHistory or bump, each linked to the header by RelNo. InsertLastCalHist instead replaces the
' single cLatestHist row for the current serial number, user and station with values read from the
' device's register objects. Both compute new sequence numbers as MAX(SEQNO)+1, so new numbers
' depend on what is already stored in each table.
Imports System.Data.SqlClient
Partial Public Class sereis03
    Inherits BaseDevice

#Region "--- variables -----------"
#End Region


#Region "--- Save calibration DB -----------"
    ''' <summary>
    ''' Header reuse relies on CheckDuplicate returning a negative number when no matching header
    ''' exists. Any non-negative result is taken as the existing header's RelNo, and no new Log_Head
    ''' row is written. mDates, GasDataHist, GasLists and mCount must already be filled for mCount
    ''' reading slots and SensorCount sensors before this is called.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As DockingE2.General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
        Dim mRelNo As Long
        Dim strsql As String
        Dim mScalar As Object
        Dim mSeqNo As Long

        Dim j As Integer

        Dim sqlstring As String

        ' The header type passed to CheckDuplicate has to agree with the Names text and Types code
        ' written below, which is why the same Sampling test appears at each of those places.
        If GasBase.Sampling = 0 Then
            mRelNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory)
        Else
            mRelNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest)
        End If
        If mRelNo < 0 Then
            '---Save new record into DB ----
            strsql = "SELECT MAX(SEQNO)+1"
            strsql &= " FROM Log_Head"
            mScalar = logOleDB.SelectSqlScalar(strsql)
            ' An empty Log_Head makes MAX return NULL, which arrives as DBNull and starts
            ' numbering at 1; otherwise a highest SEQNO of 41, for example, yields 42. That new
            ' SeqNo also becomes mRelNo, the key the detail rows below point back to.
            If (mScalar Is DBNull.Value) Then
                mRelNo = 1
            Else
                mRelNo = CLng(mScalar)
            End If
            '----- INSERT Log_Head TABLE --------
            strsql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strsql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strsql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strsql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            strsql &= ") Values ("
            strsql &= mRelNo & ","
            If GasBase.Sampling = 0 Then
                strsql &= "'Calibration Histories',"
            Else
                strsql &= "'Bump Test',"
            End If
            ' Date values are wrapped in # delimiters and formatted with LocaleDateFormat; every
            ' date in this file's statements follows that same pattern.
            strsql &= "#" & Format(GasBase.Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
            strsql &= "#" & Format(GasBase.Last, mdlCalibrationStation.LocaleDateFormat) & "#,"
            ' Header identity text goes through ChkNullsQuotes with a length argument of 16 or 20,
            ' while other text is escaped inline by doubling single quotes with Replace.
            strsql &= "'" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strsql &= "'" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strsql &= "'" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types is 3 for a calibration-history header and 10 for a bump-test header, matching
            ' the Names text chosen above.
            If GasBase.Sampling = 0 Then
                strsql &= 3 & ","
            Else
                strsql &= 10 & ","
            End If
            strsql &= "'" & Replace(Model, "'", "''") & "',"
            strsql &= "" & RomNumber.Read & ","
            strsql &= GasBase.Interval & ","
            strsql &= GasBase.Sampling & ","
            ' FolderID is always written as the fixed text of five dashes.
            strsql &= "'-----',"
            strsql &= GasBase.Dcount & ","
            strsql &= GasBase.LunchBreak & ","
            strsql &= GasBase.LEL_lo & ","
            strsql &= GasBase.LEL_hi & ","
            strsql &= GasBase.ppm_lo & ","
            strsql &= GasBase.ppm_hi & ","
            strsql &= GasBase.vol_lo & ","
            strsql &= GasBase.vol_hi & ","
            ' Each sensor appends a group of values in the same order as the Gas1 column names.
            ' Empty names and units are written as a single space rather than an empty string, and
            ' Enabled becomes the literal True or False.
            For j = 0 To SensorCount - 1
                strsql &= "'" & IIf(Len(GasLists(j).Names) > 0, Replace(GasLists(j).Names, "'", "''"), " ") & "','" & _
                    Replace(GasLists(j).FullScale, "'", "''") & "','" & _
                    Replace(GasLists(j).Digit, "'", "''") & "'," & _
                    IIf(GasLists(j).Enabled, "True", "False") & ","
                strsql &= GasLists(j).Points & ",'" & _
                    IIf(Len(GasLists(j).Units) > 0, Replace(GasLists(j).Units, "'", "''"), " ") & "','" & _
                    Replace(GasLists(j).Max, "'", "''") & "','" & _
                    Replace(GasLists(j).Avr, "'", "''") & "','" & _
                    Replace(GasLists(j).Min, "'", "''") & "',"
                strsql &= "#" & Format(GasLists(j).MaxDate, mdlCalibrationStation.LocaleDateFormat) & "#,#" & _
                    Format(GasLists(j).MinDate, mdlCalibrationStation.LocaleDateFormat) & "#,'" & _
                    Replace(GasLists(j).Warning, "'", "''") & "','" & _
                    Replace(GasLists(j).Alarm, "'", "''") & "','" & _
                    Replace(GasLists(j).Stel, "'", "''") & "','" & _
                    Replace(GasLists(j).Twa, "'", "''") & "'," & _
                    GasLists(j).Ratio & ","
                strsql &= GasLists(j).IR_Hi_FullScale & "," & _
                    GasLists(j).IR_Hi_Chg & "," & _
                    GasLists(j).IR_Hi_Point & ",'" & _
                    Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"
                ' The last sensor closes the value list with a parenthesis and semicolon; every
                ' earlier sensor adds a comma for the next group.
                strsql &= IIf(j = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(strsql)
        End If
        ' This runs whether the header was just created or reused, so later calls keep attaching
        ' detail rows to an existing header.
        If GasBase.Sampling = 0 Then
            For k As Integer = 0 To mCount - 1
                '---Search Data first----
                strsql = "SELECT count(*)"
                strsql &= " FROM cHistory"
                strsql &= " Where RelNo=" & mRelNo
                strsql &= " And Dates=#" & Format(mDates(k), mdlCalibrationStation.LocaleDateFormat) & "#"
                mScalar = logOleDB.SelectSqlScalar(strsql)
                ' Counting rows with the same RelNo and reading date lets the loop skip readings
                ' already stored, so calling again for the same download adds only new dates. For
                ' example, with mCount 5 and three of those dates already saved under this header,
                ' only two rows are inserted.
                If mScalar = 0 Then
                    strsql = "SELECT MAX(SEQNO)+1"
                    strsql &= " FROM cHistory"
                    ' Detail sequence numbers come from cHistory's own maximum, independent of the
                    ' header numbering.
                    mScalar = logOleDB.SelectSqlScalar(strsql)
                    If (mScalar Is DBNull.Value) Then
                        mSeqNo = 1
                    Else
                        mSeqNo = CLng(mScalar)
                    End If
                    sqlstring = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    sqlstring &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    sqlstring &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                    sqlstring &= ") Values ("
                    sqlstring &= mSeqNo & ","
                    sqlstring &= mRelNo & ",'"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    ' cal log info added
                    If calDatePc <> #12/31/1899# Then

                        ' Only readings taken at or after calDatePc carry the cradle name,
                        ' calDatePc and err. An older reading from the same download gets the
                        ' empty values instead, so the cradle link applies only from that
                        ' calibration onward.
                        If mDates(k) >= calDatePc Then
                            ' WriteDates is the moment of saving, taken from Now(), while Dates is
                            ' the reading's own time from mDates.
                            sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                          Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, mdlCalibrationStation.LocaleDateFormat) & "#," & err & ","
                        Else
                            sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                          Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                      Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If


                    '----SAVE DATA -----
                    For m As Integer = 0 To SensorCount - 1
                        sqlstring &= "'" & Replace(GasLists(m).Names, "'", "''") & "','" & Replace(GasLists(m).FullScale, "'", "''") & "','" & Replace(GasLists(m).Digit, "'", "''") & "'," & _
                                     GasLists(m).Points & ",'" & _
                                     Replace(GasLists(m).Units, "'", "''") & "'," & _
                                     GasLists(m).Ratio & ","
                        ' Enabled is concatenated directly here, so it is written as the Boolean's
                        ' text rather than through IIf as in the header.
                        sqlstring &= GasLists(m).Enabled & ",'"
                        ' Before and After come from GasDataHist indexed by sensor first and
                        ' reading slot second, so the array must hold mCount slots for every
                        ' sensor.
                        sqlstring &= Replace(GasDataHist(m, k).Before, "'", "''") & "','" & _
                                     Replace(GasDataHist(m, k).After, "'", "''") & "',"
                        sqlstring &= GasLists(m).IR_Hi_FullScale & "," & _
                                     GasLists(m).IR_Hi_Chg & "," & _
                                     GasLists(m).IR_Hi_Point & ",'" & _
                                     Replace(GasLists(m).IR_Hi_Unit, "'", "''") & "'"
                        sqlstring &= IIf(m = SensorCount - 1, ");", ",")
                    Next
                    logOleDB.ExecuteSql(sqlstring)
                End If
            Next
        Else
            ' This bump-test branch mirrors the calibration one, but uses table bump, column
            ' Date_Pc in place of cal_Date_Pc, and an extra judge value per sensor.
            For k As Integer = 0 To mCount - 1
                strsql = "SELECT count(*)"
                strsql &= " FROM bump"
                strsql &= " Where RelNo=" & mRelNo
                strsql &= " And Dates=#" & Format(mDates(k), mdlCalibrationStation.LocaleDateFormat) & "#"
                mScalar = logOleDB.SelectSqlScalar(strsql)
                If mScalar = 0 Then
                    strsql = "SELECT MAX(SEQNO)+1"
                    strsql &= " FROM bump"
                    mScalar = logOleDB.SelectSqlScalar(strsql)
                    If (mScalar Is DBNull.Value) Then
                        mSeqNo = 1
                    Else
                        mSeqNo = CLng(mScalar)
                    End If
                    sqlstring = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    sqlstring &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    sqlstring &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                    sqlstring &= ") Values ("

                    sqlstring &= mSeqNo & ","
                    sqlstring &= mRelNo & ",'"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sqlstring &= mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    If calDatePc <> #12/31/1899# Then

                        If mDates(k) >= calDatePc Then
                            sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                          Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, mdlCalibrationStation.LocaleDateFormat) & "#," & err & ","
                        Else
                            sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                          Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sqlstring &= "#" & Format(Now(), LocaleDateFormat) & "#,#" & _
                                      Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                    '----SAVE DATA -----
                    For m As Integer = 0 To SensorCount - 1
                        sqlstring &= "'" & Replace(GasLists(m).Names, "'", "''") & "','" & Replace(GasLists(m).FullScale, "'", "''") & "','" & Replace(GasLists(m).Digit, "'", "''") & "'," & _
                                     GasLists(m).Points & ",'" & _
                                     Replace(GasLists(m).Units, "'", "''") & "'," & _
                                     GasLists(m).Ratio & ","
                        sqlstring &= GasLists(m).Enabled & ",'"
                        sqlstring &= Replace(GasDataHist(m, k).Before, "'", "''") & "','" & _
                                     Replace(GasDataHist(m, k).After, "'", "''") & "',"
                        ' BumpJudge is inserted unquoted right after After, in the Gas1Judge
                        ' position of the column list.
                        sqlstring &= GasDataHist(m, k).BumpJudge & ","
                        sqlstring &= GasLists(m).IR_Hi_FullScale & "," & _
                                     GasLists(m).IR_Hi_Chg & "," & _
                                     GasLists(m).IR_Hi_Point & ",'" & _
                                     Replace(GasLists(m).IR_Hi_Unit, "'", "''") & "'"
                        sqlstring &= IIf(m = SensorCount - 1, ");", ",")
                    Next
                    logOleDB.ExecuteSql(sqlstring)
                Else
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps a single latest-calibration row per serial number, user and station. The delete must
    ''' run before the insert, otherwise repeated calls would pile up rows for the same instrument.
    ''' Values are read from the device's register objects such as Name, FullScale and
    ''' LastCalibration rather than from GasLists, and pass through Val2SqlStr for formatting.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim mseqno As Long
        Dim strsql As String
        Dim mScalar As Object
        '----- Insert table cLatestHist --------
        ' Delete previous data first
        strsql = "Delete From cLatestHist Where "
        strsql &= " SerialNo=" & logOleDB.Val2SqlStr(Me.SerialNo)
        strsql &= " And UserID=" & logOleDB.Val2SqlStr(Me.User)
        strsql &= " And StationID =" & logOleDB.Val2SqlStr(Me.Station)
        logOleDB.ExecuteSql(strsql)
        '---Save new record into DB ----
        strsql = "SELECT MAX(SEQNO)+1"
        strsql &= " FROM cLatestHist"
        mScalar = logOleDB.SelectSqlScalar(strsql)
        If (mScalar Is DBNull.Value) Then
            mseqno = 1
        Else
            mseqno = CLng(mScalar)
        End If
        strsql = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        strsql &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        strsql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
        strsql &= ") Values ("
        strsql &= mseqno & "," & _
                    logOleDB.Val2SqlStr(User) & "," & _
                    logOleDB.Val2SqlStr(SerialNo) & "," & _
                    logOleDB.Val2SqlStr(Station) & ","
        ' WriteDates comes from Now() and CalLimit from CalibrationPeriodCheckMethod.Read.
        strsql &= "#" & Format(Now(), LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","

        ' This loop runs over SensorCmdCount, not the SensorCount used in InsertCalHist, so the
        ' number of value groups follows that count.
        For k As Integer = 0 To SensorCmdCount - 1
            strsql &= logOleDB.Val2SqlStr(Name.Read.Data(k)) & "," & _
                        logOleDB.Val2SqlStr(FullScale.Read.Data(k)) & "," & _
                        logOleDB.Val2SqlStr(Digit.Read.Data(k)) & "," & _
                        logOleDB.Val2SqlStr(Point.Read.Point(k)) & "," & _
                        logOleDB.Val2SqlStr(Unit.Read.Data(k)) & ","

            ' Only the first sensor stores its Ratio reading; every other sensor gets the fixed
            ' value -101.
            If k = 0 Then
                strsql &= logOleDB.Val2SqlStr(Ratio.Read.Data(k)) & ","
            Else
                strsql &= logOleDB.Val2SqlStr(-101) & ","
            End If
            ' A sensor is written as enabled when its ch2port entry is anything other than -1.
            strsql &= IIf(ch2port(k) <> -1, "True", "False") & ","
            strsql &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(k)) & ",#" & Format(LastCalibration.Read.CalDate(k), LocaleDateFormat) & "#,"
            strsql &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(k)) & "," & _
                        logOleDB.Val2SqlStr(LastCalibration.Read.After(k)) & ","

            ' The four IR high-range columns are not read from the device here and always get
            ' -101, with the unit column given as quoted text.
            strsql &= -101 & "," & -101 & "," & -101 & "," & _
                         "'" & -101 & "'" & _
                         IIf(k = SensorCmdCount - 1, ");", ",")
        Next
        logOleDB.ExecuteSql(strsql)
    End Sub
#End Region


End Class
