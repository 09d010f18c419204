' Deletes history records chosen in the form's tree and list views from the log database, and
' deletes files on disk that belong to them. The scope depends on the list layout and on the
' images of the selected list row and tree node. It can be one record from the list, or rows
' matched by serial, station and user values taken from the tree path. It can also be one record
' type, one calendar month, or a combination of these. Child tables are reached through LOG_HEAD
' SEQNO values matched against their RELNO column, and every statement runs inside one
' transaction. After the commit, the paths gathered by getTrendFolder are deleted, and then the
' tree is rebuilt and the previous selection is walked again, or the list and detail pane are
' refreshed.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


Partial Public Class frmLog
    Inherits System.Windows.Forms.Form
    '----------------------------------------------------------------------------------------------------------------------------------------
    Private Sub deleteHistoryList()
        'deletes file in History Tree, List and Database

        Dim trendFolder() As String = Nothing

        Dim myConnectionID As Integer
        Dim myUserId As Short
        Dim resultFlag As Integer

        ' Starts as Nothing so that the Finally block can test it, even when the constructor was
        ' never reached or threw.
        Dim olecon As General.OleDbCon = Nothing

        ' mySQL holds whichever statement runs next. mySQL1 holds the "WHERE ..." filter built
        ' from the tree path, which is shared by the SEQNO query and the USB deletes.
        Dim mySQL As String = ""
        Dim mySQL1 As String = ""
        Dim mySQL2 As String = ""
        Dim jstring As String
        ' Comma-separated SEQNO values read from LOG_HEAD, pasted into "IN (...)" lists for
        ' LOG_HEAD and for the RELNO columns of the child tables.
        Dim datarelno As String

        Dim myUser As String = ""
        Dim myStationId As String = ""

        Dim myResult As Integer
        Dim myID As Integer             'Items ID Tab (Listview)
        Dim myLogNo As String = ""      'Items Log No Qty (Listview)
        Dim myTimeDate As Date          'Items Time Date (Listview)
        Dim myItemIndex As Integer = 0  'Items Image Index (Listview)
        Dim myRemarks As String = ""    'Items Remarks Qty (Listview)
        ' Keeps an untouched copy of the tree path for reselecting nodes after the refresh,
        ' because search is cut down segment by segment while the filter is built.
        Dim selectedTag As String
        Dim tagparent As System.Windows.Forms.TreeNode
        Dim search As String
        Dim trvNode As System.Windows.Forms.TreeNode
        Dim myImgIndex As Short
        Dim mySelIndex As Short
        Dim rowCount As Integer

        ' True means single-record mode, where the clicked list row identifies one record. False
        ' means the scope comes from the tree path and the filter checkboxes.
        Dim resultAllFlag As Boolean
        ' Becomes False when the station filter had to take its value from the list row's text;
        ' this then stops the user filter from being added.
        Dim i As Boolean

        Dim Columncount As Integer
        Dim mydataset As System.Data.Common.DbDataReader
        Dim datestart As String

        Dim myNodeCollection As System.Windows.Forms.TreeNodeCollection
        ' Scope code from 1 to 7 that picks the delete branch below. It stays 0 when no image
        ' combination matches, and then no delete in filter mode runs.
        Dim mySearchRoot As Short
        ' Either the last path segment or the path without its last segment. When it is used in a
        ' month range, its first four characters are read as the year and characters six and seven
        ' as the month.
        Dim mySearchKey As String
        Dim myNodeSearch As String
        Dim myNodeIndex As Integer

        ' Sets cursor during process
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' There is no Catch, so any exception reaches the caller after the Finally block has
        ' disconnected and restored the cursor.
        Try

            'Special Set Up for List View
            If lvwHistory.Columns(0).Text = g_ClsAppMessage.GetMessage("String121") Then
                'Key Items for Clearing 
                resultAllFlag = True
                ' The column 0 header matches message String121 only when the list shows
                ' individual records. In that layout the cells of the clicked row supply the key
                ' of the record. m_lastSelectedIndex must index an existing row, otherwise Items()
                ' throws.
                myID = lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_ID_COL).Text
                myStationId = lvwHistory.Items(m_lastSelectedIndex).SubItems(1).Text
                myUser = lvwHistory.Items(m_lastSelectedIndex).SubItems(4).Text
                myLogNo = lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_LOGNO_COL).Text
                ' With Option Strict Off, the cell text is converted to Date using the current
                ' culture. Text that cannot be parsed throws an InvalidCastException before the
                ' database is opened.
                myTimeDate = lvwHistory.Items(m_lastSelectedIndex).SubItems(5).Text
                myRemarks = lvwHistory.Items(m_lastSelectedIndex).SubItems(8).Text
                ' Compared below against 45 and 46 to send the single-record deletes for some
                ' result types to the USB table instead.
                myItemIndex = lvwHistory.Items(m_lastSelectedIndex).ImageIndex
            Else
                ' Filter mode: the scope is taken from the selected tree node and from the
                ' checkboxes.
                resultAllFlag = False
            End If

            'Find the selected Key from Listview
            search = tvwHistory.SelectedNode.FullPath
            ' The tree path is joined with "\" separators, which is why every split below searches
            ' for that character.
            selectedTag = search
            trvNode = Me.tvwHistory.SelectedNode
            ' This is read from the list row even in filter mode, so a row must be selected here
            ' as well.
            myImgIndex = lvwHistory.Items(m_lastSelectedIndex).ImageIndex
            mySearchKey = ""

            'Find the first item in the selectedTAG
            If resultAllFlag = False Then
                ' For a path "A\B\C": with rdbType checked and a row image other than 4, the key
                ' is "C". With rdbType checked and image 4, the key is the row's text. With
                ' rdbType unchecked, the key is "A\B", or the whole path when it contains no "\".
                If rdbType.Checked = True Then
                    If myImgIndex = 4 Then
                        mySearchKey = lvwHistory.Items(m_lastSelectedIndex).Text
                    Else
                        mySearchKey = Mid(search, InStrRev(search, "\") + 1)
                    End If
                Else
                    If InStr(search, "\") > 0 Then
                        mySearchKey = Mid(search, 1, InStrRev(search, "\") - 1)
                    Else
                        mySearchKey = search
                    End If
                End If

                ' The row image and the tree node image together choose the scope. Image groups
                ' that are not listed leave mySearchRoot at 0.
                Select Case myImgIndex
                    Case 2, 3, 18, 20, 26, 28, 36, 38
                        ' Scope 1 removes everything tied to the collected SEQNOs in every child
                        ' table, plus the USB rows that match the filter.
                        mySearchRoot = 1        'for lvwHistory
                    Case 4
                        If trvNode Is Nothing Then
                            ' Scope 6 removes one month from every table, with no unit filter.
                            mySearchRoot = 6
                        Else
                            'Find Station ID 2level deeper from lvwHistory
                            Select Case trvNode.ImageIndex
                                ' When the tree node has one of the type images, a node with no
                                ' parent gives scope 5 (one month and one type for all units), and
                                ' a node with a parent gives scope 3 (one month and one type for
                                ' the filtered units). Any other tree image leaves the scope at 0.
                                Case 5, 6, 7, 8, 9, 16, 22, 24, 30, 47, 48
                                    tagparent = trvNode.Parent
                                    If tagparent Is Nothing Then
                                        mySearchRoot = 5
                                    Else
                                        mySearchRoot = 3
                                    End If
                            End Select
                        End If

                    Case 5, 6, 7, 8, 9, 16, 22, 24, 30, 47, 48
                        If trvNode Is Nothing Then
                            ' Scope 4 removes every row of the type given by the row image,
                            ' whatever its unit or date.
                            mySearchRoot = 4
                        Else
                            Select Case trvNode.ImageIndex
                                Case 2, 3, 18, 20, 26, 28, 36, 38
                                    ' Scope 2 removes the type given by the row image, limited to
                                    ' the collected SEQNOs. Scope 7 removes it for one month
                                    ' across all units.
                                    mySearchRoot = 2
                                Case 4
                                    mySearchRoot = 7
                            End Select
                        End If
                End Select

                'Find station id for action determination
                i = True
                ' Each ticked checkbox takes the next leading segment of search. For "A\B\C" with
                ' all three ticked, the filter becomes SERIALNO 'A', STATIONID 'B' and USERID 'C'.
                ' Unticked boxes take no segment, so the next box reads the same segment.
                If chkSerialNo.Checked = True Then
                    mySQL1 = "WHERE"
                    If InStr(search, "\") > 0 Then
                        ' InStr is 1-based, so Substring(0, pos - 1) is the text before the first
                        ' "\". Apostrophes are doubled so that a value with one quote stays inside
                        ' the SQL string literal.
                        mySQL1 = mySQL1 & " SERIALNO = '" & search.Substring(0, InStr(search, "\") - 1).Replace("'", "''") & "'"
                        search = Mid(search, InStr(search, "\") + 1)
                    Else
                        mySQL1 = mySQL1 & " SERIALNO = '" & search.Replace("'", "''") & "'"
                        search = ""

                    End If
                End If
                ' The first condition opens with WHERE and later ones are chained with AND, so the
                ' clause stays valid whatever subset of checkboxes is ticked.
                If chkStationID.Checked = True Then
                    If mySQL1 = "" Then
                        mySQL1 = "WHERE"
                    Else
                        mySQL1 &= " AND"
                    End If
                    If InStr(search, "\") > 0 Then
                        mySQL1 = mySQL1 & " STATIONID = '" & search.Substring(0, InStr(search, "\") - 1).Replace("'", "''") & "'"
                        search = Mid(search, InStr(search, "\") + 1)
                    Else
                        If search = "" Then
                            ' When the path has no segment left for the station, the list row's
                            ' first column supplies the station.
                            mySQL1 = mySQL1 & " STATIONID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"
                            ' Stops the user filter from reading the same list text that was just
                            ' used for the station.
                            i = False
                        Else
                            mySQL1 = mySQL1 & " STATIONID = '" & search.Replace("'", "''") & "'"
                            search = ""
                        End If
                    End If
                End If
                ' The user filter falls back to the list row text the same way, but only when the
                ' station filter did not already use it.
                If chkUserID.Checked = True And i = True Then
                    If mySQL1 = "" Then
                        mySQL1 = "WHERE"
                    Else
                        mySQL1 &= " AND"
                    End If
                    If InStr(search, "\") > 0 Then
                        mySQL1 = mySQL1 & " USERID = '" & search.Substring(0, InStr(search, "\") - 1).Replace("'", "''") & "'"
                        search = Mid(search, InStr(search, "\") + 1)
                    Else
                        If search = "" Then
                            mySQL1 = mySQL1 & " USERID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"

                        Else
                            mySQL1 = mySQL1 & " USERID = '" & search.Replace("'", "''") & "'"
                            search = ""
                        End If
                    End If
                End If
            Else        'for resultALLfLAG
                ' For "A\B\C": with rdbType checked, the text before the last "\" is "A\B" and its
                ' last segment "B" is used. Otherwise Substring starts at the 1-based position of
                ' the last "\", which gives "C". With no "\", InStrRev returns 0 and the whole
                ' string is kept.
                If rdbType.Checked = True Then
                    datestart = search.Substring(0, InStrRev(search, "\") - 1)
                    datestart = Mid(datestart, InStrRev(datestart, "\") + 1)
                Else
                    datestart = search.Substring(InStrRev(search, "\"))
                End If

                ' Maps the localized category name to a result code for the single-record branch.
                ' A name matching none of these leaves myResult at 0, so no delete runs, but the
                ' commit and the list refresh still happen.
                Select Case datestart
                    Case g_ClsAppMessage.GetMessage("String061") : myResult = 4
                    Case g_ClsAppMessage.GetMessage("String062") : myResult = 1
                    Case g_ClsAppMessage.GetMessage("String063") : myResult = 2
                    Case g_ClsAppMessage.GetMessage("String064") : myResult = 6
                    Case g_ClsAppMessage.GetMessage("String065") : myResult = 3
                    Case g_ClsAppMessage.GetMessage("String066") : myResult = 5
                    Case g_ClsAppMessage.GetMessage("String069") : myResult = 7
                    Case g_ClsAppMessage.GetMessage("String070") : myResult = 8
                    ' This code takes the value of the list's ID column constant, and it is
                    ' handled only if the later Select has a case equal to that value.
                    Case g_ClsAppMessage.GetMessage("String234") : myResult = LVM_HISTORY_ID_COL
                    Case g_ClsAppMessage.GetMessage("String080") : myResult = 9
                    Case g_ClsAppMessage.GetMessage("String233") : myResult = 10
                End Select

            End If

            'Open the database.
            olecon = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            ' All deletes share this transaction, and files on disk are removed only after
            ' CommitTrans succeeds. A failing statement skips the commit and the file loop.
            olecon.BeginTrans()

            If resultAllFlag = False Then
                'Collect the record numbers of the selected items
                datarelno = ""
                ' An empty filter leaves datarelno empty. The branches below then either skip
                ' their RELNO deletes or run statements without SEQNO lists.
                If mySQL1 <> "" Then
                    mySQL2 = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & mySQL1
                    mySQL = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & mySQL1
                    mydataset = olecon.SelectSql(mySQL)
                    jstring = ""
                    ' Builds "s1,s2,s3": jstring is empty before the first value and a comma
                    ' afterwards, so there is no leading or trailing separator.
                    Do While mydataset.Read()
                        datarelno &= jstring & mydataset.GetValue(0)
                        jstring = ","
                    Loop
                    mydataset.Close()
                End If

                ' The LOG_HEAD delete goes first so that getTrendFolder receives its text. The
                ' child-table deletes follow, matching RELNO against the same SEQNO list.
                If mySearchRoot = 1 Then
                    If datarelno <> "" Then
                        mySQL = "DELETE"
                        mySQL &= " FROM LOG_HEAD"
                        mySQL &= " WHERE SEQNO IN (" & datarelno & ")"
                        'Get Trend Path
                        getTrendFolder(olecon, mySQL, trendFolder)
                        'Execute Delete Sql
                        olecon.ExecuteSql(mySQL)

                        ' The child tables refer to LOG_HEAD through RELNO, so reusing datarelno
                        ' removes the rows that belong to each deleted header.
                        mySQL = "DELETE"
                        mySQL &= " FROM INTERVAL_EVENT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM INTERVAL_DATA"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM ALARM_DATA"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM CHISTORY"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM BUMP"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM ALARM_EVENT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM TROUBLE_EVENT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM POWER_EVENT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM SNAPSHOT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM LEAK"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM ALARM_CHECK"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM SETTING_EVENT"
                        mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                        olecon.ExecuteSql(mySQL)
                    End If
                    'Usb file
                    mySQL = "DELETE"
                    ' Appends the same filter used for the SEQNO query, so the USB rows for the
                    ' same serial, station and user are removed. With no box ticked, mySQL1 is
                    ' empty and this statement has no WHERE clause.
                    mySQL &= " FROM USB "
                    mySQL &= mySQL1
                    olecon.ExecuteSql(mySQL)

                ElseIf mySearchRoot = 2 Then
                    ' Scope 2 selects the tables by the list row's image and limits the rows to
                    ' the collected SEQNOs.
                    Select Case myImgIndex
                        Case 6
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            ' LOG_HEAD holds several record types, told apart by the prefix of
                            ' NAMES, so each type deletes only its own headers.
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'AL%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)
                        Case 5
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'IV%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM INTERVAL_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)
                        Case 7
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM CHISTORY"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                olecon.ExecuteSql(mySQL)
                            End If
                            ' The USB table keeps several record kinds in one table, so the ITEM
                            ' value narrows the filtered delete to one kind.
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM = 'CALIBRATION'"
                            olecon.ExecuteSql(mySQL)
                        Case 8
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM BUMP"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                olecon.ExecuteSql(mySQL)
                            End If
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM = 'BUMP TEST'"
                            olecon.ExecuteSql(mySQL)
                        ' Exception-type records are spread over three event tables, and all three
                        ' are cleared for the same SEQNO list.
                        Case 9
                            'for Exceptions and Warnings
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM TROUBLE_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM POWER_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)
                        Case 24
                            'Snapshot
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'SS%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM SNAPSHOT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)
                        Case 30
                            'Leak Test
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'LK%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM LEAK"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)
                        Case 47
                            ' alarmcheck
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM ALARM_CHECK"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                olecon.ExecuteSql(mySQL)
                            End If
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM = 'ALARM CHECK'"
                            olecon.ExecuteSql(mySQL)
                        Case 48
                            mySQL = "DELETE"
                            mySQL &= " FROM SETTING_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            olecon.ExecuteSql(mySQL)
                    End Select

                ElseIf mySearchRoot = 3 Then
                    'Delete items of one month
                    Select Case trvNode.ImageIndex
                        ' Scope 3 selects the tables by the tree node's image rather than the
                        ' row's image, and adds a one-month date range to the SEQNO limit.
                        Case 6
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'AL%'"
                            ' The month is built from mySearchKey. For a key that begins
                            ' "YYYY-MM", the range runs from "YYYY-MM-01" inclusive up to the
                            ' first day of the next month, exclusive. Format "s" gives ISO text,
                            ' and Substring(0, 10) keeps only the date part. AddMonths(1) carries
                            ' month 12 over to month 1 of the next year.
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)
                        Case 5
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'IV%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM INTERVAL_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ") "
                            olecon.ExecuteSql(mySQL)
                        Case 7
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM CHISTORY"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                    "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                ' CHISTORY rows are split by CAL_DATE_PC. Rows holding the literal
                                ' 12/31/1899 are matched on DATES, and all other rows on
                                ' CAL_DATE_PC. Together the two statements give each row exactly
                                ' one date test for the month.
                                mySQL &= " AND CAL_DATE_PC = #12/31/1899#"
                                olecon.ExecuteSql(mySQL)

                                mySQL = "DELETE"
                                mySQL &= " FROM CHISTORY"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                mySQL &= " AND CAL_DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                    "# AND CAL_DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                mySQL &= " AND CAL_DATE_PC <> #12/31/1899#"
                                olecon.ExecuteSql(mySQL)
                            End If
                            ' The USB calibration rows for the filtered units are limited to the
                            ' same month, using their TIMEDATE column.
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM ='CALIBRATION'"
                            mySQL &= " AND TIMEDATE >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND TIMEDATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 8
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM BUMP"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                    "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                ' BUMP uses the same split as CHISTORY. DATE_PC equal to
                                ' 12/31/1899 sends the month test to DATES, and any other value is
                                ' tested directly.
                                mySQL &= " AND DATE_PC = #12/31/1899#"
                                olecon.ExecuteSql(mySQL)

                                mySQL = "DELETE"
                                mySQL &= " FROM BUMP"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                mySQL &= " AND DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                    "# AND DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                mySQL &= " AND DATE_PC <> #12/31/1899#"
                                olecon.ExecuteSql(mySQL)
                            End If
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM ='BUMP TEST'"
                            mySQL &= " AND TIMEDATE >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND TIMEDATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 9
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM TROUBLE_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM POWER_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 24
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'SS%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM SNAPSHOT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ") "
                            olecon.ExecuteSql(mySQL)
                        Case 30
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE SEQNO IN (" & datarelno & ") AND [NAMES] LIKE 'LK%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM LEAK"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ") "
                            olecon.ExecuteSql(mySQL)
                        Case 47
                            If datarelno <> "" Then
                                mySQL = "DELETE"
                                mySQL &= " FROM ALARM_CHECK"
                                mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                                mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                    "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                olecon.ExecuteSql(mySQL)
                            End If
                            mySQL = "DELETE"
                            mySQL &= " FROM USB "
                            mySQL &= mySQL1
                            mySQL &= " AND ITEM ='ALARM CHECK'"
                            mySQL &= " AND TIMEDATE >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND TIMEDATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 48
                            mySQL = "DELETE"
                            mySQL &= " FROM SETTING_EVENT"
                            mySQL &= " WHERE RELNO IN (" & datarelno & ")"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                    End Select

                ElseIf mySearchRoot = 4 Then
                    'Delete all items of a type
                    Select Case myImgIndex
                        ' Scope 4 applies no unit or date limit, so each case removes every row of
                        ' its type from the tables involved.
                        Case 6
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'AL%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)
                        Case 5
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'IV%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM INTERVAL_EVENT"
                            olecon.ExecuteSql(mySQL)
                        Case 7
                            'for calibrate
                            mySQL = "DELETE"
                            mySQL &= " FROM CHISTORY"
                            olecon.ExecuteSql(mySQL)
                        Case 8
                            'for Bumptest
                            mySQL = "DELETE"
                            mySQL &= " FROM BUMP"
                            olecon.ExecuteSql(mySQL)
                        Case 9
                            'for Exceptions and Warnings
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_EVENT"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM TROUBLE_EVENT"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM POWER_EVENT"
                            olecon.ExecuteSql(mySQL)
                        Case 24
                            'for Systemmessages
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'SS%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            'Execute Delete Sql
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM SNAPSHOT"
                            olecon.ExecuteSql(mySQL)
                        Case 30
                            'Leak Test
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'LK%'"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            'Execute Delete Sql
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM LEAK"
                            olecon.ExecuteSql(mySQL)
                        Case 47
                            ' alarmcheck
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_CHECK"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            ' Only the USB rows whose ITEM marks them as alarm checks are removed
                            ' here. Other USB kinds are left in place.
                            mySQL &= " FROM USB WHERE ITEM = 'ALARM CHECK'"
                            olecon.ExecuteSql(mySQL)
                        Case 48
                            mySQL = "DELETE"
                            mySQL &= " FROM SETTING_EVENT"
                            olecon.ExecuteSql(mySQL)
                    End Select

                ElseIf mySearchRoot = 5 Or mySearchRoot = 7 Then
                    'Delete items of one month for all units
                    If mySearchRoot = 5 Then
                        ' Scope 5 takes the type from the tree node, and scope 7 takes it from the
                        ' list row. After that they share the same month-only deletes across all
                        ' units.
                        mySelIndex = trvNode.ImageIndex
                    Else
                        mySelIndex = myImgIndex
                    End If
                    Select Case mySelIndex
                        Case 6
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'AL%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)
                        Case 5
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'IV%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            ' Without a SEQNO limit, the month range alone decides which
                            ' INTERVAL_EVENT rows go. This can include rows whose header falls
                            ' outside the month.
                            mySQL = "DELETE"
                            mySQL &= " FROM INTERVAL_EVENT"
                            mySQL &= " WHERE "
                            mySQL &= " DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 7
                            mySQL = "DELETE"
                            mySQL &= " FROM CHISTORY"
                            mySQL &= " WHERE "
                            mySQL &= " DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            mySQL &= " AND CAL_DATE_PC = #12/31/1899#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM CHISTORY"
                            mySQL &= " WHERE "
                            mySQL &= " CAL_DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND CAL_DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            mySQL &= " AND CAL_DATE_PC <> #12/31/1899#"
                            olecon.ExecuteSql(mySQL)
                        Case 8
                            mySQL = "DELETE"
                            mySQL &= " FROM BUMP"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            mySQL &= " AND DATE_PC = #12/31/1899#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM BUMP"
                            mySQL &= " WHERE DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            mySQL &= " AND DATE_PC <> #12/31/1899#"
                            olecon.ExecuteSql(mySQL)
                        Case 9
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_EVENT"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM TROUBLE_EVENT"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM POWER_EVENT"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 24
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'SS%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM SNAPSHOT"
                            mySQL &= " WHERE "
                            mySQL &= " DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 30
                            mySQL = "DELETE"
                            mySQL &= " FROM LOG_HEAD"
                            mySQL &= " WHERE [NAMES] LIKE 'LK%'"
                            mySQL &= " AND DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            'Get Trend Path
                            getTrendFolder(olecon, mySQL, trendFolder)
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM LEAK"
                            mySQL &= " WHERE "
                            mySQL &= " DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                        Case 47
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_CHECK"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM USB"
                            mySQL &= " WHERE "
                            mySQL &= " TIMEDATE >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND TIMEDATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            mySQL &= " AND ITEM ='ALARM CHECK'"
                            olecon.ExecuteSql(mySQL)
                        Case 48
                            mySQL = "DELETE"
                            mySQL &= " FROM SETTING_EVENT"
                            mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                                "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            olecon.ExecuteSql(mySQL)
                    End Select

                ElseIf mySearchRoot = 6 Then
                    ' Scope 6 empties one month in every table. As in the other branches, the
                    ' LOG_HEAD delete is handed to getTrendFolder before it runs.
                    mySQL = "DELETE"
                    mySQL &= " FROM LOG_HEAD"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    'Get Trend Path
                    getTrendFolder(olecon, mySQL, trendFolder)
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM INTERVAL_EVENT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    ' The same sentinel split as above. CHISTORY rows with CAL_DATE_PC at
                    ' 12/31/1899 are tested on DATES, and the rest are tested on CAL_DATE_PC.
                    mySQL = "DELETE"
                    mySQL &= " FROM CHISTORY"
                    mySQL &= " WHERE "
                    mySQL &= " DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    mySQL &= " AND CAL_DATE_PC = #12/31/1899#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM CHISTORY"
                    mySQL &= " WHERE "
                    mySQL &= " CAL_DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND CAL_DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    mySQL &= " AND CAL_DATE_PC <> #12/31/1899#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM BUMP"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATES < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    mySQL &= " AND DATE_PC = #12/31/1899#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM BUMP"
                    mySQL &= " WHERE DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    mySQL &= " AND DATE_PC <> #12/31/1899#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM ALARM_EVENT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM TROUBLE_EVENT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM POWER_EVENT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM SNAPSHOT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM LEAK"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    ' ALARM_CHECK is limited here by DATE_PC, and USB below by TIMEDATE, each
                    ' table using its own date column.
                    mySQL = "DELETE"
                    mySQL &= " FROM ALARM_CHECK"
                    mySQL &= " WHERE "
                    mySQL &= " DATE_PC >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND DATE_PC < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM USB"
                    mySQL &= " WHERE "
                    mySQL &= " TIMEDATE >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND TIMEDATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)

                    mySQL = "DELETE"
                    mySQL &= " FROM SETTING_EVENT"
                    mySQL &= " WHERE DATES >= #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1), "s").Substring(0, 10) &
                        "# AND EVENT_DATE < #" & Format(New Date(CInt(mySearchKey.Substring(0, 4)), CInt(mySearchKey.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    olecon.ExecuteSql(mySQL)
                End If
            Else    'Single record from the list
                ' Single-record mode. The category code from the path chooses the tables, and the
                ' row's ID, time and remarks pick the record.
                Select Case myResult
                    Case 1, 4
                        'Mdi Delete File
                        '-------------------------------------------
                        mySQL = "DELETE "
                        mySQL &= " FROM LOG_HEAD "
                        ' myID is an Integer, so it enters the statement as a bare number and
                        ' needs no quoting.
                        mySQL &= " WHERE SEQNO = " & myID
                        'Get Trend Path
                        getTrendFolder(olecon, mySQL, trendFolder)

                        'Execute Delete Sql
                        olecon.ExecuteSql(mySQL)
                        'For Event File
                        If myResult = 4 Then
                            ' Code 4 also removes the interval events linked to this header,
                            ' because RELNO equals the header's SEQNO.
                            mySQL = "DELETE "
                            mySQL &= " FROM INTERVAL_EVENT "
                            mySQL &= " WHERE RELNO = " & myID
                            'Execute Delete Sql
                            olecon.ExecuteSql(mySQL)
                        End If
                    Case 2
                        'Check listview if its same (import or copy) then delete from usb file
                        'Else will be for the rest data files in iohist
                        '===================================================


                        If myItemIndex = 45 Or myItemIndex = 46 Then
                            'Usb file
                            mySQL = "DELETE"
                            mySQL &= " FROM USB"
                            ' Rows whose image is 45 or 46 are deleted from USB by SEQNO alone,
                            ' with no time test.
                            mySQL &= " WHERE SEQNO = " & myID
                            olecon.ExecuteSql(mySQL)

                        Else
                            'Delete the rest.
                            mySQL = "DELETE"
                            mySQL &= " FROM CHISTORY"
                            mySQL &= " WHERE SEQNO = " & myID
                            ' Format "s" with the "T" replaced by a space gives "yyyy-MM-dd
                            ' HH:mm:ss", so the row is matched to the second, as well as by SEQNO.
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)

                            mySQL = "DELETE"
                            mySQL &= " FROM CHISTORY"
                            mySQL &= " WHERE SEQNO = " & myID
                            ' A second pass on CAL_DATE_PC removes the record when its displayed
                            ' time came from that column rather than from DATES.
                            mySQL &= " AND CAL_DATE_PC = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)

                        End If
                    Case 6
                        'Check listview if its same (bump or copy) then delete from usb file
                        'Else will be for the rest data files in iohist
                        '===================================================

                        If myItemIndex = 45 Or myItemIndex = 46 Then
                            'Usb file
                            mySQL = "DELETE"
                            mySQL &= " FROM USB"
                            mySQL &= " WHERE SEQNO = " & myID
                            olecon.ExecuteSql(mySQL)

                        Else


                            'Delete the rest.
                            mySQL = "DELETE"
                            mySQL &= " FROM BUMP"
                            mySQL &= " WHERE SEQNO = " & myID
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)
                            'Delete the rest.
                            mySQL = "DELETE"
                            mySQL &= " FROM BUMP"
                            mySQL &= " WHERE SEQNO = " & myID
                            ' BUMP records are matched on DATES and then on DATE_PC, for the same
                            ' reason as CHISTORY above.
                            mySQL &= " AND DATE_PC = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)
                        End If

                    Case 3
                        'Exception: the remarks tell which event table holds the record

                        If InStr(myRemarks, "Fail") Then
                            ' The remarks decide the table: text containing "Fail" is checked
                            ' first and goes to TROUBLE_EVENT. Text containing "POWER" goes to
                            ' POWER_EVENT, and anything else goes to ALARM_EVENT.
                            mySQL = "DELETE"
                            mySQL &= " FROM TROUBLE_EVENT"
                            mySQL &= " WHERE SEQNO = " & myID
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            rowCount = olecon.ExecuteSql(mySQL)

                        ElseIf InStr(myRemarks, "POWER") Then

                            mySQL = "DELETE"
                            mySQL &= " FROM POWER_EVENT"
                            mySQL &= " WHERE SEQNO = " & myID
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)

                        Else
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_EVENT"
                            mySQL &= " WHERE SEQNO = " & myID
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            rowCount = olecon.ExecuteSql(mySQL)
                        End If
                    Case 7
                        'SystemMessage
                        mySQL = "DELETE "
                        mySQL &= " FROM LOG_HEAD "
                        mySQL &= " WHERE SEQNO = " & myID
                        ' This removes only the LOG_HEAD row and does not call getTrendFolder, so
                        ' no files are queued for deletion for this code.
                        olecon.ExecuteSql(mySQL)

                    Case 8
                        'Snapshot
                        Dim myPon As Date
                        Dim myPoff As Date
                        ' PonPoff fills myPon and myPoff from the row's user, station and time.
                        ' They bound the session whose snapshot headers and rows are removed.
                        PonPoff(myUser, myStationId, myTimeDate, myPon, myPoff)
                        mySQL = "DELETE"
                        mySQL &= " FROM LOG_HEAD"
                        mySQL &= " WHERE [NAMES] LIKE 'SS%'"
                        ' Format "G" writes the general date and time pattern of the current
                        ' culture. Both ends use <=, so records stamped exactly at myPon or myPoff
                        ' are included.
                        mySQL &= " AND DATES >= #" & Format(myPon, "G") & "# AND DATES <= #" & Format(myPoff, "G") & "#"
                        'Get Trend Path
                        getTrendFolder(olecon, mySQL, trendFolder)
                        'Execute Delete Sql
                        olecon.ExecuteSql(mySQL)

                        '===================================================
                        mySQL = "DELETE"
                        mySQL &= " FROM SNAPSHOT"
                        mySQL &= " WHERE "
                        ' SNAPSHOT rows are removed by the same inclusive window, without any
                        ' SEQNO link.
                        mySQL &= " DATES >= #" & Format(myPon, "G") & "# AND DATES <= #" & Format(myPoff, "G") & "#"
                        olecon.ExecuteSql(mySQL)
                        '----------------------------------------
                    Case 9
                        'Leak Test
                        Dim myPon As Date
                        Dim myPoff As Date
                        ' The leak-test record uses the same window as snapshots. Headers whose
                        ' NAMES start with "LK" and LEAK rows inside it are removed.
                        PonPoff(myUser, myStationId, myTimeDate, myPon, myPoff)
                        mySQL = "DELETE"
                        mySQL &= " FROM LOG_HEAD"
                        mySQL &= " WHERE [NAMES] LIKE 'LK%'"
                        mySQL &= " AND DATES >= #" & Format(myPon, "G") & "# AND DATES <= #" & Format(myPoff, "G") & "#"
                        'Get Trend Path

                        getTrendFolder(olecon, mySQL, trendFolder)

                        'Execute Delete Sql
                        olecon.ExecuteSql(mySQL)

                        mySQL = "DELETE"
                        mySQL &= " FROM LEAK"
                        mySQL &= " WHERE "
                        mySQL &= " DATES >= #" & Format(myPon, "G") & "# AND DATES <= #" & Format(myPoff, "G") & "#"

                        'Execute Delete Sql
                        olecon.ExecuteSql(mySQL)
                        '--------------------------
                    Case 11
                        ' alarmcheck
                        If myItemIndex = 45 Or myItemIndex = 46 Then
                            'Usb file
                            mySQL = "DELETE"
                            mySQL &= " FROM USB"
                            mySQL &= " WHERE SEQNO = " & myID
                            olecon.ExecuteSql(mySQL)

                        Else

                            'Delete the rest.
                            mySQL = "DELETE"
                            mySQL &= " FROM ALARM_CHECK"
                            mySQL &= " WHERE SEQNO = " & myID
                            mySQL &= " AND DATES = #" & Format(myTimeDate, "s").Replace("T", " ") & "#"
                            olecon.ExecuteSql(mySQL)
                        End If

                End Select
            End If

            ' All deletes are made permanent together here, and only then are files touched.
            olecon.CommitTrans()
            'When deleting records loop through arrTrend to know
            'if the images and rtf associated to the database is in the file if it is then delete it
            If Not trendFolder Is Nothing Then
                Dim file_Renamed As Integer
                Dim UbondTrendfolder As Integer
                ' trendFolder stays Nothing when no branch called getTrendFolder, and then the
                ' loop is skipped.
                UbondTrendfolder = trendFolder.GetUpperBound(0)
                For file_Renamed = 0 To UbondTrendfolder
                    ' Dir returns an empty string for a missing path, so entries whose file is
                    ' already gone are skipped instead of making Kill throw.
                    If Dir(trendFolder(file_Renamed), FileAttribute.Normal) <> "" Then
                        Kill(trendFolder(file_Renamed))
                    End If
                Next
            End If

            '3. delete treenode

            If Not resultAllFlag = True Then
                ' m_DoNotExec stays True only while RefreshHistoryTree rebuilds the nodes, and is
                ' set back to False straight after.
                m_DoNotExec = True
                RefreshHistoryTree()
                m_DoNotExec = False
                myNodeCollection = tvwHistory.Nodes

                ' Walks the saved path one segment at a time. For "A\B\C" it finds "A" among the
                ' root nodes, then "B" among A's children, then "C", selecting and expanding each
                ' node it finds.
                Do While Not selectedTag = ""

                    If InStr(selectedTag, "\") > 0 Then
                        myNodeSearch = selectedTag.Substring(0, InStr(selectedTag, "\") - 1)
                        ' Substring with the 1-based InStr result as a 0-based start drops the
                        ' segment together with its "\".
                        selectedTag = selectedTag.Substring(InStr(selectedTag, "\"))

                    Else
                        myNodeSearch = selectedTag
                        selectedTag = ""
                    End If
                    ' A negative index means the segment no longer exists, for example because the
                    ' delete removed the node's last record.
                    myNodeIndex = g_ClsOther.GetTreeViewNodeIndex(myNodeCollection, myNodeSearch)
                    If myNodeIndex < 0 Then
                        ' The list is emptied so that it no longer shows records of a node that
                        ' has gone, and the walk stops at the deepest node it found.
                        lvwHistory.Clear()
                        Exit Do
                    Else
                        tvwHistory.SelectedNode = myNodeCollection.Item(myNodeIndex)

                        tvwHistory.SelectedNode.Expand()
                        myNodeCollection = tvwHistory.SelectedNode.Nodes

                    End If

                Loop

            Else
                ' In single-record mode the tree is left as it is. Only the list is reloaded and
                ' the detail pane cleared.
                RefreshHistoryList()
                ClearHistoryDetail()
            End If
        Finally
            ' Runs on success and on error alike. It disconnects when a connection object was
            ' created and always restores the cursor set at the start.
            If Not olecon Is Nothing Then olecon.Disconnect()
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Try
    End Sub

End Class
