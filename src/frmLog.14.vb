' Deletes the history selected in the tvwHistory tree from the log database and from disk, then
' rebuilds the tree and reselects what is left. The image index of the selected node, and of its
' parent and grandparent, picks one of seven deletion scopes. The node's path supplies the serial
' number, station and user filter values (per the checked boxes) and a year-month, which becomes a
' one-month date range. The filter values pick a SEQNO list from LOG_HEAD, and the child tables
' are matched on RELNO against that list. All deletes run in one transaction on one connection.
' Trend file paths gathered by getTrendFolder before LOG_HEAD rows go are removed from disk only
' after the commit.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Works on tvwHistory.SelectedNode, so a node must be selected before this is called. The
	''' steps run in a fixed order: classify the node, build filters, look up SEQNOs, delete in a
	''' transaction, delete files, refresh, reselect, report. An exception at any step skips every
	''' later step except the Finally block.
	''' </summary>
	Private Sub deleteHistoryTree()
		' Deletion scope chosen from the node's image and position, 1 through 7. It stays 0 when
		' no case matches, and then none of the delete branches run.
		Dim lngNodeId As Short
		' Stays Nothing unless a getTrendFolder call fills it. The file-removal loop after the
		' commit checks for that.
		Dim strFiles() As String = Nothing
        ' Starts as Nothing so the Finally block can tell whether a connection was ever created
        ' before it disconnects.
        Dim cmdCal As DockingE2.General.OleDbCon = Nothing

		Dim strPath As String
		Dim strFilter As String = ""
		Dim intCount As Integer
		Dim strName As String
		Dim strSQL As String

		Dim colParents As TreeNodeCollection
		Dim strParent As String

		Dim tnSelectedNode As TreeNode
		Dim lngImageIdx As Short
		Dim strNode As String
		Dim strValue As String

		' Becomes False once a filter has used the last path segment, so the filters after it are
		' skipped.
		Dim bFilterSerialNo As Boolean

		Dim tnParentNode As TreeNode

        Dim strWhere As String
        ' Reader over the distinct SEQNO values that match the filters. It is closed before the
        ' transaction starts.
        Dim drSeqNo As System.Data.Common.DbDataReader
        Dim strComma As String
        Dim TmpString As String
        ' Reused twice: first as the image index that picks the table set in scopes 5 and 7, later
        ' as the index of a tree node found during reselection.
        Dim lngTmpIndex As Integer

        'Disable command and change cursor to Wait
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            'Get node information
            strNode = tvwHistory.SelectedNode.FullPath
            ' Keeps the full path because strNode is consumed segment by segment while the filters
            ' are built. The reselect loop at the end walks this copy.
            strValue = strNode
            ' ImageIndex is an Integer and goes into a Short here; Option Strict Off allows that
            ' narrowing.
            lngImageIdx = tvwHistory.SelectedNode.ImageIndex
            ' Nothing for a top-level node. The classification below relies on that to tell root
            ' nodes from nested ones.
            tnParentNode = tvwHistory.SelectedNode.Parent
            'Get the date string to delete
            strName = ""
            ' Picks the year-month text. In rdbType mode it is the last path segment, so
            ' "SN1\X\2021-03" gives "2021-03". A top-level node with no backslash leaves strName
            ' empty.
            If rdbType.Checked = True Then
                If 0 < InStr(strNode, "\") Then
                    strName = Mid(strNode, InStrRev(strNode, "\") + 1)
                End If
            Else
                ' In the other mode it is everything before the last backslash, so "2021-03\X"
                ' gives "2021-03", and a top-level "2021-03" is used whole. The date branches need
                ' strName to start with a four-digit year and to hold a two-digit month at offset
                ' 5.
                If 0 < InStr(strNode, "\") Then
                    strName = Mid(strNode, 1, InStrRev(strNode, "\") - 1)
                Else
                    strName = strNode
                End If
            End If

            'Get the corresponding history type of the selected node (what type will be deleted)

            Select Case lngImageIdx
                ' These eight image indexes always select scope 1, whatever the node's position:
                ' delete everything that matches the filters built below.
                Case 2, 3, 18, 20, 26, 28, 36, 38
                    lngNodeId = 1
                ' An image-4 node with no parent is scope 6. Under a parent from the type list it
                ' is scope 5 when that parent is top level, and scope 3 when the parent itself has
                ' a parent.
                Case 4
                    If tnParentNode Is Nothing Then
                        lngNodeId = 6
                    Else
                        ' If the parent's image is not in the type list, no case matches and
                        ' lngNodeId keeps its initial 0.
                        Select Case tnParentNode.ImageIndex
                            Case 5, 6, 7, 8, 9, 16, 22, 24, 30, 47
                                tnSelectedNode = tnParentNode.Parent
                                If tnSelectedNode Is Nothing Then
                                    lngNodeId = 5
                                Else
                                    lngNodeId = 3
                                End If
                        End Select
                    End If
                ' A node whose image is in the type list: at top level it is scope 4, under a
                ' parent from the scope-1 list it is scope 2, and under an image-4 parent it is
                ' scope 7. Any other parent image leaves 0.
                Case 5, 6, 7, 8, 9, 16, 22, 24, 30, 47
                    If tnParentNode Is Nothing Then
                        lngNodeId = 4
                    Else
                        Select Case tnParentNode.ImageIndex
                            Case 2, 3, 18, 20, 26, 28, 36, 38
                                lngNodeId = 2
                            Case 4
                                lngNodeId = 7
                        End Select
                    End If
            End Select

            'Get the node and the parent node
            bFilterSerialNo = True

            'Construct filter based on treenode and subnode
            strWhere = ""
            ' Leading path segments are taken as serial, station and user values, in that order,
            ' each only if its box is checked. With serial and station checked,
            ' "SN1\ST2\X\2021-03" gives WHERE SERIALNO = 'SN1' AND STATIONID = 'ST2' and leaves
            ' strNode as "X\2021-03".
            If chkSerialNo.Checked Then
                'Add Serial Number filter
                strWhere = "WHERE"
                If 0 < InStr(strNode, "\") Then
                    ' InStr is 1-based, so InStr - 1 is the length of the first segment. For
                    ' "SN1\2021-03", InStr is 4 and Substring(0, 3) is "SN1". Doubling single
                    ' quotes keeps a value such as AB'C inside the SQL string literal.
                    strWhere = strWhere & " SERIALNO = '" & strNode.Substring(0, InStr(strNode, "\") - 1).Replace("'", "''") & "'"
                    ' Mid is also 1-based. Mid("SN1\2021-03", 5) returns "2021-03", which is what
                    ' the next filter reads.
                    strNode = Mid(strNode, InStr(strNode, "\") + 1)
                Else
                    ' No backslash left means this segment is the last one: the whole remainder is
                    ' the value and the path is used up.
                    strWhere = strWhere & " SERIALNO = '" & strNode.Replace("'", "''") & "'"
                    strNode = ""
                    bFilterSerialNo = False
                End If
            End If

            ' strWhere is still empty here when the serial box is unchecked, so this filter either
            ' opens the clause with WHERE or adds AND.
            If chkStationID.Checked And bFilterSerialNo Then
                'Station Filter Here
                If strWhere = "" Then
                    strWhere = "WHERE"
                Else
                    strWhere = strWhere & " AND"
                End If
                ' Same peeling as the serial filter: take the text before the first backslash and
                ' keep the rest.
                If 0 < InStr(strNode, "\") Then
                    strWhere = strWhere & " STATIONID = '" & strNode.Substring(0, InStr(strNode, "\") - 1).Replace("'", "''") & "'"
                    strNode = Mid(strNode, InStr(strNode, "\") + 1)
                Else
                    strWhere = strWhere & " STATIONID = '" & strNode.Replace("'", "''") & "'"
                    strNode = ""
                    ' No segment remains, so the user filter below is skipped.
                    bFilterSerialNo = False
                End If
            End If

            ' The user filter comes last, so it does not clear bFilterSerialNo; no filter follows
            ' it.
            If chkUserID.Checked And bFilterSerialNo Then
                'User Filter Here
                If strWhere = "" Then
                    strWhere = "WHERE"
                Else
                    strWhere = strWhere & " AND"
                End If
                If 0 < InStr(strNode, "\") Then
                    strWhere = strWhere & " USERID = '" & strNode.Substring(0, InStr(strNode, "\") - 1).Replace("'", "''") & "'"
                    strNode = Mid(strNode, InStr(strNode, "\") + 1)
                Else
                    strWhere = strWhere & " USERID = '" & strNode.Replace("'", "''") & "'"
                    strNode = ""
                End If
            End If

            ' Created inside the Try so the Finally disconnects it even when a statement fails. If
            ' the constructor throws, cmdCal stays Nothing and the Finally skips Disconnect.
            cmdCal = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            strSQL = ""
            strParent = ""
            ' With no box checked, strWhere is empty, no SEQNO lookup happens and strParent stays
            ' empty. Scopes 1 to 3 filter on strParent; scopes 4 to 7 never read it.
            If Not strWhere = "" Then
                strFilter = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & strWhere
                ' The SEQNO values of the LOG_HEAD rows that match the filters become the key list
                ' that every RELNO-based delete below uses.
                strSQL = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & strWhere
                drSeqNo = cmdCal.SelectSql(strSQL)
                strComma = ""
                ' Builds a comma list for SQL IN clauses. SEQNOs 12, 15 and 20 give "12,15,20";
                ' strComma is empty only before the first value.
                While drSeqNo.Read
                    strParent = strParent & strComma & drSeqNo.GetValue(0)
                    strComma = ","
                End While
                ' Closed before BeginTrans so that no reader is left open on the connection while
                ' the deletes run.
                drSeqNo.Close()
            End If

            ' Every delete from here to CommitTrans is part of one transaction. An exception in
            ' between skips the commit, the file deletion, the refresh and the success message.
            cmdCal.BeginTrans()
            ' Scope 1 removes all history types for the filtered set: LOG_HEAD first, then each
            ' child table by RELNO, then USB.
            If lngNodeId = 1 Then
                ' When no SEQNO matched, the RELNO deletes are skipped, but the USB delete below
                ' still runs.
                If Not strParent = "" Then
                    'Delete whole tree for instance all channels calibration history
                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM LOG_HEAD"
                    strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ")"
                    ' getTrendFolder gets the same DELETE text before it runs, while the LOG_HEAD
                    ' rows it targets still exist. The paths it puts in strFiles are removed only
                    ' after the commit.
                    Call getTrendFolder(cmdCal, strSQL, strFiles)
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM INTERVAL_DATA"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    ' Child tables are matched on RELNO against the SEQNO list from LOG_HEAD.
                    ' Because of the transaction, LOG_HEAD and its children are committed
                    ' together.
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM INTERVAL_EVENT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM ALARM_DATA"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM CHISTORY"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM BUMP"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM ALARM_EVENT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM TROUBLE_EVENT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM POWER_EVENT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM SNAPSHOT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM LEAK"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM SETTING_EVENT"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM ALARM_CHECK"
                    strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                    cmdCal.ExecuteSql(strSQL)

                End If

                ' USB rows carry the filter columns themselves, so strWhere is used directly
                ' instead of the SEQNO list. With no box checked, strWhere is empty and this
                ' deletes every USB row.
                strSQL = "DELETE"
                strSQL = strSQL & " FROM USB "
                strSQL = strSQL & strWhere
                cmdCal.ExecuteSql(strSQL)
            ElseIf lngNodeId = 2 Then
                ' Scope 2 is a type node under a filter node. The node's own image picks the type:
                ' images 6, 5, 22, 24 and 30 delete LOG_HEAD rows with TYPES 2, 1, 9,
                ' LVM_HISTORY_ID_COL and 13, while images 7, 8, 9 and 47 touch only their own
                ' tables.
                Select Case lngImageIdx
                    Case 6
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(2)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    ' Besides the TYPES 1 LOG_HEAD rows, this also removes INTERVAL_EVENT rows for
                    ' the same SEQNO list, with no type condition.
                    Case 5
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(1)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM INTERVAL_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                    Case 22
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(9)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    ' The CHISTORY delete is guarded by strParent, but the USB delete always runs.
                    ' It appends AND ITEM to strWhere, so it needs strWhere to already start with
                    ' WHERE.
                    Case 7
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM CHISTORY"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM = 'CALIBRATION'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 8
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM BUMP"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM = 'BUMP TEST'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 24
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        ' The TYPES value comes from the LVM_HISTORY_ID_COL constant, so changing
                        ' that constant changes which LOG_HEAD rows this removes.
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(LVM_HISTORY_ID_COL)
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SNAPSHOT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                    Case 30
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(13)
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LEAK"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                    ' Image 9 covers three event tables at once. All are keyed by RELNO and none
                    ' is guarded by strParent.
                    Case 9
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM TROUBLE_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM POWER_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                    Case 47
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM ALARM_CHECK"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM = 'ALARM CHECK'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 48
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SETTING_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                End Select

            ElseIf lngNodeId = 3 Then
                ' Scope 3 is a month node under a type node under a filter node. The parent's
                ' image picks the type, and each delete is scope 2's delete narrowed to the month
                ' in strName.
                Select Case tnParentNode.ImageIndex
                    Case 6
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(2)
                        ' Lower bound of the month. For strName "2021-03": New Date(2021, 3, 1)
                        ' formatted with "s" gives "2021-03-01T00:00:00", and the first 10
                        ' characters give #2021-03-01#. A strName not in that shape throws here,
                        ' before the commit.
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        ' The exclusive upper bound is the first of the next month, "2021-04-01";
                        ' "2021-12" rolls over to "2022-01-01". The half-open range takes in every
                        ' time on the month's last day.
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)

                        'Delete Log_Head
                        cmdCal.ExecuteSql(strSQL)
                    ' For the TYPES 1 rows, only LOG_HEAD is limited to the month. The
                    ' INTERVAL_EVENT delete below uses the SEQNO list alone, so it takes those
                    ' SEQNOs' interval events from every month.
                    Case 5
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(1)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)

                        'Delete Log_Head
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM INTERVAL_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        cmdCal.ExecuteSql(strSQL)
                    Case 22
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(9)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                        'Delete Log_Head
                        cmdCal.ExecuteSql(strSQL)

                    Case 7
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM CHISTORY"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            ' CHISTORY is deleted in two passes. Rows whose CAL_DATE_PC equals
                            ' #12/31/1899# are tested on DATES here.
                            strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                            strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
                            cmdCal.ExecuteSql(strSQL)

                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM CHISTORY"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            ' The second pass tests all other rows on CAL_DATE_PC. Between the two
                            ' passes, each row is checked against exactly one of its two date
                            ' columns.
                            strSQL = strSQL & " AND CAL_DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                            strSQL = strSQL & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        ' USB rows are limited to the month through their TIMEDATE column and the
                        ' CALIBRATION item, on top of the path filters.
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM ='CALIBRATION'"
                        strSQL = strSQL & " AND TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    ' In this scope BUMP is limited on DATES only. Scopes 5, 6 and 7 split BUMP on
                    ' DATE_PC the way CHISTORY is split.
                    Case 8
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM BUMP"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                            strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM ='BUMP TEST'"
                        strSQL = strSQL & " AND TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    ' Removes the LVM_HISTORY_ID_COL type rows of the month from LOG_HEAD, then
                    ' SNAPSHOT rows of the same SEQNOs in that month.
                    Case 24
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(LVM_HISTORY_ID_COL)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SNAPSHOT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)

                    Case 30
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE SEQNO IN (" & strParent & ") AND TYPES =" & CStr(13)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LEAK"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    ' All three event tables are limited to the same SEQNO list and the same
                    ' month, each on its own DATES column.
                    Case 9
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM TROUBLE_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM POWER_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)

                    ' ALARM_CHECK is guarded by strParent. The USB delete with the ALARM CHECK
                    ' item runs either way and needs strWhere to begin with WHERE.
                    Case 47
                        If Not strParent = "" Then
                            strSQL = "DELETE"
                            strSQL = strSQL & " FROM ALARM_CHECK"
                            strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                            strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                            strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cmdCal.ExecuteSql(strSQL)
                        End If

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB "
                        strSQL = strSQL & strWhere & " AND ITEM ='ALARM CHECK'"
                        strSQL = strSQL & " AND TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    Case 48
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SETTING_EVENT"
                        strSQL = strSQL & " WHERE RELNO IN (" & strParent & ")"
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                End Select
            ElseIf lngNodeId = 4 Then
                ' Scope 4 is a top-level type node, so there is no path filter. LOG_HEAD is
                ' limited by TYPES only, and the child tables are deleted with no WHERE clause at
                ' all.
                Select Case lngImageIdx
                    Case 6
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(2)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    Case 5
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(1)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)

                        ' No WHERE clause: this empties INTERVAL_EVENT.
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM INTERVAL_EVENT"
                        cmdCal.ExecuteSql(strSQL)
                    Case 22
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(9)
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    ' CHISTORY is emptied outright. USB loses only its CALIBRATION rows.
                    Case 7
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM CHISTORY"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB WHERE ITEM = 'CALIBRATION'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 8
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM BUMP"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB WHERE ITEM = 'BUMP TEST'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 24
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(LVM_HISTORY_ID_COL)
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SNAPSHOT"
                        cmdCal.ExecuteSql(strSQL)
                    Case 30
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(13)
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LEAK"
                        cmdCal.ExecuteSql(strSQL)
                    Case 9
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_EVENT"
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM TROUBLE_EVENT"
                        cmdCal.ExecuteSql(strSQL)
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM POWER_EVENT"
                        cmdCal.ExecuteSql(strSQL)
                    Case 47
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_CHECK"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB WHERE ITEM = 'ALARM CHECK'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 48
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SETTING_EVENT"
                        cmdCal.ExecuteSql(strSQL)
                End Select
            ElseIf lngNodeId = 5 Or lngNodeId = 7 Then
                ' Scope 5 is a month node under a top-level type node, so the parent's image gives
                ' the type. Scope 7 is a type node under a top-level month node, so the node's own
                ' image does. Both take the month from strName and apply no SEQNO filter.
                If lngNodeId = 5 Then
                    lngTmpIndex = tnParentNode.ImageIndex
                Else
                    lngTmpIndex = lngImageIdx
                End If
                ' Example for scope 7 outside rdbType mode: path "2021-03\X" gives strName
                ' "2021-03", and the image of X picks one of the cases below.
                Select Case lngTmpIndex
                    Case 6
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(2)
                        ' Same half-open month range as in scope 3, built from strName. Rows of
                        ' this type from every serial, station and user are removed.
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    Case 5
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(1)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)

                        ' INTERVAL_EVENT keeps its timestamp in DATETIMES, so the month range is
                        ' applied to that column.
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM INTERVAL_EVENT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATETIMES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATETIMES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    Case 22
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(9)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)
                    ' CHISTORY uses the same two-pass split on CAL_DATE_PC as scope 3, here
                    ' without a RELNO condition.
                    Case 7
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM CHISTORY"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM CHISTORY"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " CAL_DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND ITEM ='CALIBRATION'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 8
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM BUMP"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        ' BUMP is split the same way on DATE_PC: rows where it equals #12/31/1899#
                        ' are tested on DATES, and all others on DATE_PC in the second pass.
                        strSQL = strSQL & " AND DATE_PC = #12/31/1899#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM BUMP"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND DATE_PC <> #12/31/1899#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND ITEM ='BUMP TEST'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 9
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_EVENT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM TROUBLE_EVENT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                        'Power Event
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM POWER_EVENT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    ' Here the type-24 LOG_HEAD delete is also passed to getTrendFolder, so any
                    ' trend files it returns are removed after the commit.
                    Case 24
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(LVM_HISTORY_ID_COL)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SNAPSHOT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    Case 30
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LOG_HEAD"
                        strSQL = strSQL & " WHERE TYPES =" & CStr(13)
                        strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        'Remove the Trend Folder
                        Call getTrendFolder(cmdCal, strSQL, strFiles)
                        cmdCal.ExecuteSql(strSQL)

                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM LEAK"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                    Case 47
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM ALARM_CHECK"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                        'ALARM_CHECK
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM USB"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        strSQL = strSQL & " AND ITEM ='ALARM CHECK'"
                        cmdCal.ExecuteSql(strSQL)
                    Case 48
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SETTING_EVENT"
                        strSQL = strSQL & " WHERE "
                        strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                        strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                        cmdCal.ExecuteSql(strSQL)
                End Select
            ElseIf lngNodeId = 6 Then
                ' Scope 6 is a top-level month node. Every table loses its rows for that month,
                ' with no type or path filter. Outside rdbType mode, path "2021-03" makes strName
                ' the whole path.
                strSQL = "DELETE"
                strSQL = strSQL & " FROM LOG_HEAD"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                ' The trend files for every LOG_HEAD row of the month are collected before those
                ' rows are deleted.
                Call getTrendFolder(cmdCal, strSQL, strFiles)
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM INTERVAL_EVENT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATETIMES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATETIMES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)

                ' Same CHISTORY two-pass split as in scopes 3, 5 and 7, with no RELNO condition.
                strSQL = "DELETE"
                strSQL = strSQL & " FROM CHISTORY"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM CHISTORY"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " CAL_DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM BUMP"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                strSQL = strSQL & " AND DATE_PC = #12/31/1899#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM BUMP"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                strSQL = strSQL & " AND DATE_PC <> #12/31/1899#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM ALARM_EVENT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                cmdCal.ExecuteSql(strSQL)
                strSQL = "DELETE"
                strSQL = strSQL & " FROM TROUBLE_EVENT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                cmdCal.ExecuteSql(strSQL)
                strSQL = "DELETE"
                strSQL = strSQL & " FROM POWER_EVENT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"

                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM SNAPSHOT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM LEAK"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)

                ' In this scope ALARM_CHECK is limited on DATE_PC, while scopes 3, 5 and 7 limit
                ' it on DATES.
                strSQL = "DELETE"
                strSQL = strSQL & " FROM ALARM_CHECK"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATE_PC >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATE_PC < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)

                ' USB loses every item in the month, not only one ITEM value.
                strSQL = "DELETE"
                strSQL = strSQL & " FROM USB"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " TIMEDATE >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND TIMEDATE < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM SETTING_EVENT"
                strSQL = strSQL & " WHERE "
                strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1), "s").Substring(0, 10)
                strSQL = strSQL & "# AND DATES < #" & Format(New Date(CInt(strName.Substring(0, 4)), CInt(strName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                cmdCal.ExecuteSql(strSQL)
            End If
            ' Files are deleted only after this commit, so a failed transaction leaves the trend
            ' files on disk.
            cmdCal.CommitTrans()
            'Delete the files found in Trend File
            If Not strFiles Is Nothing Then
                ' strFiles is Nothing when no branch called getTrendFolder or when it returned no
                ' paths, and the check above skips the loop then.
                For intCount = 0 To strFiles.GetUpperBound(0)
                    ' Dir with FileAttribute.Normal returns "" for a missing path, so files
                    ' already gone are skipped instead of making Kill throw.
                    If Dir(strFiles(intCount), FileAttribute.Normal) <> "" Then
                        'DELETE Trend File
                        Kill(strFiles(intCount))
                    End If
                Next
            End If

            'Refresh TVW History and LVW List
            m_DoNotExec = True
            ' m_DoNotExec is form state shared with other members. It is set only while the tree
            ' is rebuilt and cleared right after.
            Call RefreshHistoryTree()
            m_DoNotExec = False

            'get node to the sibling of the deleted node
            colParents = tvwHistory.Nodes
            ' Walks the original path one segment at a time from the root, selecting and expanding
            ' each surviving node. The selection ends on the deepest node that still exists.
            While Not strValue = ""
                If 0 < InStr(strValue, "\") Then
                    ' For "SN1\2021-03": InStr is 4, so the segment is Substring(0, 3) = "SN1".
                    TmpString = strValue.Substring(0, InStr(strValue, "\") - 1)
                    ' Substring takes a 0-based index, so Substring(4) skips the backslash and
                    ' leaves "2021-03".
                    strValue = strValue.Substring(InStr(strValue, "\"))
                Else
                    TmpString = strValue
                    strValue = ""
                End If
                ' Looks the segment up among the nodes of the current level only; a negative
                ' result means no node has that text.
                lngTmpIndex = g_ClsOther.GetTreeViewNodeIndex(colParents, TmpString)
                ' Usually this is the deleted node itself. The list view is cleared and the
                ' selection stays on the last ancestor found.
                If lngTmpIndex < 0 Then
                    'No sibling node found
                    lvwHistory.Clear()
                    Exit While
                End If
                ' Assigning SelectedNode inside the loop moves the selection one level deeper on
                ' each pass.
                tvwHistory.SelectedNode = colParents.Item(lngTmpIndex)
                tvwHistory.SelectedNode.Expand()
                ' The next segment is searched among the children of the node just selected.
                colParents = tvwHistory.SelectedNode.Nodes
            End While

            'Message has successfully deleted
            strPath = g_ClsAppMessage.GetMessage("Message593")
            ' strPath is reused to hold the "Message593" text, shown with the application's
            ' product name as the caption. This runs only when every step above succeeded.
            System.Windows.Forms.MessageBox.Show(strPath, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Finally
            ' There is no Catch block, so any exception reaches the caller after this block
            ' disconnects and restores the cursor.
            If Not cmdCal Is Nothing Then cmdCal.Disconnect()
            ' Resets the wait cursor set at the start of the method, on both success and failure.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub


End Class
