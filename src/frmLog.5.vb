' Fills the history list for whichever tree node is selected, covering one history category for
' one month. The category label and the month are taken from the node's full path, and the
' category picks one of the query shapes below. Each shape is limited to that month and, when the
' checkboxes ask for it, to the serial number, station and user found in the leading path
' segments. The query runs through OleDbCon, and its reader builds the list columns and then one
' row per record, or one row per change for settings data. Rows are coloured by their pass/fail
' outcome. Three helpers, SimpleJudge, PonPoff and getChangeData, supply results for some
' categories, and m_lastSelectedIndex is left set for the rest of the form.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form


    '履歴情報の表示
    Private Sub RefreshHistoryList()
        ' Holds the month segment of the path. It is later parsed with characters 0 to 3 as the
        ' year and characters 5 and 6 as the month, so the node text must follow that layout or
        ' Substring and the Date constructor will throw.
        Dim strCalCategory As String '対象タイプの対象ナンバー
        ' Starts as the full node path. The filter steps further down consume it from the left,
        ' one segment at a time.
        Dim strPath As String 'ディレクトリーツリーのパス
        ' Numeric category code chosen from the node label. If no label matches, it stays 0, and
        ' none of the query branches below adds a SELECT.
        Dim nHistoryType As Integer '履歴タイプ

        ' Reader returned by DB.SelectSql. Each of the three fill loops closes it when it
        ' finishes.
        Dim rs As System.Data.Common.DbDataReader

        ' Holds the path segment whose text names the history category.
        Dim snx As String
        Dim objX As ListViewItem
        Dim nIndex As Integer
        ' Both are passed to PonPoff for categories 8 and 9, and then formatted into that row's
        ' two extra columns.
        Dim lastdate As Date, thisdate As Date
        Dim nCount As Integer
        ' Holds the thisdate of the last row added for categories 8 and 9. It starts at the
        ' default Date value, so the first record differs from it unless PonPoff also yields the
        ' default.
        Dim prevday As Date
        ' Number of PASS results that counts as a full pass for an alarm-check row.
        Dim nDb As Integer
        Dim nColumn As Short
        ' Scratch string reused in turn for the gas number, gas name, power label, settings data
        ' and note text.
        Dim NoteOrDate As String
        Dim GasType As String
        ' Number of entries getChangeData placed in Jdgs. The settings loop emits that many list
        ' rows.
        Dim _cnt As Integer

        Dim DB As General.OleDbCon

        ' SelectedNode must not be Nothing. FullPath joins node texts with the tree's path
        ' separator, and every split below assumes that separator is a backslash.
        strPath = tvwHistory.SelectedNode.FullPath

        ' The radio button picks the tree layout. When checked, the month is the last segment and
        ' the category is the one before it; otherwise the order is reversed. For a path "X\C\M",
        ' InStrRev finds the last backslash, so the checked case gives month M and category C.
        If rdbType.Checked Then
            strCalCategory = Mid$(strPath, InStrRev(strPath, "\") + 1)
            ' InStrRev returns a 1-based position, so a Substring length of position minus 1 keeps
            ' everything before the last backslash. The next line then takes the last segment of
            ' that remainder.
            snx = strPath.Substring(0, InStrRev(strPath, "\") - 1)
            snx = Mid$(snx, InStrRev(snx, "\") + 1)
        Else
            ' Mid with length position minus 1 drops the last segment. The following line keeps
            ' the segment just before it.
            strCalCategory = Mid$(strPath, 1, InStrRev(strPath, "\") - 1)
            strCalCategory = Mid$(strCalCategory, InStrRev(strCalCategory, "\") + 1)
            ' The 0-based Substring start equals the 1-based InStrRev position, so this yields the
            ' text after the last backslash.
            snx = strPath.Substring(InStrRev(strPath, "\"))
        End If

        ' Sets the default panel height and context menu. Some categories override one or both
        ' below, and the next call resets them.
        pnlDetail.Height = 250
        lvwHistory.ContextMenu = mnuList

        ' Node labels are compared with localized message text, so the tree must be built from the
        ' same messages. The codes assigned here do not follow the order of the message keys.
        Select Case snx
            Case g_ClsAppMessage.GetMessage("String061")
                nHistoryType = 4

            Case g_ClsAppMessage.GetMessage("String062")
                nHistoryType = 1

            Case g_ClsAppMessage.GetMessage("String063")
                nHistoryType = 2

            Case g_ClsAppMessage.GetMessage("String064")
                nHistoryType = 6

            Case g_ClsAppMessage.GetMessage("String065")
                nHistoryType = 3
                ' Categories 3, 10 and 11 shrink the detail panel.
                pnlDetail.Height = 25

            Case g_ClsAppMessage.GetMessage("String066")
                nHistoryType = 5
                ' Categories 5 and 10 remove the list's context menu.
                lvwHistory.ContextMenu = Nothing

            Case g_ClsAppMessage.GetMessage("String069")
                nHistoryType = 7

            Case g_ClsAppMessage.GetMessage("String070")
                nHistoryType = 8

            Case g_ClsAppMessage.GetMessage("String080")
                nHistoryType = 9

            Case g_ClsAppMessage.GetMessage("String233")
                nHistoryType = 10
                pnlDetail.Height = 25
                lvwHistory.ContextMenu = Nothing

            Case g_ClsAppMessage.GetMessage("String234")
                nHistoryType = 11
                pnlDetail.Height = 25

            Case g_ClsAppMessage.GetMessage("String238")
                nHistoryType = 15

        End Select

        ' Set to Nothing before the Try, so the Finally block can tell whether the connection was
        ' ever created.
        DB = Nothing
        Try
            DB = New OleDbCon(g_Setting.DataLocation, "<password>", 1000, 10)
            '------------------------------------------------------------------
            '日付の指定
            '------------------------------------------------------------------
            Dim sql As String = ""

            ' Every branch filters on a month window: the date column must be on or after the
            ' first of the month and before the first of the next month. Format "s" gives a
            ' sortable date-time, and Substring(0, 10) keeps its year-month-day part, wrapped in #
            ' as an Access date literal. For month 12, AddMonths(1) rolls into January of the next
            ' year.
            Select Case nHistoryType
                ' Categories 4, 7, 8, 9 and 1 read only LOG_HEAD and differ only in the TYPES
                ' value: 1, 9, 11, 13 and 2 respectively.
                Case 4
                    sql = "SELECT DISTINCT"
                    ' The aliases LOGDATE, ID and LOGNO, plus SERIALNO, STATIONID, USERID and
                    ' MODEL, are looked up by name after the query runs. Every query shape must
                    ' return them.
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    ' Option Strict Off lets the four-character year string pass straight to the
                    ' Date constructor as an Integer.
                    sql &= " WHERE DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND TYPES =" & 1

                Case 7
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND TYPES =" & 9

                Case 8
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND TYPES =" & 11

                Case 9
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND TYPES =" & 13

                Case 1
                    sql = "SELECT DISTINCT"
                    sql &= " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sql &= " FROM LOG_HEAD"
                    sql &= " WHERE DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND TYPES =" & 2

                ' Calibration history is joined to LOG_HEAD through RELNO = SEQNO so the model can
                ' be read. This first part is tagged PC 0, and two union parts added later carry
                ' PC 1 and 2.
                Case 2
                    sql = "SELECT DISTINCT"
                    sql &= " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                    sql &= " WHERE CH.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    ' Keeps only rows whose PC date column holds the fixed sentinel literal. The
                    ' PC 1 part later takes the complement, filtering on that PC date within the
                    ' month.
                    sql &= " AND CH.CAL_DATE_PC = #12/31/1899#"
                    sql &= " AND CH.RELNO = LH.SEQNO "

                ' Same three-part shape as category 2, built on the BUMP table with DATE_PC.
                Case 6
                    sql = "SELECT DISTINCT"
                    sql &= " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM BUMP AS B, LOG_HEAD AS LH"
                    sql &= " WHERE B.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND B.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND B.DATE_PC = #12/31/1899#"
                    sql &= " AND B.RELNO = LH.SEQNO "

                ' Same shape again on ALARM_CHECK, with three result columns in place of the
                ' single JUDGE column.
                Case 11
                    sql = "SELECT DISTINCT"
                    sql &= " AC.SERIALNO, AC.STATIONID, AC.USERID, LH.MODEL, AC.DATES AS LOGDATE, VIBRATION, LIGHT, BUZZER, 0 AS PC, AC.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM ALARM_CHECK AS AC, LOG_HEAD AS LH"
                    sql &= " WHERE AC.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AC.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND AC.DATE_PC = #12/31/1899#"
                    sql &= " AND AC.RELNO = LH.SEQNO "

                ' Alarm events under LOG_HEAD rows with TYPES 5. There is no DISTINCT here, so
                ' repeated rows are all listed. Trouble events, and power events when enabled, are
                ' added by union further down.
                Case 3
                    sql = "SELECT"
                    sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, AE.DATES AS LOGDATE, AE.GASNAME, AE.ALARM_TYPE, AE.SEQNO AS ID, 0 AS LOGNO, AE.GASNO"
                    sql &= " FROM ALARM_EVENT AS AE, LOG_HEAD AS LH"
                    sql &= " WHERE AE.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AE.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND LH.TYPES =" & 5
                    sql &= " AND AE.RELNO = LH.SEQNO "

                ' The IDS table has its own column names, so STATION and USER are renamed to the
                ' names the reader expects. Rows with an empty NOTE are left out.
                Case 5
                    sql = "SELECT "
                    sql &= " SERIALNO, STATION AS STATIONID, USER AS USERID, MODEL, DATE_TIME AS LOGDATE, NOTE, ID, 0 AS LOGNO"
                    sql &= " FROM IDS"
                    sql &= " WHERE DATE_TIME >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_TIME < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND NOTE <> '' "

                ' Settings changes, filtered and ordered by CHANGE_DATE, under LOG_HEAD rows with
                ' TYPES 14.
                Case 10
                    sql = "SELECT"
                    sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, SE.CHANGE_DATE AS LOGDATE, SE.SETTINGDATA, SE.SEQNO AS ID, 0 AS LOGNO"
                    sql &= " FROM SETTING_EVENT AS SE, LOG_HEAD AS LH"
                    sql &= " WHERE SE.CHANGE_DATE >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND SE.CHANGE_DATE < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND LH.TYPES =" & 14
                    sql &= " AND SE.RELNO = LH.SEQNO "
            End Select

            ' Builds the identity filter from the leading path segments, in a fixed order: serial,
            ' then station, then user. Each is taken only when its checkbox is set, and each
            ' consumes one segment. For "S1\T2\..." with serial and station checked, S1 becomes
            ' the serial and T2 the station. Single quotes are doubled so the text stays inside
            ' its literal.
            Dim ssr As String = ""
            Select Case nHistoryType
                ' The joined queries qualify the columns with their table alias (CH, B or AC),
                ' because the filter text is appended after every part of a union. Case Else uses
                ' bare column names.
                Case 2
                    If chkSerialNo.Checked Then
                        ' InStr gives the 1-based position of the first backslash, so a Substring
                        ' length of position minus 1 is the first segment. If no backslash is
                        ' left, InStr returns 0, and a length of -1 makes Substring throw.
                        ssr &= " AND CH.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkStationID.Checked Then
                        ssr &= " AND CH.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkUserID.Checked Then
                        ssr &= " AND CH.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                Case 6
                    If chkSerialNo.Checked Then
                        ssr &= " AND B.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkStationID.Checked Then
                        ssr &= " AND B.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkUserID.Checked Then
                        ssr &= " AND B.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                Case 11
                    If chkSerialNo.Checked Then
                        ssr &= " AND AC.SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkStationID.Checked Then
                        ssr &= " AND AC.STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkUserID.Checked Then
                        ssr &= " AND AC.USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                Case Else
                    If chkSerialNo.Checked Then
                        ssr &= " AND SERIALNO = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkStationID.Checked Then
                        ssr &= " AND STATIONID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

                    If chkUserID.Checked Then
                        ssr &= " AND USERID = '" & Replace(strPath.Substring(0, InStr(strPath, "\") - 1), "'", "''") & "'"
                        strPath = Mid(strPath, InStr(strPath, "\") + 1)
                    End If

            End Select

            ' The filter is appended to the first SELECT here. Each union part below appends the
            ' same text again, so all parts are limited to the same identity.
            sql &= ssr

            ' Categories 2, 6 and 11 each add two parts: PC 1, rows selected by their PC date
            ' column, and PC 2, rows from the USB table selected by ITEM text.
            If nHistoryType = 2 Then
                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                sql &= " CH.SERIALNO, CH.STATIONID, CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                sql &= " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                ' This part filters the month on CAL_DATE_PC instead of DATES, and excludes the
                ' sentinel value that the PC 0 part required.
                sql &= " WHERE CH.CAL_DATE_PC >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.CAL_DATE_PC < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND CH.CAL_DATE_PC <> #12/31/1899#"
                sql &= " AND CH.RELNO = LH.SEQNO "

                sql &= ssr

                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                sql &= " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, JUDGE, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                ' The USB table is given the alias CH, so the CH-qualified filter appended after
                ' it still resolves.
                sql &= " FROM USB CH"
                sql &= " WHERE TIMEDATE >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                ' Only USB rows with this ITEM text belong to this category.
                sql &= " AND ITEM = 'CALIBRATION'"

                sql &= ssr

            ElseIf nHistoryType = 6 Then
                ' Same PC 1 and PC 2 parts as category 2, using the B alias and the bump-test ITEM
                ' text.
                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                sql &= " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                sql &= " FROM BUMP AS B, LOG_HEAD AS LH"
                sql &= " WHERE B.DATE_PC >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND B.DATE_PC < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND B.DATE_PC <> #12/31/1899#"
                sql &= " AND B.RELNO = LH.SEQNO "

                sql &= ssr

                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                sql &= " B.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, JUDGE, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                sql &= " FROM USB B"
                sql &= " WHERE TIMEDATE >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND ITEM = 'BUMP TEST'"

                sql &= ssr

            ElseIf nHistoryType = 11 Then
                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                sql &= " AC.SERIALNO, AC.STATIONID, AC.USERID, LH.MODEL, AC.DATES AS LOGDATE, VIBRATION, LIGHT, BUZZER, 1 AS PC, AC.SEQNO AS ID, 0 AS LOGNO"
                sql &= " FROM ALARM_CHECK AS AC, LOG_HEAD AS LH"
                sql &= " WHERE AC.DATE_PC >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND AC.DATE_PC < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND AC.DATE_PC <> #12/31/1899#"
                sql &= " AND AC.RELNO = LH.SEQNO "

                sql &= ssr

                ' The USB table is aliased AC so the AC-qualified filter applies.
                sql &= " UNION ALL"
                sql &= " SELECT DISTINCT"
                ' The USB result columns are renamed to VIBRATION, LIGHT and BUZZER so the union
                ' columns line up with the ALARM_CHECK parts.
                sql &= " AC.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, RESULT3 AS VIBRATION, RESULT1 AS LIGHT, RESULT2 AS BUZZER, 2 AS PC, SEQNO AS ID, 0 AS LOGNO"
                sql &= " FROM USB AC"
                sql &= " WHERE TIMEDATE >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND ITEM = 'ALARM CHECK'"

                sql &= ssr

            ElseIf nHistoryType = 3 Then
                ' Adds trouble events under LOG_HEAD rows with TYPES 6, using the same columns as
                ' the alarm-event part.
                sql &= " UNION ALL"
                sql &= " SELECT"
                sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, TE.DATES AS LOGDATE, TE.GASNAME, TE.ALARM_TYPE, TE.SEQNO AS ID, 0 AS LOGNO, TE.GASNO"
                sql &= " FROM TROUBLE_EVENT AS TE, LOG_HEAD AS LH"
                sql &= " WHERE TE.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TE.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sql &= " AND LH.TYPES =" & 6
                sql &= " AND TE.RELNO = LH.SEQNO "

                sql &= ssr

                ' Power events are included only when the setting is on.
                If g_Setting.VisiblePowerEvent Then
                    sql &= " UNION ALL"
                    sql &= " SELECT"
                    ' Power rows get fixed marker values: LOGNO -1 and GASNO 15. The fill loop
                    ' uses these to show "-" for the gas number and POWER ON or POWER OFF for the
                    ' value.
                    sql &= " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, PE.DATES AS LOGDATE , 'Body' AS GASNAME, POWER_TYPE AS ALARM_TYPE, PE.SEQNO AS ID, -1 AS LOGNO, 15 AS GASNO"
                    sql &= " FROM POWER_EVENT AS PE, LOG_HEAD AS LH"
                    sql &= " WHERE PE.DATES >= #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND PE.DATES < #" & Format(New Date(strCalCategory.Substring(0, 4), CInt(strCalCategory.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sql &= " AND LH.TYPES =" & 7
                    sql &= " AND PE.RELNO = LH.SEQNO "

                    sql &= ssr
                End If
            End If

            ' In a UNION the ORDER BY applies to the whole result. Ordering by serial and then
            ' date matters later: categories 8 and 9 compare each row with the previous one, and
            ' category 10 diffs each settings row against the one before.
            Select Case nHistoryType
                Case 1, 4, 7, 8, 9
                    ' These single-table queries order by the underlying DATES column rather than
                    ' its alias.
                    sql &= " ORDER BY SERIALNO, DATES"

                Case 2
                    sql &= " ORDER BY CH.SERIALNO, LOGDATE"

                Case 6
                    sql &= " ORDER BY B.SERIALNO, LOGDATE"

                Case 11
                    sql &= " ORDER BY AC.SERIALNO, LOGDATE"

                Case 3
                    sql &= " ORDER BY SERIALNO, LOGDATE"

                Case 5
                    sql &= " ORDER BY SERIALNO, DATE_TIME"

                Case 10
                    sql &= " ORDER BY SERIALNO, CHANGE_DATE"

            End Select

            ' Runs the assembled query and returns an open reader.
            rs = DB.SelectSql(sql)

            ' BeginUpdate suppresses redraws until EndUpdate further down.
            lvwHistory.BeginUpdate()

            ' Clear removes columns as well as items, so the headers are rebuilt on every call.
            lvwHistory.Clear()

            ' Six common columns: the running index in the item text, then serial, station, user,
            ' model and date. The sub-items added per row must follow this order.
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            '    ＳＮ
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String072"), 100, HorizontalAlignment.Left)
            '    ステーション
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            '    ユーザー
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            '    機種
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String075"), 100, HorizontalAlignment.Left)
            '    日付
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)

            ' Adds the category-specific columns. Sub-items beyond the last column are not
            ' displayed, which is what keeps the trailing ID and LOGNO values out of sight.
            Select Case nHistoryType
                Case 1, 4
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String180"), 200, HorizontalAlignment.Right)

                Case 2, 6
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String105"), 200, HorizontalAlignment.Center)

                Case 11
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String235"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String236"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String237"), 200, HorizontalAlignment.Left)

                Case 3
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String079"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String077"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String078"), 200, HorizontalAlignment.Left)

                Case 5
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 200, HorizontalAlignment.Left)

                Case 8, 9
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String118"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String119"), 200, HorizontalAlignment.Left)

                Case 10
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String141"), 80, HorizontalAlignment.Left)

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String142"), 200, HorizontalAlignment.Left)

            End Select

            objX = Nothing

            Dim lsnx As New ListViewItem.ListViewSubItem

            lsnx.Text = "PASS & FAIL"

            Dim nRow As Integer = 0

            ' Category 11 sets this on every row, so the model of the last row read decides which
            ' column widths are hidden at the end.
            Dim strPreModel As String = ""

            ' Ordinals are looked up once, outside the loops. A missing alias throws here, before
            ' any row is read.
            Dim _serl As Integer = rs.GetOrdinal("SERIALNO")
            Dim _stid As Integer = rs.GetOrdinal("STATIONID")
            Dim _user As Integer = rs.GetOrdinal("USERID")
            Dim _model As Integer = rs.GetOrdinal("MODEL")
            Dim _ldate As Integer = rs.GetOrdinal("LOGDATE")
            ' Hold the current row's serial, date and model. Categories 8 and 9 pass them to
            ' PonPoff.
            Dim curser_sn As String = Nothing
            Dim curser_day As Date
            Dim firstflag As Boolean = False
            Dim curser_md As String = Nothing

            ' Output array for getChangeData. Each entry is split at its first tab into the two
            ' settings columns.
            Dim Jdgs(0) As String : Jdgs(0) = "" 'レベーの判定

            Dim str As String

            Dim _scnt As Integer
            Dim _pctl As Integer
            Dim _j_rs As Integer, _j_vb As Integer, _j_lt As Integer, _j_bz As Integer
            Dim _gasn As Integer, _gasm As Integer

            Dim _note As Integer

            Dim _sdata As Integer

            Dim _dcnt As Integer

            Dim _logn As Integer

            ' Baseline for the first settings comparison, a string of 512 "F" characters. It is
            ' replaced after each settings row, so every row is compared with the row before it.
            Dim stt As String = "".PadLeft(512, "F"c)

            ' Only columns that the chosen query returns are looked up here. Category 9 selects
            ' DCOUNT but never reads it.
            Select Case nHistoryType
                Case 1, 4, 7, 8
                    _dcnt = rs.GetOrdinal("DCOUNT")

                Case 2
                    _pctl = rs.GetOrdinal("PC")
                    _j_rs = rs.GetOrdinal("JUDGE")

                Case 6
                    _pctl = rs.GetOrdinal("PC")
                    _j_rs = rs.GetOrdinal("JUDGE")

                ' The three result ordinals are read from VIBRATION, LIGHT and BUZZER in that
                ' order. They are displayed in the same order, under the three headers added for
                ' category 11.
                Case 11
                    _pctl = rs.GetOrdinal("PC")
                    _j_lt = rs.GetOrdinal("VIBRATION")
                    _j_bz = rs.GetOrdinal("LIGHT")
                    _j_vb = rs.GetOrdinal("BUZZER")

                Case 3
                    _gasn = rs.GetOrdinal("GASNO")
                    _gasm = rs.GetOrdinal("GASNAME")
                    _j_rs = rs.GetOrdinal("ALARM_TYPE")

                Case 5
                    _note = rs.GetOrdinal("NOTE")

                Case 10
                    _sdata = rs.GetOrdinal("SETTINGDATA")

            End Select

            ' ID and LOGNO are present in every query shape and end up as the hidden trailing
            ' sub-items.
            _scnt = rs.GetOrdinal("ID")
            _logn = rs.GetOrdinal("LOGNO")

            ' Row numbers start at 1 and are shown with four digits, so 7 displays as "0007".
            nIndex = 1
            ' Calibration and bump rows share one loop. The PC column picks the image index set: 1
            ' for PC-dated rows, 0 for rows with the sentinel PC date, and any other value (the
            ' USB part, PC 2) for the third set.
            If nHistoryType = 2 Or nHistoryType = 6 Then

                While rs.Read
                    ' Under Option Strict Off the raw column value is compared with 1 directly.
                    ' Each model string tested below maps to its own image index within each set.
                    If rs.GetValue(_pctl) = 1 Then
                        Dim md1 As String = Trim(rs.GetValue(_model))
                        If md1 = "EAGLE2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 21)
                        ElseIf md1 = "GX-2012" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 27)
                            '-->2018/05/30 Add Start
                        ElseIf md1 = "Gas Tracer" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 29)
                            '<--2018/05/30 Add End
                        ElseIf md1 = "GX-2009" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 19)
                            '2019-12/17 Add START
                        ElseIf md1 = "CX-2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 33)
                            '2019-12/17 Add END
                        ElseIf md1 = "GP-03" Or md1 = "OX-03" Or md1 = "HS-03" Or md1 = "CO-03" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 35)
                        ElseIf md1 = "GX-3R" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 37)
                        ElseIf md1 = "GX-3R Pro" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 39)

                        End If
                    ElseIf rs.GetValue(_pctl) = 0 Then
                        Dim md1 As String = Trim(rs.GetValue(_model))
                        If md1 = "EAGLE2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 20)
                        ElseIf md1 = "GX-2012" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 26)
                            '-->2018/05/30 Add Start
                        ElseIf md1 = "Gas Tracer" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 28)
                            '<--2018/05/30 Add End
                        ElseIf md1 = "GX-2009" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 18)
                            '2019-12/17 Add START
                        ElseIf md1 = "CX-2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 32)
                            '2019-12/17 Add END
                        ElseIf md1 = "GP-03" Or md1 = "OX-03" Or md1 = "HS-03" Or md1 = "CO-03" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 34)
                        ElseIf md1 = "GX-3R" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 36)
                        ElseIf md1 = "GX-3R Pro" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 38)

                        End If
                    Else
                        Dim mds As String = Trim(rs.GetValue(_model))
                        If mds = "GX-2012" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 41)
                            '-->2018/05/30 Add Start
                        ElseIf mds = "Gas Tracer" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 42)
                            '<--2018/05/30 Add End
                        ElseIf mds = "GX-2009" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 40)
                            '2019-12/17 Add START
                        ElseIf mds = "CX-2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 43)
                            '2019-12/17 Add END
                        ElseIf mds = "GP-03" Or mds = "OX-03" Or mds = "HS-03" Or mds = "CO-03" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 44)
                        ElseIf mds = "GX-3R" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 45)
                        ElseIf mds = "GX-3R Pro" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 46)

                        End If
                    End If

                    ' Adds the five common sub-items, in header order.
                    objX.SubItems.Add(rs.GetValue(_serl))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_stid))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_user))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_model))

                    'in CalHist
                    objX.SubItems.Add(Format(rs.GetValue(_ldate), "G"))

                    curser_sn = rs.GetValue(_serl) 'シリアルナンバー保存
                    curser_day = rs.GetValue(_ldate) '日付保存
                    curser_md = rs.GetValue(_model) 'モデル保存

                    Dim JD As String = ""
                    Dim ja As Integer = 0

                    ' Rows from the PC 0 and PC 1 image sets are judged by SimpleJudge, using the
                    ' record ID and the category. Rows from the PC 2 set (indices 40 to 46) parse
                    ' their stored JUDGE text instead.
                    If objX.ImageIndex <> 41 And objX.ImageIndex <> 42 And objX.ImageIndex <> 40 And objX.ImageIndex <> 43 And objX.ImageIndex <> 44 And objX.ImageIndex <> 45 And objX.ImageIndex <> 46 Then
                        '------EAGLE2, GX-2012, Gas Tracer, GX-2009, CX-2 の判定-----
                        '2019-12/17 Modify START
                        ja = SimpleJudge(rs.GetValue(_scnt), nHistoryType)
                        '2019-12/17 Modify END
                        If ja < 0 Then 'stADD@20090518(システムエラーの追加)
                        End If

                        ' Maps the SimpleJudge code to its label. Negative codes are error labels,
                        ' and a code not listed leaves JD empty.
                        Select Case ja
                            '2019-12/17 Add START
                            Case -4
                                JD = "INSUFFICIENT FLOW"
                                '2019-12/17 Add END
                            Case -5
                                JD = "COMMUNICATION ERROR"
                            Case -6
                                JD = "ZERO CALIBRATION FAIL"
                            Case -8 'stEND@20090518
                                JD = "N2 CALIBRATION FAIL"
                            Case -9 'stADD@20090518(システムエラーの追加)
                                JD = "SYSTEM ERROR"
                            Case 0
                                JD = "FAIL"
                            Case 1
                                JD = "PASS"
                            Case 2
                                JD = "PASS & FAIL"
                        End Select
                    Else
                        '------GP-03, OX-03, CO-03, HS-03, GX-3R, GX-3R Pro の判定-----
                        JD = rs.GetValue(_j_rs) '判定結果読込み
                        ' Text containing both words counts as mixed. For example, "PASS/FAIL"
                        ' gives 2, "FAIL" gives 0, and text with neither word gives -1.
                        If InStr(JD, "FAIL") > 0 And InStr(JD, "PASS") > 0 Then
                            ja = 2
                        ElseIf InStr(JD, "FAIL") > 0 Then
                            ja = 0
                        ElseIf InStr(JD, "PASS") > 0 Then
                            ja = 1
                        Else
                            ja = -1
                        End If
                    End If

                    objX.SubItems.Add(JD)

                    ' Codes of 0 or below, including every error code and -1, colour the row red.
                    ' A code of 1 keeps the default colour, and 2 colours it orange.
                    If ja <= 0 Then
                        objX.BackColor = Color.Red
                    ElseIf ja = 1 Then
                        objX.BackColor = Color.Empty
                    Else
                        objX.BackColor = Color.Orange
                    End If

                    ' The four blanks pad the row so that ID lands at sub-item 11 and LOGNO at 12.
                    ' The other categories also keep these two positions, except category 10.
                    objX.SubItems.Add("")
                    objX.SubItems.Add("")
                    objX.SubItems.Add("")
                    objX.SubItems.Add("")

                    'Sub item hidden (used ItemCheck)
                    objX.SubItems.Add(rs.GetValue(_scnt))
                    ' Advances the row number only after the row has been fully built.
                    objX.SubItems.Add(rs.GetValue(_logn))

                    nIndex += 1
                End While
                rs.Close()

            ElseIf nHistoryType = 11 Then
                ' Alarm-check loop. Here only PC 1 uses the first image set, while PC 0 and PC 2
                ' rows share the second set.
                While rs.Read
                    strPreModel = rs.GetValue(_model)

                    If rs.GetValue(_pctl) = 1 Then
                        Dim md1 As String = Trim(rs.GetValue(_model))
                        If md1 = "EAGLE2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 20)
                        ElseIf md1 = "GX-2012" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 26)
                            '-->2018/05/30 Add Start
                        ElseIf md1 = "Gas Tracer" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 28)
                            '<--2018/05/30 Add End
                        ElseIf md1 = "GX-2009" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 18)
                            '2019-12/17 Add START
                        ElseIf md1 = "CX-2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 32)
                            '2019-12/17 Add END
                        ElseIf md1 = "GP-03" Or md1 = "OX-03" Or md1 = "HS-03" Or md1 = "CO-03" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 34)
                        ElseIf md1 = "GX-3R" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 36)
                        ElseIf md1 = "GX-3R Pro" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 38)

                        End If
                    Else
                        Dim mds As String = Trim(rs.GetValue(_model))
                        If mds = "GX-2012" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 41)
                            '-->2018/05/30 Add Start
                        ElseIf mds = "Gas Tracer" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 42)
                            '<--2018/05/30 Add End
                        ElseIf mds = "GX-2009" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 40)
                            '2019-12/17 Add START
                        ElseIf mds = "CX-2" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 43)
                            '2019-12/17 Add END
                        ElseIf mds = "GP-03" Or mds = "OX-03" Or mds = "HS-03" Or mds = "CO-03" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 44)
                        ElseIf mds = "GX-3R" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 45)
                        ElseIf mds = "GX-3R Pro" Then
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 46)

                        End If

                    End If

                    objX.SubItems.Add(rs.GetValue(_serl))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_stid))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_user))

                    'in CalHist
                    objX.SubItems.Add(rs.GetValue(_model))

                    'in CalHist
                    objX.SubItems.Add(Format(rs.GetValue(_ldate), "G"))

                    ' Counts how many of the displayed results read PASS.
                    nCount = 0

                    ' The first result column is evaluated only for the two model strings tested
                    ' here. Other models show "---" there and cannot add to the count.
                    If Trim(rs.GetValue(_model)) = "GX-3R Pro" Or Trim(rs.GetValue(_model)) = "GX-3R" Then

                        ' A numeric 1 shows PASS and 0 shows FAIL, any other number shows "----",
                        ' and non-numeric stored text is shown unchanged.
                        If IsNumeric(rs.GetValue(_j_lt)) Then
                            str = IIf(rs.GetValue(_j_lt) = 1, "PASS", IIf(rs.GetValue(_j_lt) = 0, "FAIL", "----"))
                        Else
                            str = rs.GetValue(_j_lt)
                        End If

                        objX.SubItems.Add(str)

                        If str = "PASS" Then nCount = nCount + 1

                    Else
                        objX.SubItems.Add("---")

                    End If

                    If IsNumeric(rs.GetValue(_j_bz)) Then
                        str = IIf(rs.GetValue(_j_bz) = 1, "PASS", IIf(rs.GetValue(_j_bz) = 0, "FAIL", "----"))
                    Else
                        str = rs.GetValue(_j_bz)
                    End If

                    objX.SubItems.Add(str)

                    If str = "PASS" Then nCount = nCount + 1

                    If IsNumeric(rs.GetValue(_j_vb)) Then
                        str = IIf(rs.GetValue(_j_vb) = 1, "PASS", IIf(rs.GetValue(_j_vb) = 0, "FAIL", "----"))
                    Else
                        str = rs.GetValue(_j_vb)
                    End If

                    objX.SubItems.Add(str)

                    If str = "PASS" Then nCount = nCount + 1

                    ' Both branches set 2, so the row counts as a full pass only when exactly two
                    ' results read PASS.
                    If Trim(rs.GetValue(_model)) = "GX-3R Pro" Then
                        nDb = 2
                    Else
                        nDb = 2
                    End If

                    ' Traced: nCount 0 gives red, 2 gives the default colour, and 1 or 3 gives
                    ' orange.
                    If nCount = 0 Then
                        objX.BackColor = Color.Red
                    ElseIf nCount = nDb Then
                        objX.BackColor = Color.Empty
                    Else
                        objX.BackColor = Color.Orange
                    End If

                    ' Two blanks after the three results keep ID at sub-item 11 and LOGNO at 12.
                    objX.SubItems.Add("")
                    objX.SubItems.Add("")

                    'Sub item hidden (used ItemCheck)
                    objX.SubItems.Add(rs.GetValue(_scnt))
                    objX.SubItems.Add(rs.GetValue(_logn))

                    nIndex += 1
                End While

                rs.Close()
            Else
                ' Handles every remaining category. Each case picks the image index for its list
                ' item; category 10 creates its items later, inside its own loop.
                While rs.Read
                    'CalHist
                    curser_sn = rs.GetValue(_serl)
                    curser_day = rs.GetValue(_ldate)
                    curser_md = rs.GetValue(_model)
                    'ログ情報をいれる
                    Select Case nHistoryType
                        Case 4
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 10)
                            nIndex += 1

                        Case 7
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 23)
                            nIndex += 1

                        ' PonPoff works from the model, serial and date, and the result is read
                        ' back through thisdate and lastdate. A new item is added only when
                        ' thisdate differs from the previous row's, so consecutive records with
                        ' the same thisdate give a single list row.
                        Case 8
                            PonPoff(curser_md, curser_sn, curser_day, thisdate, lastdate)
                            If prevday <> thisdate Then
                                prevday = thisdate
                                objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 25)
                                nIndex += 1
                            Else
                                'a switch phenomenon
                            End If

                        Case 9
                            PonPoff(curser_md, curser_sn, curser_day, thisdate, lastdate)
                            If prevday <> thisdate Then
                                prevday = thisdate
                                objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 31)
                                nIndex += 1
                            Else
                                'a switch phenomenon
                            End If

                        Case 1
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 11)
                            nIndex += 1

                        Case 3
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 15)
                            nIndex += 1

                        Case 5
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 17)
                            nIndex += 1

                        ' Reached only by codes that have no case above. Category 10 is excluded
                        ' because it adds its own items further down.
                        Case Else
                            If nHistoryType <> 10 Then
                                objX = lvwHistory.Items.Add(Format(nIndex, "0000"), LVM_HISTORY_LOGNO_COL)
                                nIndex += 1
                            End If

                    End Select

                    ' Category 10 writes the common columns on each of its per-change rows
                    ' instead.
                    If nHistoryType <> 10 Then
                        objX.SubItems.Add(rs.GetValue(_serl))
                        'in CalHist
                        objX.SubItems.Add(rs.GetValue(_stid))
                        'in CalHist
                        objX.SubItems.Add(rs.GetValue(_user))
                        'in CalHist
                        objX.SubItems.Add(rs.GetValue(_model))
                        'in CalHist
                        objX.SubItems.Add(Format(rs.GetValue(_ldate), "G"))
                    End If

                    ' The session count goes in column 6, followed by four blanks to reach the
                    ' hidden positions.
                    If nHistoryType = 4 Or nHistoryType = 1 Then
                        objX.SubItems.Add(rs.GetValue(_dcnt))
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                    ElseIf nHistoryType = 7 Then
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                    ElseIf nHistoryType = 8 Or nHistoryType = 9 Then
                        ' Categories 8 and 9 show the two dates from PonPoff in columns 6 and 7.
                        ' Station, user and date are hidden at the end.
                        objX.SubItems.Add(Format(thisdate, "G"))
                        objX.SubItems.Add(Format(lastdate, "G"))
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                    ElseIf nHistoryType = 3 Then
                        ' The gas number is shown 1-based, so a stored 0 displays as "1". The
                        ' marker 15 from the power-event part displays as "-".
                        NoteOrDate = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(_gasn))
                        If NoteOrDate = "15" Then
                            objX.SubItems.Add("-")
                        Else
                            objX.SubItems.Add(CStr(CInt(NoteOrDate) + 1))
                        End If
                        NoteOrDate = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(_gasm))
                        objX.SubItems.Add(NoteOrDate)
                        ' LOGNO -1 marks a power-event row. Its ALARM_TYPE (POWER_TYPE) of 0 means
                        ' POWER OFF, and any other value means POWER ON.
                        If rs.GetValue(_logn) = -1 Then
                            If rs.GetValue(_j_rs) = 0 Then
                                NoteOrDate = "POWER OFF"
                            Else
                                NoteOrDate = "POWER ON"
                            End If

                            objX.SubItems.Add(NoteOrDate)
                        Else
                            ' Alarm and trouble values are formatted by GasValueAtFormat with
                            ' fixed arguments.
                            objX.SubItems.Add(g_ClsOther.GasValueAtFormat(rs.GetValue(_j_rs), 0, -101.0F, -101.0F, -101, -101.0F, "", False))
                        End If
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                    ElseIf nHistoryType = 10 Then
                        ' The raw settings text for this row.
                        NoteOrDate = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(_sdata))
                        GasType = Trim(rs.GetValue(_model))
                        '2019.10.30 Modify Start
                        If GasType = "GX-3R" Or GasType = "GX-3R Pro" Then
                            ' Only the two model strings tested here are compared with the
                            ' previous settings text. The comparison fills Jdgs and _cnt.
                            Call getChangeData(stt, NoteOrDate, Jdgs, _cnt)
                        End If
                        '2019.10.30 Modify End

                        For o As Integer = 0 To _cnt - 1
                            '変更データをリストボックスに表示する
                            objX = lvwHistory.Items.Add(Format(nIndex, "0000"), 48)
                            nIndex += 1
                            objX.SubItems.Add(rs.GetValue(_serl))
                            'in CalHist
                            objX.SubItems.Add(rs.GetValue(_stid))
                            'in CalHist
                            objX.SubItems.Add(rs.GetValue(_user))
                            'in CalHist
                            objX.SubItems.Add(rs.GetValue(_model))
                            'in CalHist
                            objX.SubItems.Add(Format(rs.GetValue(_ldate), "G"))
                            ' Each change entry is split at its first tab: "A<tab>B" gives "A" in
                            ' column 6 and "B" in column 7. An entry with no tab makes the length
                            ' -1, which Mid rejects.
                            objX.SubItems.Add(Mid(Jdgs(o), 1, InStr(Jdgs(o), vbTab) - 1))
                            objX.SubItems.Add(Mid(Jdgs(o), InStr(Jdgs(o), vbTab) + 1))
                        Next o
                        ' Saves this row's data as the baseline, so the next row is compared with
                        ' it. This relies on the rows being ordered by serial and change date.
                        stt = NoteOrDate

                    ElseIf nHistoryType = 5 Then
                        ' Notes longer than 30 characters are cut to 30 and marked with "*", so a
                        ' 45-character note shows its first 30 characters followed by "*".
                        NoteOrDate = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(_note))
                        If Len(NoteOrDate) > 30 Then
                            NoteOrDate = Mid(NoteOrDate, 1, 30) & "*"
                        End If
                        objX.SubItems.Add(NoteOrDate)
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                        objX.SubItems.Add("")
                    End If

                    ' Appends the hidden ID and LOGNO to the item built last for this record.
                    objX.SubItems.Add(rs.GetValue(_scnt))
                    objX.SubItems.Add(rs.GetValue(_logn))
                End While
                rs.Close()
            End If

            ' A width of -2 asks the ListView to size each column to its header text.
            For nColumn = 0 To CShort(lvwHistory.Columns.Count - 1)
                lvwHistory.Columns.Item(nColumn).Width = -2
            Next

            ' Categories 8 and 9 hide the station, user and date columns (indices 2, 3 and 5),
            ' leaving the two PonPoff dates visible.
            If nHistoryType = 8 Or nHistoryType = 9 Then
                lvwHistory.Columns.Item(2).Width = 0
                lvwHistory.Columns.Item(3).Width = 0
                lvwHistory.Columns.Item(5).Width = 0
            ElseIf nHistoryType = 11 And strPreModel = "GX-3R" Then
                lvwHistory.Columns.Item(6).Width = 0
            ElseIf nHistoryType = 11 And strPreModel = "GX-3R Pro" Then
                lvwHistory.Columns.Item(6).Width = 0
            End If

            lvwHistory.EndUpdate()

            ' Stores the item count, which is one past the last item index, for other code on the
            ' form.
            m_lastSelectedIndex = CShort(lvwHistory.Items.Count)

            ' The header control is hidden for categories 3, 10 and 11 and shown for all others.
            If nHistoryType = 3 Or nHistoryType = 10 Or nHistoryType = 11 Then
                lhdHeader.Visible = False
            Else
                lhdHeader.Visible = True
            End If

        Finally
            ' Runs whether the query or the fill succeeded or threw. With no Catch, any exception
            ' still reaches the caller after the connection is closed.
            If Not DB Is Nothing Then DB.Disconnect()
        End Try

    End Sub

End Class
