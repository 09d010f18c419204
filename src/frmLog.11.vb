' Fills the lvwPrintTest list view with bump-test history for printing, and sets its per-column
' print layout. prtTestLog builds one query from the path of the node selected in tvwHistory, the
' three filter checkboxes and an optional month. The query UNIONs the BUMP/LOG_HEAD records with
' the USB records, sorted by serial number and date. Each record becomes a block of three list
' rows: a header row with identity and per-gas summary, then two rows that hold a label in column
' 6 and one value per gas in the columns after it. m_PrintAttr is form-level state, resized to the
' column count and filled with widths and alignments.
Imports System.Data.OleDb
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads every matching record into lvwPrintTest and then sets m_PrintAttr for each column;
    ''' dateGroup carries the year in characters 0-3 and the month in characters 5-6, and an empty
    ''' dateGroup means no date limit.
    ''' </summary>
    Private Sub prtTestLog(ByVal dateGroup As String)
        Dim dbCon As General.OleDbCon = Nothing
        ' Read before the Try, so a tree with no selected node fails here before any connection is
        ' opened.
        Dim strSearch As String = tvwHistory.SelectedNode.FullPath
        Dim dataReader As System.Data.Common.DbDataReader
        Dim intCh As Short
        Dim lvwItem As ListViewItem
        Dim i As Short
        Dim sSql As String
        Dim sSql1 As String
        Dim sSql2 As String
        Dim lvswItem0 As ListViewItem.ListViewSubItem
        Dim iGasUnit As Integer
        Dim strTestItem As String
        Dim iLeftFormat As StringFormat
        Dim iRightFormat As StringFormat
        Dim iCenterFormat As StringFormat
        Dim strTmp As String
        Dim strFmt As String
        Dim sTestPoint As String
        Dim sUnit As String
        Dim fSet As Single
        Dim sGasDesit As String
        Dim sGasName As String
        Dim tmpSDate As Date
        Dim tmpEDate As Date
        Dim tmpDate As Date
        Dim strList() As String

        Try
            ' The connection stays open while the reader is consumed; the Finally block
            ' disconnects it on every path.
            dbCon = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            sSql = ""
            sSql1 = ""
            sSql2 = ""
            ' The tree path is consumed left to right, one "\"-separated segment per checked
            ' filter, in the order serial, station, user. With path ABC\S1\U9 and serial and
            ' station checked, serial gets ABC, the path becomes S1\U9, then station gets S1 and
            ' the path becomes U9.
            If chkSerialNo.Checked Then
                intCh = InStr(strSearch, "\")
                If intCh = 0 Then
                    ' No separator left, so the whole remainder is the value; emptying strSearch
                    ' gives any later checked filter an empty value.
                    sSql2 &= " AND CH.SERIALNO = '" & Replace(strSearch.Substring(0), "'", "''") & "'"
                    strSearch = ""
                Else
                    ' InStr is 1-based, so InStr - 1 is the 0-based count of characters before the
                    ' "\"; Mid then takes the text after it.
                    sSql2 &= " AND CH.SERIALNO = '" & Replace(strSearch.Substring(0, InStr(strSearch, "\") - 1), "'", "''") & "'"
                    strSearch = Mid(strSearch, InStr(strSearch, "\") + 1)
                End If
            End If
            If chkStationID.Checked Then
                intCh = InStr(strSearch, "\")
                If intCh = 0 Then
                    sSql2 &= " AND CH.STATIONID = '" & Replace(strSearch.Substring(0), "'", "''") & "'"
                    strSearch = ""
                Else
                    sSql2 &= " AND CH.STATIONID = '" & Replace(strSearch.Substring(0, InStr(strSearch, "\") - 1), "'", "''") & "'"
                    strSearch = Mid(strSearch, InStr(strSearch, "\") + 1)
                End If
            End If
            If chkUserID.Checked Then
                intCh = InStr(strSearch, "\")
                If intCh = 0 Then
                    sSql2 &= " AND CH.USERID = '" & Replace(strSearch.Substring(0), "'", "''") & "'"
                    strSearch = ""
                Else
                    sSql2 &= " AND CH.USERID = '" & Replace(strSearch.Substring(0, InStr(strSearch, "\") - 1), "'", "''") & "'"
                    strSearch = Mid(strSearch, InStr(strSearch, "\") + 1)
                End If
            End If

            strFmt = ""
            ' Column positions in this SELECT: 0-4 identity and date, 5 LUNCHBREAK, then six-wide
            ' groups starting at 6 (NAME), 12 (FULL), 18 (DESIT), 24 (POINT), 30 (UNIT), 36
            ' (RATIO), 42 (BEFORE), 48 (AFTER), 54 (JUDGE), 60, 66, 72, 78 (IRHIUNIT) and 84
            ' (ENABLE), with SEQNO at 90, which is 91 columns in all. The reading loop depends on
            ' these offsets.
            sSql1 = "SELECT"
            sSql1 &= " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
            sSql1 &= " CH.LUNCHBREAK,"
            sSql1 &= " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
            sSql1 &= " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
            sSql1 &= " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "     'DESIT for Polling time
            sSql1 &= " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "     'POINT for Calibration Type
            sSql1 &= " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
            sSql1 &= " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
            sSql1 &= " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
            sSql1 &= " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
            sSql1 &= " CH.GAS1JUDGE, CH.GAS2JUDGE, CH.GAS3JUDGE, CH.GAS4JUDGE, CH.GAS5JUDGE, CH.GAS6JUDGE, "       'Judgement
            sSql1 &= " CH.GAS1_IRHIFS, CH.GAS2_IRHIFS, CH.GAS3_IRHIFS, CH.GAS4_IRHIFS, CH.GAS5_IRHIFS, CH.GAS6_IRHIFS, "
            sSql1 &= " CH.GAS1_IRHICHG, CH.GAS2_IRHICHG, CH.GAS3_IRHICHG, CH.GAS4_IRHICHG, CH.GAS5_IRHICHG, CH.GAS6_IRHICHG, "  'Data Change for "EJECTED" gases
            sSql1 &= " CH.GAS1_IRHIPNT, CH.GAS2_IRHIPNT, CH.GAS3_IRHIPNT, CH.GAS4_IRHIPNT, CH.GAS5_IRHIPNT, CH.GAS6_IRHIPNT, "
            sSql1 &= " CH.GAS1_IRHIUNIT, CH.GAS2_IRHIUNIT, CH.GAS3_IRHIUNIT, CH.GAS4_IRHIUNIT, CH.GAS5_IRHIUNIT, CH.GAS6_IRHIUNIT, "
            sSql1 &= " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
            sSql1 &= " CH.SEQNO "
            sSql1 &= " FROM BUMP AS CH, LOG_HEAD AS LH"
            sSql1 &= " WHERE "
            sSql1 &= " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "

            ' A row is filtered on DATES when DATE_PC holds the fixed date literal, and on DATE_PC
            ' otherwise, so each row is tested against just one of the two date columns.
            sSql = sSql1
            sSql &= " AND (CH.DATE_PC = #12/31/1899#"
            If dateGroup <> "" Then
                ' Format "s" gives the sortable form yyyy-MM-ddTHH:mm:ss, and Substring(0, 10)
                ' keeps only the date part. The range runs from the 1st of the month up to, but
                ' not including, the 1st of the next month, and AddMonths(1) rolls month 12 into
                ' January of the following year.
                sSql &= "AND CH.DATES >= #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & _
                        "# AND CH.DATES < #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            sSql &= " OR CH.DATE_PC <> #12/31/1899#"
            If dateGroup <> "" Then
                sSql &= "AND CH.DATE_PC >= #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & _
                        "# AND CH.DATE_PC < #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If
            sSql &= ")"
            ' Both halves use the alias CH, so the same filter text from sSql2 is appended to each
            ' SELECT.
            If sSql2 <> "" Then sSql &= sSql2
            ' UNION needs matching column counts: the USB SELECT also yields 91 columns (5
            ' identity, JUDGE, 24 gas fields, 18 CAL_BEFORE/FULLSCALE/RESULTTIME and 43 empty
            ' strings).
            sSql &= " UNION "
            sSql &= "SELECT"
            sSql &= " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, "
            sSql &= " JUDGE,"
            sSql &= " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1,"
            sSql &= " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2,"
            sSql &= " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3,"
            sSql &= " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4,"
            sSql &= " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5,"
            sSql &= " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6,"
            sSql &= " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
            sSql &= " FULLSCALE1, FULLSCALE2, FULLSCALE3, FULLSCALE4, FULLSCALE5, FULLSCALE6, "
            sSql &= " RESULTTIME1, RESULTTIME2, RESULTTIME3, RESULTTIME4, RESULTTIME5, RESULTTIME6, "
            ' The empty literals fill positions 48-90 so the column count lines up with the BUMP
            ' SELECT.
            sSql &= " '','','','','','','','','','','','','',"
            sSql &= " '','','','','','','','','','',"
            sSql &= " '','','','','','','','','','',"
            sSql &= " '','','','','','','','','','' "
            sSql &= " FROM USB CH"
            sSql &= " WHERE ITEM = 'BUMP TEST' "
            If dateGroup <> "" Then
                sSql &= " AND TIMEDATE >= #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & _
                        "# AND TIMEDATE < #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If
            If sSql2 <> "" Then sSql &= sSql2
            ' Sorting on serial number and LOGDATE keeps each instrument's records together in
            ' time order in the printed list.
            sSql &= " ORDER BY CH.SERIALNO, LOGDATE"

            dataReader = dbCon.SelectSql(sSql)

            lvwItem = Nothing
            lvswItem0 = New ListViewItem.ListViewSubItem 'to avoid error when it's used as byref'

            With lvwPrintTest
                ' Sized to the current column count; Preserve keeps attributes that were already
                ' set for existing columns.
                ReDim Preserve m_PrintAttr(0 To .Columns.Count - 1)

                ' Suspends repainting while many rows are added; EndUpdate below resumes it.
                .BeginUpdate()
                .Items.Clear()
                While dataReader.Read
                    lvwItem = .Items.Add(dataReader.GetValue(0))  '0 SERIALNO'
                    lvwItem.SubItems.Add(dataReader.GetValue(1))  '1 STATIONID'
                    lvwItem.SubItems.Add(dataReader.GetValue(2))  '2 USERID'
                    lvwItem.SubItems.Add(dataReader.GetValue(3))  '3 MODEL'
                    lvwItem.SubItems.Add(Format(dataReader.GetValue(4), "G"))  '4 LOGDATE'
                    ' The layout is chosen by whether column 5 is numeric, not by which SELECT
                    ' produced the row; a numeric value takes the six-gas layout, and anything
                    ' else takes the USB layout in the Else branch.
                    If IsNumeric(dataReader.GetValue(5)) Then     'LUNCHBREAK'
                        strTmp = ""
                        ' Column 90 is passed to SimpleJudge: result 0 gives FAIL, 1 gives PASS, 2
                        ' gives PASS & FAIL, and any other result leaves the cell blank.
                        Select Case SimpleJudge(dataReader.GetValue(90), 6)  '5 Judgement'
                            Case 0 : strTmp = "FAIL"
                            Case 1 : strTmp = "PASS"
                            Case 2 : strTmp = "PASS & FAIL"
                        End Select
                        lvwItem.SubItems.Add(strTmp)
                        lvwItem.SubItems.Add(g_ClsAppMessage.GetMessage("String101"))
                        ' i is both the data column of the gas name (6 onward) and the position of
                        ' the gas's own cell; the other offsets add i - 6 to reach the same gas in
                        ' each six-wide group.
                        For i = 6 To LVM_HISTORY_ID_COL     'GASNAME1..6'
                            ' Or and OrElse bind left to right as (disabled Or null) OrElse -101,
                            ' so the -101 comparison is skipped once a null BEFORE value has
                            ' already made the test true. A disabled gas, a null value or -101
                            ' gives a blank cell.
                            If dataReader.GetValue(84 + (i - 6)) = False _
                            Or dataReader.GetValue(42 + (i - 6)) Is DBNull.Value _
                            OrElse dataReader.GetValue(42 + (i - 6)) = -101 Then
                                lvwItem.SubItems.Add("")
                            Else
                                strFmt = g_ClsOther.GasValueFormat(dataReader.GetValue(24 + (i - 6)))
                                fSet = dataReader.GetValue(LVM_HISTORY_LOGNO_COL + (i - 6))
                                ' Produces name(setpoint unit), with the setpoint formatted by the
                                ' pattern that GasValueFormat returns for the POINT column.
                                strTmp = dataReader.GetValue(i) & _
                                             "(" & Format(fSet, strFmt) & _
                                             dataReader.GetValue(30 + (i - 6)) & _
                                             ")"
                                lvwItem.SubItems.Add(strTmp)
                            End If

                        Next
                        '--------------------------------------------------------
                        '   blank line
                        lvwItem = .Items.Add("")
                        ' Columns 0-5 stay empty, so the label lands in column 6 and each gas
                        ' value falls under that gas's cell in the header row.
                        For i = 1 To 5
                            lvwItem.SubItems.Add("")
                        Next
                        ' Holds the MODEL column (3); the EAGLE2 comparison below is made against
                        ' the model.
                        sGasName = dataReader.GetValue(3)
                        '--------------------------------------------------------
                        'Calibration Before' 
                        lvwItem.SubItems.Add(g_ClsAppMessage.GetMessage("String104"))
                        For i = 42 To 47
                            ' The unit code comes from the RATIO column only for EAGLE2 rows whose
                            ' value in the LOGNO-offset column is above zero; in every other case
                            ' it is 0.
                            If sGasName = "EAGLE2" Then
                                If dataReader.GetValue(LVM_HISTORY_LOGNO_COL + (i - 42)) > 0 Then
                                    iGasUnit = dataReader.GetValue(36 + (i - 42))
                                Else
                                    iGasUnit = 0
                                End If
                            Else
                                iGasUnit = 0
                            End If
                            If dataReader.GetValue(84 + (i - 42)) = False _
                            Or dataReader.GetValue(i) Is DBNull.Value _
                            OrElse dataReader.GetValue(i) = -101 Then
                                strTmp = ""
                            ElseIf dataReader.GetValue(48 + (i - 42)) < -3 Then
                                strTmp = "---"
                            Else
                                strTmp = g_ClsOther.DigitToFormat2(dataReader.GetValue(i), _
                                            dataReader.GetValue(18 + (i - 42)))
                            End If
                            ' The unit is appended only when the formatted text is numeric, so
                            ' blanks and "---" stay bare.
                            If IsNumeric(strTmp) Then
                                strTmp = strTmp & _
                                         g_ClsOther.UnitStr(-173, iGasUnit, dataReader.GetValue(i), dataReader.GetValue(LVM_HISTORY_LOGNO_COL + (i - 42)), _
                                                            g_ClsStringHandler.DBNull2NullStr(dataReader.GetValue(78 + (i - 42))), dataReader.GetValue(30 + (i - 42)), False)
                            End If
                            lvwItem.SubItems.Add(strTmp)
                        Next
                        '---------------------------------------------------------
                        '   blank line'
                        lvwItem = .Items.Add("")
                        For i = 1 To 5
                            lvwItem.SubItems.Add("")
                        Next
                        'Calibration After' 
                        lvwItem.SubItems.Add(g_ClsAppMessage.GetMessage("String103"))

                        For i = 48 To 53
                            If sGasName = "EAGLE2" Then
                                If dataReader.GetValue(LVM_HISTORY_LOGNO_COL + (i - 48)) > 0 Then
                                    iGasUnit = dataReader.GetValue(36 + (i - 48))
                                Else
                                    iGasUnit = 0
                                End If
                            Else
                                iGasUnit = 0
                            End If
                            If dataReader.GetValue(84 + (i - 48)) = False _
                            Or dataReader.GetValue(i) Is DBNull.Value _
                            OrElse dataReader.GetValue(i) = -101 Then
                                strTmp = ""
                            ElseIf dataReader.GetValue(i) < -3 Then
                                ' Codes below -3 map to text: -4 FLOW, -5 COMM, -6 ZERO, and any
                                ' other value such as -7 shows ERROR.
                                Select Case CInt(dataReader.GetValue(i))
                                    Case -4 : strTmp = "FLOW"
                                    Case -5 : strTmp = "COMM"
                                    Case -6 : strTmp = "ZERO"
                                    Case Else : strTmp = "ERROR"
                                End Select
                            Else
                                strTmp = g_ClsOther.DigitToFormat2(dataReader.GetValue(i), _
                                                                   dataReader.GetValue(18 + (i - 48)))
                                If IsNumeric(strTmp) Then
                                    strTmp = strTmp & _
                                             g_ClsOther.UnitStr(-173, iGasUnit, dataReader.GetValue(i), dataReader.GetValue(LVM_HISTORY_LOGNO_COL + (i - 48)), _
                                                                g_ClsStringHandler.DBNull2NullStr(dataReader.GetValue(78 + (i - 48))), dataReader.GetValue(30 + (i - 48)), False)

                                End If
                            End If
                            ' The IsNot DBNull check guards the comparison; a JUDGE value equal to
                            ' RELAY_ON marks the after value with a trailing "*".
                            If dataReader.GetValue(54 + (i - 48)) IsNot DBNull.Value _
                            AndAlso dataReader.GetValue(54 + (i - 48)) = enuRegCode.RELAY_ON Then
                                lvwItem.SubItems.Add(strTmp & "*")
                            Else
                                lvwItem.SubItems.Add(strTmp)
                            End If
                        Next
                    Else
                        '------------------------------------------------------
                        lvwItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(dataReader.GetValue(5)))
                        ' USB rows reuse the same three-row block, with the labels Gas, Test Gas
                        ' and Test Result in column 6.
                        lvwItem.SubItems.Add("Gas")
                        ' USB fields come in groups of four per gas (name, concentration, before,
                        ' result), so a step of 4 visits 6, 10, ... 26 for the six names.
                        For i = 6 To 26 Step 4
                            lvwItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(dataReader.GetValue(i)))
                        Next
                        '- blank line
                        lvwItem = .Items.Add("")
                        For i = 1 To 5
                            lvwItem.SubItems.Add("")
                        Next
                        lvwItem.SubItems.Add("Test Gas")
                        For i = 7 To 27 Step 4
                            lvwItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(dataReader.GetValue(i)))
                        Next
                        '- blank line
                        lvwItem = .Items.Add("")
                        For i = 1 To 5
                            lvwItem.SubItems.Add("")
                        Next
                        lvwItem.SubItems.Add("Test Result")
                        For i = 8 To 28 Step 4
                            ' The RESULT field follows its BUMP_BEFORE field (i + 1); a FAIL
                            ' result marks the value with "*".
                            If g_ClsStringHandler.DBNull2NA(dataReader.GetValue(i + 1)) = "FAIL" Then
                                lvwItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(dataReader.GetValue(i) & "*"))
                            Else
                                lvwItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(dataReader.GetValue(i)))
                            End If
                        Next
                    End If
                End While

                ' Closed here, after every row is read and before the column attributes are set.
                dataReader.Close()

                iLeftFormat = New StringFormat
                iLeftFormat.Alignment = StringAlignment.Near

                iRightFormat = New StringFormat
                iRightFormat.Alignment = StringAlignment.Far

                iCenterFormat = New StringFormat
                iCenterFormat.Alignment = StringAlignment.Center

                lvwPrintTest.Font = m_fntCalTest

                ' Columns 0-6 get fixed widths; every column after 6 gets width 75 and a name
                ' built from its index, for example column 7 becomes "Channel 7".
                For i = 0 To .Columns.Count - 1

                    If i > 6 Then
                        m_PrintAttr(i).ColumnName = "Channel " & i
                        m_PrintAttr(i).Width = 75
                    ElseIf i = 0 Then
                        m_PrintAttr(i).Width = 110
                    ElseIf i = 1 Then
                        m_PrintAttr(i).Width = 95
                    ElseIf i = 2 Then
                        m_PrintAttr(i).Width = 95
                    ElseIf i = 3 Then
                        m_PrintAttr(i).Width = 55
                    ElseIf i = 4 Then
                        m_PrintAttr(i).Width = 110
                    ElseIf i = 5 Then
                        m_PrintAttr(i).Width = 65
                    ElseIf i = 6 Then
                        m_PrintAttr(i).Width = 68
                    End If

                    ' The print alignment follows each list column's TextAlign; the three
                    ' StringFormat objects are shared by all columns with the same alignment.
                    Select Case .Columns.Item(i).TextAlign
                        Case HorizontalAlignment.Center
                            m_PrintAttr(i).StrFormat = iCenterFormat
                        Case HorizontalAlignment.Left
                            m_PrintAttr(i).StrFormat = iLeftFormat
                        Case HorizontalAlignment.Right
                            m_PrintAttr(i).StrFormat = iRightFormat
                    End Select

                Next i

                .EndUpdate()
            End With
        Finally
            ' Runs even when the query or the reading fails, so the connection is released
            ' whenever it was created.
            If dbCon IsNot Nothing Then dbCon.Disconnect()

        End Try
    End Sub
End Class
