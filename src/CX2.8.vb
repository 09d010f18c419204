' Writes a CX2 device's calibration or bump-test results into a log database through OleDbCon.
' InsertCalHist finds or creates a Log_Head header row, then adds one detail row for each recorded
' date in mDates to cHistory or bump, skipping dates already stored under that header.
' GasBase.Sampling picks the branch: 0 means calibration history, and any other value means bump
' test. InsertLastCalHist replaces the cLatestHist row for the current serial number, user and
' station with values read back from the device. Both methods build SQL by concatenation with
' #date# literals and take each new SeqNo as MAX(SEQNO)+1, falling back to 1 on an empty table.
Imports System.Windows.Forms
Imports DockingE2.General
Imports DockingE2.BaseCommunication
Partial Public Class CX2
    Inherits BaseDevice

    ' ----------------------------------------------------------------------
    ' Insert records in history log
    ' Parameter~ cradle ID--The ID of the cradle that is used to do a cal and cal date from PC
    '------------------------------------------------------------------------------
    
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        ' Reads header data from GasBase, sensor settings from GasLists and per-date readings from
        ' GasDataHist and mDates, all of which must be filled before the call; cradle and
        ' calDatePc only reach the detail rows.
        Dim i As Integer
        Dim relnoHist As Long
        Dim strSQL As String
        Dim objx As Object
        Dim strSQL2 As String
        Dim j As Integer, i2 As Integer
        Dim objx2 As Object
        Dim strSQL3 As String
        Dim lastSEQNO As Long

        ' The header lookup uses the same Sampling test as the detail branch below, so calibration
        ' and bump rows never share a header.
        If GasBase.Sampling = 0 Then 'History
            relnoHist = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
        Else
            relnoHist = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        End If
        ' A negative value from CheckDuplicate makes a new header; any other value is taken as the
        ' SeqNo of an existing header and reused as RelNo for the details.
        If relnoHist < 0 Then
            strSQL2 = "SELECT MAX(SEQNO)+1"
            strSQL2 = strSQL2 & " FROM Log_Head"
            objx = logOleDB.SelectSqlScalar(strSQL2)
            ' An empty Log_Head makes MAX(SEQNO)+1 return DBNull, so numbering starts at 1; if the
            ' largest SeqNo is 41, the new header gets 42.
            If objx Is System.DBNull.Value Then
                relnoHist = 1
            Else
                relnoHist = CLng(objx)
            End If

            ' The column list names only Gas1 and Gas2 groups, so the sensor loop below supplies a
            ' matching number of values only when SensorCount is 2.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSQL = strSQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSQL = strSQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit"
            strSQL = strSQL & ") Values ("
            strSQL = strSQL & CStr(relnoHist) & ","

            If GasBase.Sampling = 0 Then 'History
                strSQL = strSQL & "'Calibration Histories',"
            Else
                strSQL = strSQL & "'Bump Test',"
            End If

            ' Dates and Last both start as the current time; later calls for the same header move
            ' only Last forward.
            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' The Types column gets 3 for calibration histories and 10 for bump tests, matching
            ' the Names text chosen above.
            If GasBase.Sampling = 0 Then
                strSQL = strSQL & CStr(3) & ","   'Histories
            Else
                strSQL = strSQL & CStr(10) & ","  ' bump
            End If
            strSQL = strSQL & "'" & Replace(Model, "'", "''") & "',"
            strSQL = strSQL & CStr(RomNumber.Read) & ","  '*** Different
            strSQL = strSQL & CStr(GasBase.Interval) & ","
            strSQL = strSQL & CStr(GasBase.Sampling) & ","
            ' FolderID is always written as the fixed text '-----' here.
            strSQL = strSQL & "'-----'" & ","
            strSQL = strSQL & CStr(GasBase.Dcount) & ","
            strSQL = strSQL & CStr(GasBase.LunchBreak) & ","
            strSQL = strSQL & CStr(GasBase.LEL_lo) & ","
            strSQL = strSQL & CStr(GasBase.LEL_hi) & ","
            strSQL = strSQL & CStr(GasBase.ppm_lo) & ","
            strSQL = strSQL & CStr(GasBase.ppm_hi) & ","
            strSQL = strSQL & CStr(GasBase.vol_lo) & ","
            strSQL = strSQL & CStr(GasBase.vol_hi) & ","

            ' Each pass appends one Gas group of 15 values in the same order as its columns.
            For i = 0 To SensorCount - 1
                ' An empty gas name or unit is stored as a single space rather than an empty
                ' string.
                strSQL = strSQL & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                strSQL = strSQL & CStr(GasLists(i).Points) & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                strSQL = strSQL & CStr(GasLists(i).Max) & "','" & CStr(GasLists(i).Avr) & "','" & CStr(GasLists(i).Min) & "',"
                strSQL = strSQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                strSQL = strSQL & CStr(GasLists(i).Warning) & "','" & CStr(GasLists(i).Alarm) & "','" & CStr(GasLists(i).Stel) & "','" & CStr(GasLists(i).Twa) & "'," & CStr(GasLists(i).Ratio) & ","
                strSQL = strSQL & CStr(GasLists(i).IR_Hi_FullScale) & "," & CStr(GasLists(i).IR_Hi_Chg) & "," & CStr(GasLists(i).IR_Hi_Point) & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                ' The last sensor closes the VALUES list with ");" instead of a separator comma.
                strSQL = strSQL & IIf(i = (SensorCount - 1), ");", ",")
            Next i
            logOleDB.ExecuteSql(strSQL)

        Else
            ' For an existing header only the Last timestamp changes; its stored sensor settings
            ' keep their first values.
            strSQL = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & CStr(relnoHist)
            logOleDB.ExecuteSql(strSQL)
        End If

        ' Each index i2 pairs mDates(i2) with column i2 of GasDataHist, so both must hold at least
        ' mCount entries.
        If GasBase.Sampling = 0 Then 'History
            For i2 = 0 To mCount - 1
                strSQL3 = "SELECT count(*)"
                strSQL3 = strSQL3 & " FROM cHistory"
                strSQL3 = strSQL3 & " Where RelNo=" & CStr(relnoHist)
                ' A date already stored under this RelNo is skipped, so repeating the call with
                ' the same data adds no duplicate rows.
                strSQL3 = strSQL3 & " And Dates=#" & Format(mDates(i2), LocaleDateFormat) & "#"
                objx2 = logOleDB.SelectSqlScalar(strSQL3)
                ' Only a zero count leads to an insert, and the detail SeqNo is taken from
                ' cHistory's own maximum, separate from Log_Head's numbering.
                If objx2 = 0 Then
                    strSQL3 = "SELECT MAX(SEQNO)+1"
                    strSQL3 = strSQL3 & " FROM cHistory"
                    objx2 = logOleDB.SelectSqlScalar(strSQL3)
                    If objx2 Is System.DBNull.Value Then
                        lastSEQNO = 1
                    Else
                        lastSEQNO = CLng(objx2)
                    End If

                    strSQL = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    strSQL = strSQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                    strSQL = strSQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit"
                    strSQL = strSQL & ") Values ("
                    '297-422 print history with calibration date
                    strSQL = strSQL & CStr(lastSEQNO) & "," & CStr(relnoHist) & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    ' #12/31/1899# marks that no PC calibration date was given. Cradle, calDatePc
                    ' and the err value are written only for readings dated on or after calDatePc;
                    ' earlier readings, or calls with no date, get an empty cradle, the same
                    ' marker date and 0.
                    If (calDatePc <> #12/31/1899#) Then
                        If mDates(i2) >= calDatePc Then
                            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                    For i = 0 To SensorCount - 1
                        ' Unlike the header insert, an empty name or unit is stored as an empty
                        ' string here.
                        strSQL = strSQL & "'" & Replace(GasLists(i).Names, "'", "''") & "','" & CStr(GasLists(i).FullScale) & "','" & CStr(GasLists(i).Digit) & "'," & CStr(GasLists(i).Points) & ",'"
                        strSQL = strSQL & Replace(GasLists(i).Units, "'", "''") & "'," & CStr(GasLists(i).Ratio) & ","
                        ' Enabled is written with CStr, so the literal becomes True or False;
                        ' Before and After come from GasDataHist for sensor i at date index i2.
                        strSQL = strSQL & CStr(GasLists(i).Enabled) & ",'" & CStr(GasDataHist(i, i2).Before) & "','" & CStr(GasDataHist(i, i2).After) & "',"
                        strSQL = strSQL & CStr(GasLists(i).IR_Hi_FullScale) & "," & CStr(GasLists(i).IR_Hi_Chg) & "," & CStr(GasLists(i).IR_Hi_Point) & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                        strSQL = strSQL & IIf(i = (SensorCount - 1), ");", ",")
                    Next
                    logOleDB.ExecuteSql(strSQL)

                End If
            Next i2
        Else
            ' The bump branch follows the same per-date duplicate check and SeqNo rule, using the
            ' bump table.
            For i2 = 0 To mCount - 1
                strSQL3 = "SELECT count(*)"
                strSQL3 = strSQL3 & " FROM bump"
                strSQL3 = strSQL3 & " Where RelNo=" & CStr(relnoHist)
                strSQL3 = strSQL3 & " And Dates=#" & Format(mDates(i2), LocaleDateFormat) & "#"
                objx2 = logOleDB.SelectSqlScalar(strSQL3)
                ' A zero count means this date is new under the header and needs a row.
                If objx2 = 0 Then
                    strSQL3 = "SELECT MAX(SEQNO)+1"
                    strSQL3 = strSQL3 & " FROM bump"
                    objx2 = logOleDB.SelectSqlScalar(strSQL3)
                    If objx2 Is System.DBNull.Value Then
                        lastSEQNO = 1
                    Else
                        lastSEQNO = CLng(objx2)
                    End If
                    ' Bump rows use the column Date_Pc where cHistory uses cal_Date_Pc, and they
                    ' carry a Judge column per gas instead of the IR high-range columns.
                    strSQL = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    strSQL = strSQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge"
                    strSQL = strSQL & ") Values ("
                    'insert date_pc and cradle
                    strSQL = strSQL & CStr(lastSEQNO) & "," & CStr(relnoHist) & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    ' The same rule as the history branch: the cradle and PC date only go on
                    ' readings at or after calDatePc.
                    If (calDatePc <> #12/31/1899#) Then
                        If mDates(i2) >= calDatePc Then
                            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i2), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If


                    For i = 0 To SensorCount - 1
                        strSQL = strSQL & "'" & Replace(GasLists(i).Names, "'", "''") & "','" & CStr(GasLists(i).FullScale) & "','" & CStr(GasLists(i).Digit) & "'," & CStr(GasLists(i).Points) & ",'"
                        strSQL = strSQL & Replace(GasLists(i).Units, "'", "''") & "'," & CStr(GasLists(i).Ratio) & ","
                        strSQL = strSQL & CStr(GasLists(i).Enabled) & ",'" & CStr(GasDataHist(i, i2).Before) & "','" & CStr(GasDataHist(i, i2).After) & "',"
                        ' BumpJudge is appended without quotes, so its string form must be a valid
                        ' SQL literal for the Judge column.
                        strSQL = strSQL & CStr(GasDataHist(i, i2).BumpJudge)
                        strSQL = strSQL & IIf(i = (SensorCount - 1), ");", ",")
                    Next i
                    logOleDB.ExecuteSql(strSQL)

                End If
            Next i2
        End If

    End Sub
    ''' <summary>
    ''' Keeps one current record per serial number, user and station, built from the device's Read
    ''' values rather than the GasBase and GasLists snapshot used by InsertCalHist.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim strSQL As String
        Dim lastSEQNO As Long
        Dim i As Integer
        Dim objx As Object
        '>>>update latest data as new cal record
        strSQL = "Delete From cLatestHist Where "
        ' Removing the old row first is what keeps a single latest row for this serial, user and
        ' station; without it each call would add another row.
        strSQL = strSQL & " SerialNo='" & g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "'"
        strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(strSQL)

        ' The new SeqNo is computed after the delete, so removing the row that held the largest
        ' SeqNo lets that number be reused.
        strSQL = "SELECT MAX(SEQNO)+1"
        strSQL = strSQL & " FROM cLatestHist"
        objx = logOleDB.SelectSqlScalar(strSQL)
        If objx Is System.DBNull.Value Then
            lastSEQNO = 1
        Else
            lastSEQNO = CLng(objx)
        End If

        strSQL = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        strSQL = strSQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After"
        strSQL = strSQL & ") Values ("
        strSQL = strSQL & CStr(lastSEQNO) & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "','" & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        ' CalLimit takes the calibration period check setting read from the device.
        strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","
        ' The loop runs over SensorCmdCount and relies on Val2SqlStr to quote and format each
        ' value, so each pass yields exactly 12 values for one Gas group.
        For i = 0 To SensorCmdCount - 1
            strSQL = strSQL & logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(FullScale.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            ' A real ratio is stored only for the first sensor; every later sensor gets -101 in
            ' its Ratio column.
            If (i = 0) Then
                strSQL = strSQL & logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
            Else
                strSQL = strSQL & logOleDB.Val2SqlStr(-101) & ","
            End If
            ' A sensor counts as enabled when ch2port maps its index to a port, meaning any result
            ' other than -1.
            strSQL = strSQL & IIf(ch2port(CShort(i)) <> -1, "True", "False") & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i)) & ","
            ' CalDate, Before and After all come from the last calibration data read from the
            ' device for that sensor index.
            strSQL = strSQL & "#" & Format(LastCalibration.Read.CalDate(i), LocaleDateFormat) & "#,"
            strSQL = strSQL & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(LastCalibration.Read.After(i))
            ' The final sensor closes the statement; the column list again names two gas groups,
            ' so SensorCmdCount must be 2 for the insert to line up.
            strSQL = strSQL & IIf(i = (SensorCmdCount - 1), ");", ",")
        Next
        logOleDB.ExecuteSql(strSQL)
    End Sub
End Class
