' Saves a gas detector's calibration or bump-test history to a database. It first finds or creates
' a header row in Log_Head, then adds one detail row per recorded date to cHistory for calibration
' or to bump for a bump test. GasBase.Sampling picks the mode: 0 means calibration history and any
' other value means bump test. Header fields come from GasBase and GasLists, and per-date readings
' come from mDates and GasDataHist. Every statement is built as text with the values joined in,
' and text values have their single quotes doubled.
Option Strict Off
Option Explicit On


Imports DockingE2.General
Imports DockingE2.mdlCalibrationStation
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseCommunication.SERIALPort
Imports DockingE2.m_Main.frmMain

Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' cradle and calDatePc only affect the detail rows; a calDatePc of #12/31/1899# is treated as
    ''' "no PC date", so those rows get a blank cradle, that same date and a process_err of 0.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)

        '履歴データをデータベースに保存
        Dim mySql As String, MyOleCmd As Object
        ' SortSq is both the header's SeqNo and the RelNo that ties every detail row to that
        ' header.
        Dim SortSq As Long
        ' HeadNo is the SeqNo for the detail row being inserted, fetched again for each new row.
        Dim HeadNo As Long
        Dim i As Integer
        Dim j As Integer

        ' The header type passed to CheckDuplicate matches the mode, and the same value is stored
        ' in Types below, so a later run can find this header again.
        If GasBase.Sampling = 0 Then
            SortSq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
        Else
            SortSq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        End If
        ' A negative result means no matching header exists, so one is inserted. Otherwise the
        ' returned number is reused as RelNo and no header is written.
        If SortSq < 0 Then
            '新規追加

            mySql = "SELECT MAX(SEQNO)+1"
            mySql = mySql & " FROM Log_Head"
            ' MAX(SEQNO)+1 returns NULL on an empty table, which arrives as DBNull and becomes 1.
            ' If the highest SeqNo is 41, the new header gets 42.
            MyOleCmd = logOleDB.SelectSqlScalar(mySql)
            If MyOleCmd Is System.DBNull.Value Then
                SortSq = 1
            Else
                SortSq = MyOleCmd
            End If

            ' Each Gas group has 20 columns. The sensor loop below appends 20 values per sensor in
            ' exactly this order, so any change to this list must be mirrored there.
            mySql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            mySql = mySql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            mySql = mySql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            mySql = mySql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            mySql = mySql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            mySql = mySql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            mySql = mySql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            mySql = mySql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            mySql = mySql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            mySql = mySql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            mySql = mySql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            mySql = mySql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            mySql = mySql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            mySql = mySql & ") Values ("
            mySql = mySql & SortSq & ","

            ' Names holds a fixed label that tells calibration headers from bump-test headers in
            ' the shared Log_Head table.
            If GasBase.Sampling = 0 Then
                mySql = mySql & "'Calibration Histories',"
            Else
                mySql = mySql & "'Bump Test',"
            End If
            ' Dates are wrapped in # as date literals, and LocaleDateFormat sets the text inside
            ' them.
            mySql = mySql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            mySql = mySql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            If GasBase.Sampling = 0 Then
                mySql = mySql & HeaderTypeEnums.enumHeadHistory & ","
            Else
                mySql = mySql & HeaderTypeEnums.enumHeadBumpTest & ","
            End If
            mySql = mySql & "'" & Replace(Model, "'", "''") & "',"
            mySql = mySql & RomNumber.Read & ","
            mySql = mySql & GasBase.Interval & ","
            mySql = mySql & GasBase.Sampling & ","
            mySql = mySql & "'-----',"
            mySql = mySql & GasBase.Dcount & ","
            mySql = mySql & GasBase.LunchBreak & ","
            mySql = mySql & GasBase.LEL_lo & ","
            mySql = mySql & GasBase.LEL_hi & ","
            mySql = mySql & GasBase.ppm_lo & ","
            mySql = mySql & GasBase.ppm_hi & ","
            mySql = mySql & GasBase.vol_lo & ","
            mySql = mySql & GasBase.vol_hi & ","

            ' For each sensor, an empty Name or Unit is written as a single space rather than an
            ' empty string. Names, Units and IR_Hi_Unit get their single quotes doubled.
            For i = 0 To SensorCount - 1
                mySql = mySql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(i).FullScale & "',"
                mySql = mySql & "'" & GasLists(i).Digit & "',"
                ' Enabled goes in as a bare True/False literal, not quoted text.
                mySql = mySql & IIf(GasLists(i).Enabled, "True", "False") & ","
                mySql = mySql & GasLists(i).Points & ","
                mySql = mySql & "'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(i).Max & "',"
                mySql = mySql & "'" & GasLists(i).Avr & "',"
                mySql = mySql & "'" & GasLists(i).Min & "',"
                mySql = mySql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                mySql = mySql & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"
                mySql = mySql & "'" & GasLists(i).Warning & "',"
                mySql = mySql & "'" & GasLists(i).Alarm & "',"
                mySql = mySql & "'" & GasLists(i).Stel & "',"
                mySql = mySql & "'" & GasLists(i).Twa & "',"
                ' Ratio and the three numeric IR_Hi values are appended unquoted.
                mySql = mySql & GasLists(i).Ratio & ","

                mySql = mySql & GasLists(i).IR_Hi_FullScale & ","
                mySql = mySql & GasLists(i).IR_Hi_Chg & ","
                mySql = mySql & GasLists(i).IR_Hi_Point & ","
                mySql = mySql & "'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                ' Every sensor but the last ends with a comma, and the last one closes the values
                ' list. With SensorCount 4, i = 0 to 2 append "," and i = 3 appends ");".
                mySql = mySql & IIf(i = SensorCount - 1, ");", ",")
            Next i

            ' Runs only when a new header was needed; an existing header is left unchanged.
            logOleDB.ExecuteSql(mySql)
        End If

        If GasBase.Sampling = 0 Then

            ' Each i is one recorded event: mDates(i) gives its date and GasDataHist(j, i) gives
            ' sensor j's readings for it.
            For i = 0 To mCount - 1

                'チェック
                mySql = "SELECT count(*)"
                ' A row is inserted only if no cHistory row has this RelNo and this exact date, so
                ' repeating the save adds nothing for dates already stored.
                mySql = mySql & " FROM cHistory"
                mySql = mySql & " Where RelNo=" & SortSq
                mySql = mySql & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                MyOleCmd = logOleDB.SelectSqlScalar(mySql)
                ' MyOleCmd is an Object, and comparing it with 0 works through late binding under
                ' Option Strict Off.
                If MyOleCmd = 0 Then
                    ' The detail SeqNo is numbered separately from the header's, using the same
                    ' MAX+1 rule and the same empty-table fallback to 1.
                    mySql = "SELECT MAX(SEQNO)+1"
                    mySql = mySql & " FROM cHistory"
                    MyOleCmd = logOleDB.SelectSqlScalar(mySql)
                    If MyOleCmd Is System.DBNull.Value Then
                        HeadNo = 1
                    Else
                        HeadNo = MyOleCmd
                    End If
                    'Insert文の生成
                    mySql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    mySql = mySql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"

                    mySql = mySql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    mySql = mySql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                    mySql = mySql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    mySql = mySql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                    mySql = mySql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    mySql = mySql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                    mySql = mySql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

                    mySql = mySql & ") Values ("
                    mySql = mySql & HeadNo & "," & SortSq & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    ' With a real calDatePc, only records dated on or after it get the cradle,
                    ' calDatePc and err. With calDatePc at 10:00, a 09:30 record gets blanks and a
                    ' 10:15 record gets the cradle values.
                    If Not calDatePc = #12/31/1899# Then

                        If mDates(i) >= calDatePc Then
                            ' WriteDates records the time the row is written (Now), while Dates
                            ' keeps the device's own record date.
                            mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If

                    ' Unlike the header, these detail values do not swap an empty Name or Unit for
                    ' a space. Points and Ratio are written as quoted text here.
                    For j = 0 To SensorCount - 1
                        mySql = mySql & "'" & Replace(GasLists(j).Names, "'", "''") & "',"
                        mySql = mySql & "'" & GasLists(j).FullScale & "',"
                        mySql = mySql & "'" & GasLists(j).Digit & "',"
                        mySql = mySql & "'" & GasLists(j).Points & "',"
                        mySql = mySql & "'" & Replace(GasLists(j).Units, "'", "''") & "',"
                        mySql = mySql & "'" & GasLists(j).Ratio & "',"
                        ' Enabled is joined directly, so it becomes the text True or False.
                        mySql = mySql & GasLists(j).Enabled & ","
                        ' Before and After are the readings of sensor j for event i, quoted as
                        ' text.
                        mySql = mySql & "'" & GasDataHist(j, i).Before & "',"
                        mySql = mySql & "'" & GasDataHist(j, i).After & "',"

                        mySql = mySql & GasLists(j).IR_Hi_FullScale & ","
                        mySql = mySql & GasLists(j).IR_Hi_Chg & ","
                        mySql = mySql & GasLists(j).IR_Hi_Point & ","
                        mySql = mySql & "'" & Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"

                        ' Closes the values list after the last sensor, the same way as in the
                        ' header statement.
                        mySql = mySql & IIf(j = SensorCount - 1, ");", ",")
                    Next j
                    ' Each date that passes the check gets its own statement, so rows are written
                    ' one at a time as the loop advances.
                    logOleDB.ExecuteSql(mySql)
                End If
            Next i
        Else
            ' Bump-test branch: it follows the calibration branch step for step but writes to the
            ' bump table.
            For i = 0 To mCount - 1

                'チェック
                mySql = "SELECT count(*)"
                ' The duplicate check runs against bump, so a calibration row with the same RelNo
                ' and date does not block this insert.
                mySql = mySql & " FROM bump"
                mySql = mySql & " Where RelNo=" & SortSq
                mySql = mySql & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
                MyOleCmd = logOleDB.SelectSqlScalar(mySql)
                If MyOleCmd = 0 Then
                    mySql = "SELECT MAX(SEQNO)+1"
                    mySql = mySql & " FROM bump"
                    MyOleCmd = logOleDB.SelectSqlScalar(mySql)
                    If MyOleCmd Is System.DBNull.Value Then
                        HeadNo = 1
                    Else
                        HeadNo = MyOleCmd
                    End If
                    'Insert文の生成
                    mySql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    mySql = mySql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"

                    mySql = mySql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

                    mySql = mySql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                    mySql = mySql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    mySql = mySql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                    mySql = mySql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    mySql = mySql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                    mySql = mySql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

                    mySql = mySql & ") Values ("
                    mySql = mySql & HeadNo & "," & SortSq & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    ' The same calDatePc rule applies as in the calibration branch: the no-date
                    ' value or an earlier record gets blank cradle data.
                    If Not calDatePc = #12/31/1899# Then

                        If mDates(i) >= calDatePc Then
                            mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If

                    For j = 0 To SensorCount - 1
                        mySql = mySql & "'" & Replace(GasLists(j).Names, "'", "''") & "',"
                        mySql = mySql & "'" & GasLists(j).FullScale & "',"
                        mySql = mySql & "'" & GasLists(j).Digit & "',"
                        mySql = mySql & "'" & GasLists(j).Points & "',"
                        mySql = mySql & "'" & Replace(GasLists(j).Units, "'", "''") & "',"
                        mySql = mySql & "'" & GasLists(j).Ratio & "',"
                        mySql = mySql & GasLists(j).Enabled & ","
                        mySql = mySql & "'" & GasDataHist(j, i).Before & "',"
                        mySql = mySql & "'" & GasDataHist(j, i).After & "',"
                        ' BumpJudge is appended unquoted, after After and before the IR_Hi values,
                        ' matching the GasnJudge position in the column list.
                        mySql = mySql & GasDataHist(j, i).BumpJudge & ","

                        mySql = mySql & GasLists(j).IR_Hi_FullScale & ","
                        mySql = mySql & GasLists(j).IR_Hi_Chg & ","
                        mySql = mySql & GasLists(j).IR_Hi_Point & ","
                        mySql = mySql & "'" & Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"

                        ' Closes the values list after the last sensor, as in the other two
                        ' statements.
                        mySql = mySql & IIf(j = SensorCount - 1, ");", ",")
                    Next j
                    ' Runs only when the count check found no existing bump row for this date.
                    logOleDB.ExecuteSql(mySql)
                Else
                End If


            Next i

        End If

    End Sub


End Class
