' Builds the calibration log for the print list view by running one UNION query over three sources
' and turning each returned record into several list rows. The selected tree node's path supplies
' the serial, station and user filters, and dateGroup optionally limits every source to one
' calendar month. Both CHISTORY halves of the query and the USB half return 85 columns in the same
' positions, so a single reader loop handles them all. The loop picks the layout from column 5:
' numeric values get three rows of values formatted through g_ClsOther, and anything else gets raw
' USB values. Once the rows are filled, m_PrintAttr receives a width, a name and an alignment
' format for each list column.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "LOG - DATABASE - CAL"

    ''' <summary>
    ''' dateGroup is either empty, which means no date limit, or text with the year in characters
    ''' 1-4 and the month in characters 6-7. Results replace the contents of lvwPrint, and
    ''' m_PrintAttr is sized to lvwPrint's column count. There is no Catch, so database or
    ''' conversion errors reach the caller after the connection is closed.
    ''' </summary>
    Private Sub prtCalLog(ByVal dateGroup As String)
        'DB Obj
        Dim dbObj As OleDbCon = Nothing

        Dim rs As System.Data.Common.DbDataReader
        Dim sState As String

        Dim iIndex As Short
        ' A node must be selected in tvwHistory before this is called, because this line runs
        ' outside the Try. FullPath joins the node texts with a backslash, the TreeView default
        ' separator, which the filter parsing below splits on.
        Dim SelectedItemQuery As String = tvwHistory.SelectedNode.FullPath
        Dim newItem As ListViewItem
        Dim strQuery As String
        Dim strCondition As String
        Dim colTmp As ListViewItem.ListViewSubItem

        Dim nRangeMin As Integer
        Dim strGasRange As String

        Dim strInStr As String

        Dim fGasValue As Single
        Dim strGasValue As String

        Dim strCellValue As String

        Dim enumUnit As Short
        Dim tmpdate As DateTime
        Dim tmpdate_1month As DateTime
        Dim arrQuery() As String

        Dim liMin As Short

        Try
            ' The connection is opened first so that the Finally block can disconnect it whenever
            ' it was created, even if a later step throws.
            dbObj = New OleDbCon(g_Setting.DataLocation, "l:y:egt2@", 1000, 10)

            strQuery = "" 'query accumulation area.
            strInStr = "" 'query accumulation area.
            strCondition = "" 'condition of calibrationg.

            'search Condition... if there is search condition.
            If (chkSerialNo.Checked = True) Then 'No.
                ' Each checked filter takes the next backslash-separated segment of the path, in
                ' the fixed order serial, station, user. For example, with path "A\B\C" and serial
                ' and station checked, SERIALNO = 'A' and STATIONID = 'B', and "C" is left unused.
                liMin = VB.InStr(SelectedItemQuery, "\")
                If liMin = 0 Then
                    ' With no separator left, the whole remaining text is the value and the path
                    ' is emptied, so any filter checked after this one compares against an empty
                    ' string. Single quotes are doubled so that the value stays inside the SQL
                    ' string literal.
                    strCondition = strCondition & " AND CH.SERIALNO = '" & SelectedItemQuery.Substring(0).Replace("'", "''") & "'"
                    SelectedItemQuery = ""
                Else
                    ' InStr is 1-based, so position minus 1 is the length of the text before the
                    ' backslash, and Mid from position plus 1 is the rest of the path.
                    strCondition = strCondition & " AND CH.SERIALNO = '" & SelectedItemQuery.Substring(0, VB.InStr(SelectedItemQuery, "\") - 1).Replace("'", "''") & "'"
                    SelectedItemQuery = VB.Mid(SelectedItemQuery, VB.InStr(SelectedItemQuery, "\") + 1)
                End If
            End If

            ' Station ID takes whichever segment the serial filter left, which is the first
            ' segment if serial is unchecked.
            If (chkStationID.Checked = True) Then 'Station ID
                liMin = VB.InStr(SelectedItemQuery, "\")
                If liMin = 0 Then
                    strCondition = strCondition & " AND CH.STATIONID = '" & SelectedItemQuery.Substring(0).Replace("'", "''") & "'"
                    SelectedItemQuery = ""
                Else
                    strCondition = strCondition & " AND CH.STATIONID = '" & SelectedItemQuery.Substring(0, VB.InStr(SelectedItemQuery, "\") - 1).Replace("'", "''") & "'"
                    SelectedItemQuery = VB.Mid(SelectedItemQuery, VB.InStr(SelectedItemQuery, "\") + 1)
                End If
            End If

            ' User ID takes the next remaining segment in the same way.
            If (chkUserID.Checked = True) Then 'User ID
                liMin = VB.InStr(SelectedItemQuery, "\")
                If liMin = 0 Then
                    strCondition = strCondition & " AND CH.USERID = '" & SelectedItemQuery.Substring(0).Replace("'", "''") & "'"
                    SelectedItemQuery = ""
                Else
                    strCondition = strCondition & " AND CH.USERID = '" & SelectedItemQuery.Substring(0, VB.InStr(SelectedItemQuery, "\") - 1).Replace("'", "''") & "'"
                    SelectedItemQuery = VB.Mid(SelectedItemQuery, VB.InStr(SelectedItemQuery, "\") + 1)
                End If
            End If

            strGasRange = ""

            'search type - General search.
            strInStr = "SELECT"
            ' Column positions in the reader: 0-4 are the identity and date, 5 is LUNCHBREAK, and
            ' each group of six gas columns starts at 6 (name), 12 (full), 18, 24 (point), 30
            ' (unit), 36 (ratio), 42 (before), 48 (after), 54, 60, 66 and 72. The loop below reads
            ' these by offset, for example 24 + k for gas k.
            strInStr = strInStr & " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
            strInStr = strInStr & " CH.LUNCHBREAK,"
            strInStr = strInStr & " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
            strInStr = strInStr & " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
            strInStr = strInStr & " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "
            strInStr = strInStr & " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "
            strInStr = strInStr & " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
            strInStr = strInStr & " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
            strInStr = strInStr & " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
            strInStr = strInStr & " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
            '20180412 Cal Log 엑셀출력
            strInStr = strInStr & " CH.GAS1_IRHIFS, CH.GAS2_IRHIFS, CH.GAS3_IRHIFS, CH.GAS4_IRHIFS, CH.GAS5_IRHIFS, CH.GAS6_IRHIFS, "
            strInStr = strInStr & " CH.GAS1_IRHICHG, CH.GAS2_IRHICHG, CH.GAS3_IRHICHG, CH.GAS4_IRHICHG, CH.GAS5_IRHICHG, CH.GAS6_IRHICHG, "
            strInStr = strInStr & " CH.GAS1_IRHIPNT, CH.GAS2_IRHIPNT, CH.GAS3_IRHIPNT, CH.GAS4_IRHIPNT, CH.GAS5_IRHIPNT, CH.GAS6_IRHIPNT, "
            strInStr = strInStr & " CH.GAS1_IRHIUNIT, CH.GAS2_IRHIUNIT, CH.GAS3_IRHIUNIT, CH.GAS4_IRHIUNIT, CH.GAS5_IRHIUNIT, CH.GAS6_IRHIUNIT, "
            '20180410 Cal Log 가스 Enable 추가
            strInStr = strInStr & " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
            ' The ENABLE columns end up at 78-83 and SEQNO at 84, which the judge lookup in the
            ' read loop uses.
            strInStr = strInStr & " CH.SEQNO "
            ' Old-style comma join. The WHERE clause pairs each CHISTORY row with its LOG_HEAD row
            ' through RELNO = SEQNO.
            strInStr = strInStr & " FROM CHISTORY AS CH, LOG_HEAD AS LH"
            strInStr = strInStr & " WHERE "

            ' strInStr is reused for both CHISTORY halves, so the join and the PROCESS_ERR = 0
            ' rule apply to both halves.
            strInStr = strInStr & " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "

            'seach... if there is cal date.
            strQuery = strInStr
            ' The first half takes only rows whose CAL_DATE_PC equals this fixed date literal, and
            ' its month filter is applied to DATES.
            strQuery = strQuery & " AND CH.CAL_DATE_PC = #12/31/1899#"
            ' The month filter is built as six pieces joined by String.Concat. Each piece wraps an
            ' ISO date in Access # delimiters.
            If dateGroup <> "" Then
                'calDate between 00:00:00 and 00:00:00...Search specific period.
                ReDim arrQuery(5)
                arrQuery(0) = strQuery
                arrQuery(1) = "AND CH.DATES >= #"
                ' The year and month substrings are converted to Integer implicitly under Option
                ' Strict Off. Non-digit text or a dateGroup shorter than seven characters throws
                ' here.
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                ' Format "s" gives yyyy-MM-ddTHH:mm:ss, and the first ten characters keep only
                ' yyyy-MM-dd, the first day of the month.
                arrQuery(2) = VB.Format(tmpdate, "s").Substring(0, 10)

                arrQuery(3) = "# AND CH.DATES < #"
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                tmpdate_1month = tmpdate
                ' The upper bound is the first day of the next month and is exclusive.
                ' AddMonths(1) on month 12 moves into January of the following year.
                arrQuery(4) = VB.Format(tmpdate_1month.AddMonths(1), "s").Substring(0, 10)

                arrQuery(5) = "#"
                strQuery = String.Concat(arrQuery)
            End If
            ' The same serial, station and user conditions are appended to every part of the
            ' union.
            If strCondition <> "" Then strQuery = strQuery & strCondition

            ' The second half repeats the CHISTORY select for every other CAL_DATE_PC value and
            ' filters the month on CAL_DATE_PC instead of DATES.
            strQuery = strQuery & " UNION "
            strQuery = strQuery & strInStr
            strQuery = strQuery & " AND CH.CAL_DATE_PC <> #12/31/1899#"
            If dateGroup <> "" Then
                'calDate between 00:00:00 and 00:00:00...Search specific period.
                ReDim arrQuery(5)
                arrQuery(0) = strQuery
                arrQuery(1) = "AND CH.CAL_DATE_PC >= #"
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                arrQuery(2) = VB.Format(tmpdate, "s").Substring(0, 10)

                arrQuery(3) = "# AND CH.CAL_DATE_PC < #"
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                tmpdate_1month = tmpdate
                arrQuery(4) = VB.Format(tmpdate_1month.AddMonths(1), "s").Substring(0, 10)

                arrQuery(5) = "#"
                strQuery = String.Concat(arrQuery)
            End If
            If strCondition <> "" Then strQuery = strQuery & strCondition

            'Union statements connect. - General search and USN
            strQuery = strQuery & " UNION "

            'search type - USN...
            strQuery = strQuery & "SELECT"
            ' The USB select uses this order: 6-29 hold four columns per gas (name, concentration,
            ' bump before, result) for gases 1-6, then 30-35 CAL_BEFORE, 36-41 FULLSCALE and 42-47
            ' RESULTTIME.
            strQuery = strQuery & " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, "
            strQuery = strQuery & " JUDGE,"
            strQuery = strQuery & " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1,"
            strQuery = strQuery & " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2,"
            strQuery = strQuery & " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3,"
            strQuery = strQuery & " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4,"
            strQuery = strQuery & " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5,"
            strQuery = strQuery & " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6,"
            strQuery = strQuery & " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
            strQuery = strQuery & " FULLSCALE1, FULLSCALE2, FULLSCALE3, FULLSCALE4, FULLSCALE5, FULLSCALE6, "
            strQuery = strQuery & " RESULTTIME1, RESULTTIME2, RESULTTIME3, RESULTTIME4, RESULTTIME5, RESULTTIME6, "
            '20180412 Cal Log 엑셀출력
            strQuery = strQuery & " '','','','','','','','','','','','','',"
            ' The empty-string literals (13 + 10 + 10 + 4 = 37) fill positions 48-84, so this
            ' select has the same 85-column count the UNION needs.
            strQuery = strQuery & " '','','','','','','','','','',"
            strQuery = strQuery & " '','','','','','','','','','',"

            strQuery = strQuery & " '','','',''"

            ' USB is aliased CH so that the CH.-prefixed filter conditions and the ORDER BY
            ' resolve against it as well.
            strQuery = strQuery & " FROM USB CH"
            ' Only USB rows whose ITEM is CALIBRATION are included. This half has no PROCESS_ERR
            ' rule.
            strQuery = strQuery & " WHERE ITEM = 'CALIBRATION' "

            If dateGroup <> "" Then
                'calDate between  00:00:00 and 00:00:00...Search specific period.
                ReDim arrQuery(5)
                arrQuery(0) = strQuery
                arrQuery(1) = " AND TIMEDATE >= #"
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                arrQuery(2) = VB.Format(tmpdate, "s").Substring(0, 10)

                arrQuery(3) = "# AND TIMEDATE < #"
                tmpdate = New System.DateTime(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1)
                tmpdate_1month = tmpdate
                arrQuery(4) = VB.Format(tmpdate_1month.AddMonths(1), "s").Substring(0, 10)

                arrQuery(5) = "#"
                strQuery = String.Concat(arrQuery)
            End If
            If strCondition <> "" Then strQuery = strQuery & strCondition
            ' The ORDER BY applies to the whole union, so records from all three sources are
            ' interleaved by serial number and then by LOGDATE.
            strQuery = strQuery & " ORDER BY CH.SERIALNO, LOGDATE"

            rs = dbObj.SelectSql(strQuery)

            'issue(M103)
            newItem = Nothing
            colTmp = New ListViewItem.ListViewSubItem

            'issue(M109)
            Dim lvwTmp As ListView = Me.lvwPrint

            ' Preserve keeps any settings already in m_PrintAttr while resizing it to one entry
            ' per list column.
            ReDim Preserve m_PrintAttr(lvwTmp.Columns.Count - 1)
            lvwTmp.BeginUpdate()
            ' BeginUpdate suspends repainting while the list is cleared and refilled. EndUpdate
            ' after the column setup resumes it.
            lvwTmp.Items.Clear()

            ' Every record adds its first row here, holding serial, station, user, model and date
            ' formatted with "G". The branch below then completes that row and adds the extra
            ' rows.
            While rs.Read
                'Serial No
                newItem = lvwTmp.Items.Add(rs.GetValue(0))
                'Station ID
                newItem.SubItems.Add(rs.GetValue(1))
                'User ID
                newItem.SubItems.Add(rs.GetValue(2))
                'Model
                newItem.SubItems.Add(rs.GetValue(3))

                'Cal Date
                'issue(M126) Excel -> CSV(TAB seperation.)
                newItem.SubItems.Add(VB.Format(rs.GetValue(4), "G"))
                ' Column 5 is LUNCHBREAK for CHISTORY rows and JUDGE for USB rows. A numeric value
                ' selects the three-row CHISTORY layout, and anything else falls to the USB
                ' layout.
                If IsNumeric(rs.GetValue(5)) = True Then
                    strCellValue = ""
                    ' The judge text comes from SimpleJudge applied to SEQNO (column 84). Results
                    ' outside the three listed cases leave the cell empty.
                    Select Case SimpleJudge(rs.GetValue(84), 2)
                        Case ENUM_JUDGE.FAIL
                            strCellValue = "FAIL"
                        Case ENUM_JUDGE.PASS
                            strCellValue = "PASS"
                        Case ENUM_JUDGE.PASS_FAIL
                            strCellValue = "PASS & FAIL"
                    End Select

                    newItem.SubItems.Add(strCellValue)

                    'Calibration Type 
                    newItem.SubItems.Add(g_ClsAppMessage.GetMessage("String091"))
                    '============================================================================================================
                    'The values of the each gas of one row.
                    '============================================================================================================
                    '=================
                    'Channel No.
                    '=================
                    For iIndex = 6 To LVM_HISTORY_ID_COL
                        ' A gas is shown blank when its ENABLE column (78 + k) is False, or when
                        ' its BEFORE column (42 + k) is DBNull or -101. Here k = iIndex - 6.
                        If rs.GetValue(78 + iIndex - 6) = False Or rs.GetValue(42 + iIndex - 6) Is System.DBNull.Value OrElse _
                            rs.GetValue(42 + iIndex - 6) = -101 Then
                            newItem.SubItems.Add("")
                        Else
                            'Check the gas value to format set for acncht setting value.
                            strGasValue = g_ClsOther.GasValueFormat(rs.GetValue(24 + iIndex - 6))

                            'Check the gas value
                            fGasValue = rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 6)

                            ' The cell is the gas name followed by the value in parentheses,
                            ' formatted with the pattern built from the POINT column and the unit
                            ' column appended. For example, name CO, value 50 and unit text ppm
                            ' give "CO(50ppm)".
                            strCellValue = rs.GetValue(iIndex) & "(" & VB.Format(fGasValue, strGasValue) & rs.GetValue(30 + iIndex - 6) & ")"

                            newItem.SubItems.Add(strCellValue)
                        End If
                    Next iIndex

                    'issue(M114) Excel -> CSV(TAB seperation.)
                    newItem = lvwTmp.Items.Add("")
                    ' Continuation rows leave columns 0-5 empty so that the label lands in column
                    ' 6 and the six gas cells line up under the first row's gas cells.
                    For iIndex = 1 To 5
                        newItem.SubItems.Add("")
                    Next iIndex
                    'Calibration Type 
                    newItem.SubItems.Add(g_ClsAppMessage.GetMessage("String092"))

                    'Select press for calibration type.
                    Select Case rs.GetValue(5)
                        ' LUNCHBREAK chooses the stage passed to catData and UnitStr. Any other
                        ' value leaves enumUnit as set by the previous record, or 0 on the first
                        ' record.
                        Case 0
                            enumUnit = DContain.ENUM_CATZERO.ENUM_BEFORE
                        Case 1
                            enumUnit = DContain.ENUM_CATZERO.ENUM_AFTER
                        Case 2
                            enumUnit = DContain.ENUM_CATZERO.ENUM_CAL

                    End Select

                    'Model
                    sState = rs.GetValue(3)
                    ' This row shows the BEFORE values, columns 42-47. Its related columns are
                    ' found at offsets from iIndex - 42, for example 24 + k for point and 78 + k
                    ' for enable.
                    For iIndex = 42 To 47

                        ' Only EAGLE2 models use a non-zero minimum range, and only when the
                        ' column at LVM_HISTORY_LOGNO_COL + k is positive. In that case the RATIO
                        ' column 36 + k is converted to Integer, which rounds to the nearest even
                        ' integer on ties.
                        If sState = "EAGLE2" Then 'Model of Eagle2 Type...then sensor point...
                            If rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 42) > 0 Then
                                nRangeMin = rs.GetValue(36 + iIndex - 42)  'Input Minimum value of employee factor.
                            Else
                                nRangeMin = 0
                            End If
                        Else
                            nRangeMin = 0
                        End If

                        ' The blank rule matches the first row's rule, but here it tests the
                        ' BEFORE value itself.
                        If rs.GetValue(78 + iIndex - 42) = False Or rs.GetValue(iIndex) Is System.DBNull.Value OrElse rs.GetValue(iIndex) = -101 Then
                            strGasRange = ""
                        Else
                            'Parameter - enumUnit --> Enum parameter. < Before, Zero, Cal.... >
                            strGasRange = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(enumUnit, _
                                        g_ClsOther.GasValueAtFormat(rs.GetValue(iIndex), rs.GetValue(24 + iIndex - 42), g_ClsOther.catFS(rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 42), nRangeMin), rs.GetValue(60 + iIndex - 42), rs.GetValue(66 + iIndex - 42), rs.GetValue(54 + iIndex - 42), "", False), nRangeMin, True), _
                                        g_ClsOther.catFS(rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 42), nRangeMin), 0.0)

                            'Parameter	: iGasType --> Enum parameter. <%, PPM, LEL, PPB>
                            strGasRange = strGasRange + g_ClsOther.UnitStr(enumUnit, nRangeMin, _
                                                                            rs.GetValue(iIndex), rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 42), rs.GetValue(72 + iIndex - 42), rs.GetValue(30 + iIndex - 42), False)
                        End If

                        ' strGasRange is built in steps. GasValueAtFormat formats the raw value
                        ' using point, IRHICHG, IRHIPNT and IRHIFS, with the full scale from
                        ' catFS. catData applies the stage, CheckGasFullScale_ checks the result
                        ' against that full scale, and UnitStr appends the unit text from IRHIUNIT
                        ' and UNIT.
                        newItem.SubItems.Add(strGasRange)

                    Next iIndex

                    '============================================================================================================
                    'Factor Value
                    '============================================================================================================
                    newItem = lvwTmp.Items.Add("")
                    For iIndex = 1 To 5
                        newItem.SubItems.Add("")
                    Next iIndex
                    '=================
                    'Factor Value
                    '=================
                    newItem.SubItems.Add(g_ClsAppMessage.GetMessage("String093"))
                    ' The third row repeats the second row's work for the AFTER values, columns
                    ' 48-53, with offsets from iIndex - 48.
                    For iIndex = 48 To 53
                        'Sensor point...
                        If sState = "EAGLE2" Then

                            If rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 48) > 0 Then
                                nRangeMin = rs.GetValue(36 + iIndex - 48)  'Input Minimum value of employee factor.
                            Else
                                nRangeMin = 0
                            End If
                        Else
                            nRangeMin = 0
                        End If

                        If rs.GetValue(78 + iIndex - 48) = False Or rs.GetValue(iIndex) Is System.DBNull.Value OrElse rs.GetValue(iIndex) = -101 Then
                            strGasRange = ""
                        Else
                            ' Negative values are codes rather than readings. -101 itself was
                            ' already blanked above, so this branch takes values below -101 and
                            ' shows "---*".
                            If rs.GetValue(iIndex) <= -101 Then
                                strGasRange = "---*"
                            Else
                                If rs.GetValue(iIndex) < -3 Then
                                    ' CInt rounds first, so -4.4 shows FLOW. -5 shows COMM and -6
                                    ' shows ZERO, while -7 down to -100 show ERROR. Values of -3
                                    ' and above are formatted like the BEFORE row.
                                    Select Case CInt(rs.GetValue(iIndex))
                                        Case -4
                                            strGasRange = "FLOW"
                                        Case -5
                                            strGasRange = "COMM"
                                        Case -6
                                            strGasRange = "ZERO"
                                        Case Else
                                            strGasRange = "ERROR"
                                    End Select
                                Else
                                    'Parameter - enumUnit --> Enum parameter. < Before, Zero, Cal.... >
                                    strGasRange = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(enumUnit, _
                                                            g_ClsOther.GasValueAtFormat(rs.GetValue(iIndex), rs.GetValue(24 + iIndex - 48), g_ClsOther.catFS(rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 48), nRangeMin), rs.GetValue(60 + iIndex - 48), rs.GetValue(66 + iIndex - 48), rs.GetValue(54 + iIndex - 48), "", False), nRangeMin, True), _
                                                            g_ClsOther.catFS(rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 48), nRangeMin), 0.0)

                                    'Parameter	: iGasType --> Enum parameter. <%, PPM, LEL, PPB>
                                    strGasRange = strGasRange + g_ClsOther.UnitStr(enumUnit, nRangeMin, _
                                                                           rs.GetValue(iIndex), rs.GetValue(LVM_HISTORY_LOGNO_COL + iIndex - 48), rs.GetValue(72 + iIndex - 48), rs.GetValue(30 + iIndex - 48), False)
                                End If

                            End If
                        End If

                        ' Each pass adds one cell, so the row ends with six gas cells after the
                        ' label.
                        newItem.SubItems.Add(strGasRange)
                    Next iIndex
                Else
                    'Judge
                    newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(5)))
                    ' For USB records, column 5 (JUDGE) is shown as-is through DBNull2NA, and the
                    ' label cell reads Gas.
                    newItem.SubItems.Add("Gas")
                    ' Step 4 walks the four-column gas groups, reading names at 6, 10, …, 26 for
                    ' six gases.
                    For iIndex = 6 To 26 Step 4
                        newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex)))
                    Next iIndex

                    newItem = lvwTmp.Items.Add("")
                    For iIndex = 1 To 5
                        newItem.SubItems.Add("")
                    Next iIndex
                    newItem.SubItems.Add("Test Gas")
                    ' The same stride, one column later, gives the six concentrations at 7, 11, …,
                    ' 27.
                    For iIndex = 7 To 27 Step 4
                        newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex)))
                    Next iIndex

                    newItem = lvwTmp.Items.Add("")
                    For iIndex = 1 To 5
                        newItem.SubItems.Add("")
                    Next iIndex
                    ' A null CAL_BEFORE1 decides between one Pre Cal row and the pair of Before
                    ' Cal and After Cal rows.
                    If rs.GetValue(30) Is System.DBNull.Value Then
                        newItem.SubItems.Add("Pre Cal")
                        For iIndex = 8 To 28 Step 4
                            ' The RESULT column follows each BUMP_BEFORE value (iIndex + 1), and a
                            ' FAIL result marks the value with a trailing asterisk.
                            If g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex + 1)) = "FAIL" Then
                                newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex) & "*"))
                            Else
                                newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex)))
                            End If
                        Next iIndex
                    Else
                        newItem.SubItems.Add("Before Cal")
                        ' The Before Cal values come from the six contiguous CAL_BEFORE columns
                        ' 30-35.
                        For iIndex = 30 To 35
                            newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex)))
                        Next iIndex

                        newItem = lvwTmp.Items.Add("")
                        For iIndex = 1 To 5
                            newItem.SubItems.Add("")
                        Next iIndex
                        newItem.SubItems.Add("After Cal")
                        ' The After Cal row reads the BUMP_BEFORE columns, 8 to 28 in steps of 4,
                        ' and marks FAIL results with an asterisk like the Pre Cal row.
                        For iIndex = 8 To 28 Step 4
                            If g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex + 1)) = "FAIL" Then
                                newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex) & "*"))
                            Else
                                newItem.SubItems.Add(g_ClsStringHandler.DBNull2NA(rs.GetValue(iIndex)))
                            End If
                        Next iIndex
                    End If
                End If

            End While

            ' The reader is closed before the column setup. The connection itself stays open until
            ' the Finally block.
            rs.Close()
            'Set alignment of column.
            Dim strfmtLeft As StringFormat
            Dim strfmtRight As StringFormat
            Dim strfmtCenter As StringFormat
            ' One StringFormat per alignment is created and shared by reference among all columns
            ' with that alignment.
            strfmtLeft = New StringFormat()
            strfmtLeft.Alignment = StringAlignment.Near

            strfmtRight = New StringFormat()
            strfmtRight.Alignment = StringAlignment.Far

            strfmtCenter = New StringFormat()
            strfmtCenter.Alignment = StringAlignment.Center

            'issue(M104)

            lvwPrint.Font = m_fntCalTest

            'Allocate the size of column of List View and set Point format of string...
            For iIndex = 0 To lvwTmp.Columns.Count - 1
                'Allocate the size of column of list view.
                If iIndex > 6 Then
                    ' Only columns after index 6 get a generated name, which is the literal index,
                    ' so column 7 becomes "Channel 7". All of them get width 75.
                    m_PrintAttr(iIndex).ColumnName = "Channel " & iIndex
                    m_PrintAttr(iIndex).Width = 75
                ElseIf iIndex = 0 Then 'Serial No
                    ' Columns 0-6 keep their existing ColumnName and only get the fixed widths
                    ' below.
                    m_PrintAttr(iIndex).Width = 110
                ElseIf iIndex = 1 Then 'Station ID
                    m_PrintAttr(iIndex).Width = 95 'ListView.
                ElseIf iIndex = 2 Then 'User ID
                    m_PrintAttr(iIndex).Width = 95  'ListView.
                ElseIf iIndex = 3 Then 'Model
                    m_PrintAttr(iIndex).Width = 55 'ListView.
                ElseIf iIndex = 4 Then 'Cal Date
                    'issue(M126) Excel -> CSV(TAB seperation.)
                    m_PrintAttr(iIndex).Width = 110 'ListView.
                ElseIf iIndex = 5 Then 'Judge
                    m_PrintAttr(iIndex).Width = 65 'ListView.
                ElseIf iIndex = 6 Then 'Process
                    m_PrintAttr(iIndex).Width = 68 'ListView.
                End If

                'Set the Point format of string value of column of List View.
                Select Case lvwTmp.Columns(iIndex).TextAlign
                    ' The print format follows each column's TextAlign. Each of the three
                    ' HorizontalAlignment values maps to its matching StringFormat.
                    Case HorizontalAlignment.Center
                        m_PrintAttr(iIndex).StrFormat = strfmtCenter
                    Case HorizontalAlignment.Left
                        m_PrintAttr(iIndex).StrFormat = strfmtLeft
                    Case HorizontalAlignment.Right
                        m_PrintAttr(iIndex).StrFormat = strfmtRight

                End Select
            Next iIndex

            ' Resumes repainting of the filled list. The local reference is then dropped, while
            ' lvwPrint itself remains in use.
            lvwTmp.EndUpdate()
            lvwTmp = Nothing

        Finally
            ' Disconnect runs on both normal exit and exception, but only when the OleDbCon was
            ' constructed.
            If (dbObj Is Nothing = False) Then dbObj.Disconnect()
        End Try

    End Sub
#End Region


End Class
