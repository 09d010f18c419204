' Rebuilds the history tree of the log form from one database query. A single large UNION gathers
' distinct rows of grouping columns, model, entry type and month from LOG_HEAD and its detail
' tables, from the USB table and from IDS, and each result row becomes a path of nested tree
' nodes. The chkSerialNo, chkStationID and chkUserID check boxes choose which leading grouping
' columns appear. rdbType chooses whether entries are grouped by type then month, or by month then
' type, and the same choices drive every SELECT branch and the ORDER BY so all branches keep one
' column layout. When m_SerialNo is set, every branch is limited to that serial number and the
' serial is shown in the window title. The connection is opened at the start of the refresh and
' disconnected in a Finally block whether or not the query succeeds.
Imports DockingE2.General.Message
Imports DockingE2.General.AppFile
Imports DockingE2.General.OleDbCon
Imports DockingE2.General.Cls
Imports System.IO.Ports
Imports DockingE2.NET.D2XXDevice
Imports System.Management

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Initialization"

    ''' <summary>
    ''' Resets the list, the detail area and the buttons, then queries every log source and refills
    ''' tvwHistory. There is no Catch, so a failure in connecting, querying or reading reaches the
    ''' caller after the connection has been disconnected.
    ''' </summary>
    Private Sub RefreshHistoryTree()
        Dim cnMain As General.OleDbCon = Nothing
        Dim clrMain As System.Data.Common.DbDataReader
        Dim strCol As String
        Dim intCol As Integer
        Dim nodeMain As TreeNode
        Dim strLevel As String
        Dim intIndex As Integer
        Dim intModelIndex As Integer
        Dim strSQLExpression As String
        Dim strSerialNo As String

        ' Everything below is covered by the Finally block, so the connection opened further down
        ' is disconnected even if building, running or reading the query throws.
        Try
            ' An empty m_SerialNo means all instruments. Otherwise the title carries the serial in
            ' brackets: serial X1 gives the String109 text followed by "( X1 )".
            If m_SerialNo <> "" Then
                Me.Text = g_ClsAppMessage.GetMessage("String109") & "( " & m_SerialNo & " )"
            Else
                Me.Text = g_ClsAppMessage.GetMessage("String109")
            End If

            ' The list, the button panel and the report button are emptied or disabled first.
            ' Nothing in this method enables them again.
            lvwHistory.Clear()
            pnlButton.Enabled = False
            btnReport.Enabled = False

            ClearHistoryDetail()

            ' Opens the database at g_Setting.DataLocation. cnMain is assigned only if the
            ' constructor returns, which is what the Finally block relies on.
            cnMain = New General.OleDbCon(g_Setting.DataLocation, _
                                  "<DATA_PASSWORD>", _
                                  1000, _
                                  10)

            ' Single quotes are doubled so the serial can sit inside the quoted SQL literals
            ' below; for example AB'1 becomes AB''1. The raw m_SerialNo is still used for the
            ' emptiness tests.
            strSerialNo = Replace(m_SerialNo, "'", "''")

            ' Each branch starts with the optional grouping columns in the fixed order SERIALNO,
            ' STATIONID, USERID, each ending in a comma so MODEL can follow. Every later branch
            ' repeats the same three tests so all SELECTs yield the same number and order of
            ' columns, which UNION requires.
            strSQLExpression = "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"

            ' TYPE is a constant per branch, not the stored TYPES value. rdbType only swaps the
            ' order of TYPE and DATE_GROUP, and because the tree is built column by column, that
            ' order decides which of the two becomes the parent level.
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.Calibration & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.Calibration & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD"
            ' Rows whose stored TYPES equals LogType.PostTest are listed under TYPE
            ' LogType.Calibration. The following LOG_HEAD branches likewise pair one stored TYPES
            ' value with a TYPE constant, and the tree label comes from the constant in the SELECT
            ' list.
            strSQLExpression = strSQLExpression & " WHERE TYPES =" & LogType.PostTest

            ' The serial filter is appended to every branch in the same way, so with an empty
            ' m_SerialNo each branch covers all serial numbers.
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If

            ' UNION ALL keeps rows from different branches even when they are identical. Each
            ' following branch is wrapped in brackets that close after its own WHERE.
            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.BatteryCalibrate & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.BatteryCalibrate & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD"
            strSQLExpression = strSQLExpression & " WHERE TYPES =" & LogType.Calibration

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.ManualCalibration & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.ManualCalibration & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD"
            strSQLExpression = strSQLExpression & " WHERE TYPES =" & LogType.Unknown

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.PostTest & " AS TYPE, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.PostTest & " AS TYPE"
            End If
            ' The CHISTORY branch joins each LOG_HEAD row to its CHISTORY rows through SEQNO =
            ' RELNO and is split in two by CAL_DATE_PC.
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            ' Rows whose CAL_DATE_PC equals the literal date are grouped by CH.DATES, and rows
            ' with any other CAL_DATE_PC are grouped by CAL_DATE_PC itself. The = and <> tests put
            ' each row with a non-null CAL_DATE_PC into exactly one half.
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC = #12/31/1899#"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If


            ' This plain UNION joins the two halves inside the same bracket and removes duplicate
            ' rows between them, such as one serial and month reached through both date columns.
            strSQLExpression = strSQLExpression & " UNION"
            strSQLExpression = strSQLExpression & " SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.PostTest & " AS TYPE, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP, " & LogType.PostTest & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC <> #12/31/1899#"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            'calib frm usb
            strSQLExpression = strSQLExpression & " UNION ALL"
            ' USB rows come from their own table and use TIMEDATE as the date, with ITEM selecting
            ' the kind of entry. This branch uses the same TYPE constant as the CHISTORY branch,
            ' so both feed the same tree node.
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT "
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & "MODEL, " & LogType.PostTest & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & LogType.PostTest & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM USB"
            strSQLExpression = strSQLExpression & " WHERE ITEM = 'CALIBRATION'"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.LinearTest & " AS TYPE, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.LinearTest & " AS TYPE"
            End If
            ' The BUMP branch joins LOG_HEAD to BUMP through SEQNO = RELNO. Like CHISTORY, it
            ' takes B.DATES when DATE_PC equals the literal date and DATE_PC otherwise.
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, BUMP AS B"
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC = #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If

            ' The second BUMP half sits inside the same bracket, so this UNION removes duplicates
            ' between the two BUMP halves.
            strSQLExpression = strSQLExpression & " UNION "

            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.LinearTest & " AS TYPE, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP, " & LogType.LinearTest & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, BUMP AS B"
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC <> #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"


            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            ' USB 'BUMP TEST' rows share the TYPE constant of the BUMP branch and merge into the
            ' same node.
            strSQLExpression = strSQLExpression & "SELECT DISTINCT "

            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & "MODEL, " & LogType.LinearTest & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & LogType.LinearTest & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM USB"
            strSQLExpression = strSQLExpression & " WHERE ITEM = 'BUMP TEST'"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.ManualResponseCheck & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.ManualResponseCheck & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD"
            ' This LOG_HEAD branch again pairs a stored TYPES value with a different TYPE
            ' constant, following the same pattern as the earlier LOG_HEAD branches.
            strSQLExpression = strSQLExpression & " WHERE TYPES =" & LogType.Trouble

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"


            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.Unknown & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.Unknown & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD"
            strSQLExpression = strSQLExpression & " WHERE TYPES =" & LogType.ShortRangeCalibration

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            ' This bracket gathers the event tables joined by plain UNION: ALARM_EVENT,
            ' TROUBLE_EVENT and, depending on the settings, POWER_EVENT and SETTING_EVENT. It
            ' stays open until the ")" appended after the optional branches, so any new branch
            ' meant to belong here must be inserted before that close.
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.BumpCalibration & " AS TYPE, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.BumpCalibration & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, ALARM_EVENT AS AE"
            ' Each event row is tied to its LOG_HEAD row through SEQNO = RELNO, and the event
            ' table's own DATES supplies the month.
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = AE.RELNO"
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If

            ' TROUBLE_EVENT uses the same TYPE constant as ALARM_EVENT, so alarm and trouble
            ' events land in one node, and this UNION folds identical rows from both tables
            ' together.
            strSQLExpression = strSQLExpression & " UNION "

            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.BumpCalibration & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.BumpCalibration & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, TROUBLE_EVENT AS TE"
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = TE.RELNO"
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If

            ' POWER_EVENT is queried only when g_Setting.VisiblePowerEvent is on. Its rows carry
            ' the same TYPE constant as the other event tables. The alias TE is reused, which
            ' works because each SELECT has its own FROM.
            If g_Setting.VisiblePowerEvent Then
                strSQLExpression = strSQLExpression & " UNION "

                strSQLExpression = strSQLExpression & "SELECT DISTINCT"
                If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
                If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
                If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
                If rdbType.Checked Then
                    strSQLExpression = strSQLExpression & " MODEL, " & LogType.BumpCalibration & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
                Else
                    strSQLExpression = strSQLExpression & " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.BumpCalibration & " AS TYPE"
                End If
                strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, POWER_EVENT AS TE"
                strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = TE.RELNO"
                If m_SerialNo <> "" Then
                    strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
                End If
            End If

            ' The setting-change branch has its own TYPE constant and groups by CHANGE_DATE. With
            ' this setting off, no row carries that TYPE, so no such node is created.
            If g_Setting.VisibleSettingChangeEvent Then
                strSQLExpression = strSQLExpression & " UNION "

                strSQLExpression = strSQLExpression & "SELECT DISTINCT"
                If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
                If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
                If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
                If rdbType.Checked Then
                    strSQLExpression = strSQLExpression & " MODEL, " & LogType.SettingChange & " AS TYPE, FORMAT(SE.CHANGE_DATE,'yyyy/MM') AS DATE_GROUP"
                Else
                    strSQLExpression = strSQLExpression & " MODEL, FORMAT(SE.CHANGE_DATE,'yyyy/MM') AS DATE_GROUP, " & LogType.SettingChange & " AS TYPE"
                End If
                strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, SETTING_EVENT AS SE"
                strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = SE.RELNO"
                If m_SerialNo <> "" Then
                    strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
                End If
            End If

            ' Closes the bracket opened before the ALARM_EVENT branch, whether or not the optional
            ' branches were added.
            strSQLExpression = strSQLExpression & ")"

            ' The ALARM_CHECK branch follows outside any bracket. The USB 'ALARM CHECK' rows after
            ' it share its TYPE constant and so appear under the same node.
            strSQLExpression = strSQLExpression & " UNION "

            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " LH.SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " LH.STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " LH.USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.Trouble & " AS TYPE, FORMAT(AC.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(AC.DATES,'yyyy/MM') AS DATE_GROUP, " & LogType.Trouble & " AS TYPE"
            End If
            ' ALARM_CHECK is joined to LOG_HEAD through SEQNO = RELNO and uses AC.DATES for the
            ' month.
            strSQLExpression = strSQLExpression & " FROM LOG_HEAD AS LH, ALARM_CHECK AS AC"
            strSQLExpression = strSQLExpression & " WHERE LH.SEQNO = AC.RELNO"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND LH.SERIALNO = '" & strSerialNo & "'"
            End If

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT "

            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"

            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & "MODEL, " & LogType.Trouble & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & LogType.Trouble & " AS TYPE"
            End If
            strSQLExpression = strSQLExpression & " FROM USB"
            strSQLExpression = strSQLExpression & " WHERE ITEM = 'ALARM CHECK'"

            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            strSQLExpression = strSQLExpression & " UNION ALL"
            strSQLExpression = strSQLExpression & " ("
            strSQLExpression = strSQLExpression & "SELECT DISTINCT"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"
            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " MODEL, " & LogType.Range & " AS TYPE, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " MODEL, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP, " & LogType.Range & " AS TYPE"
            End If
            ' IDS rows are shown under TYPE LogType.Range and grouped by LOAD_DATE.
            strSQLExpression = strSQLExpression & " FROM IDS "
            ' Only rows whose NOTE differs from the empty text are included; a NULL NOTE also
            ' fails the <> test and is left out.
            strSQLExpression = strSQLExpression & " WHERE [NOTE] <> '' "
            If m_SerialNo <> "" Then
                strSQLExpression = strSQLExpression & " AND SERIALNO = '" & strSerialNo & "'"
            End If
            strSQLExpression = strSQLExpression & ")"

            ' The ORDER BY repeats the chosen grouping columns, then TYPE and DATE_GROUP in the
            ' rdbType order, so rows arrive sorted by the tree's own levels. Siblings are
            ' therefore added in the sort order of the TYPE constants, not of the texts shown
            ' later.
            strSQLExpression = strSQLExpression & " ORDER BY"
            If chkSerialNo.Checked Then strSQLExpression = strSQLExpression & " SERIALNO,"
            If chkStationID.Checked Then strSQLExpression = strSQLExpression & " STATIONID,"
            ' Each grouping column again ends in a comma because TYPE or DATE_GROUP always follows
            ' it.
            If chkUserID.Checked Then strSQLExpression = strSQLExpression & " USERID,"

            If rdbType.Checked Then
                strSQLExpression = strSQLExpression & " TYPE, DATE_GROUP"
            Else
                strSQLExpression = strSQLExpression & " DATE_GROUP, TYPE"
            End If

            ' SelectSql returns a reader over the whole union. It is read forward once and closed
            ' after the loop.
            clrMain = cnMain.SelectSql(strSQLExpression)

            ' BeginUpdate suspends redrawing while the nodes are rebuilt. The old nodes are
            ' cleared only after the query has run, and the matching EndUpdate comes after the
            ' reader is closed.
            tvwHistory.BeginUpdate()
            tvwHistory.Nodes.Clear()

            ' MODEL's ordinal is looked up once, so a SERIALNO node can read the current row's
            ' model whatever columns the check boxes put before it.
            intModelIndex = clrMain.GetOrdinal("MODEL")

            ' Each row becomes one path from a root node downward. Example: with only chkSerialNo
            ' checked and rdbType on, a row (S1, model, type, month) yields S1 > type text >
            ' month. A later row with S1, the same type and another month only adds a new month
            ' node under the existing ones.
            While clrMain.Read
                ' LastNode starts as Nothing for each row, so the row's first level is looked up
                ' among the root nodes.
                Dim LastNode As TreeNode = Nothing

                ' Columns are walked in result order, which is why the SELECT column order defines
                ' the tree levels.
                For intCol = 0 To clrMain.FieldCount - 1
                    strCol = clrMain.GetName(intCol)

                    ' MODEL never becomes a level of its own; it only chooses the icon for serial
                    ' nodes.
                    If strCol <> "MODEL" Then
                        ' Every value, including TYPE and DATE_GROUP, is taken as text, because
                        ' node lookup and creation both work on the text.
                        strLevel = clrMain.GetValue(intCol)

                        ' The TYPE constant is replaced by its message text. A value with no
                        ' matching case keeps its raw text as the node label.
                        If strCol = "TYPE" Then
                            Select Case strLevel
                                Case LogType.BatteryCalibrate
                                    strLevel = g_ClsAppMessage.GetMessage("String061")

                                Case LogType.Calibration
                                    strLevel = g_ClsAppMessage.GetMessage("String062")

                                Case LogType.PostTest
                                    strLevel = g_ClsAppMessage.GetMessage("String063")

                                Case LogType.LinearTest
                                    strLevel = g_ClsAppMessage.GetMessage("String064")

                                Case LogType.BumpCalibration
                                    strLevel = g_ClsAppMessage.GetMessage("String065")

                                Case LogType.Range
                                    strLevel = g_ClsAppMessage.GetMessage("String066")

                                Case LogType.ManualCalibration
                                    strLevel = g_ClsAppMessage.GetMessage("String069")

                                Case LogType.ManualResponseCheck
                                    strLevel = g_ClsAppMessage.GetMessage("String070")

                                Case LogType.Unknown
                                    strLevel = g_ClsAppMessage.GetMessage("String080")

                                Case LogType.SettingChange
                                    strLevel = g_ClsAppMessage.GetMessage("String233")

                                Case LogType.Trouble
                                    strLevel = g_ClsAppMessage.GetMessage("String234")

                                Case LogType.Note
                                    strLevel = g_ClsAppMessage.GetMessage("String238")

                            End Select
                        End If

                        ' The search is limited to the children of the previous level's node, so
                        ' the same text under different parents gives separate nodes; for example,
                        ' one month appears once under each serial number.
                        If LastNode Is Nothing Then
                            intIndex = g_ClsOther.GetTreeViewNodeIndex(tvwHistory.Nodes, strLevel)
                        Else
                            intIndex = g_ClsOther.GetTreeViewNodeIndex(LastNode.Nodes, strLevel)
                        End If

                        ' A result of -1 is taken to mean that no sibling has this text yet, so a
                        ' node is created and given an icon. Otherwise the existing node is reused
                        ' and its icon is left as it was.
                        If intIndex = -1 Then
                            If LastNode Is Nothing Then
                                nodeMain = tvwHistory.Nodes.Add(strLevel)
                            Else
                                nodeMain = LastNode.Nodes.Add(strLevel)
                            End If

                            ' Icons depend on which column the level came from. TYPE nodes are
                            ' matched against the same message texts set above, so the texts and
                            ' image indexes must stay paired. A TYPE text with no case here keeps
                            ' the node's default image index.
                            Select Case strCol
                                Case "TYPE"
                                    Select Case strLevel
                                        Case g_ClsAppMessage.GetMessage("String061")
                                            nodeMain.ImageIndex = 5

                                        Case g_ClsAppMessage.GetMessage("String062")
                                            nodeMain.ImageIndex = 6

                                        Case g_ClsAppMessage.GetMessage("String063")
                                            nodeMain.ImageIndex = 7

                                        Case g_ClsAppMessage.GetMessage("String064")
                                            nodeMain.ImageIndex = 8

                                        Case g_ClsAppMessage.GetMessage("String065")
                                            nodeMain.ImageIndex = 9

                                        Case g_ClsAppMessage.GetMessage("String066")
                                            nodeMain.ImageIndex = 16

                                        Case g_ClsAppMessage.GetMessage("String069")
                                            nodeMain.ImageIndex = 22

                                        Case g_ClsAppMessage.GetMessage("String070")
                                            nodeMain.ImageIndex = 24

                                        Case g_ClsAppMessage.GetMessage("String080")
                                            nodeMain.ImageIndex = 30

                                        Case g_ClsAppMessage.GetMessage("String233")
                                            nodeMain.ImageIndex = 48

                                        Case g_ClsAppMessage.GetMessage("String234")
                                            nodeMain.ImageIndex = 47
                                    End Select

                                Case "SERIALNO"
                                    Dim strModel As String

                                    ' The serial icon comes from the MODEL of the row that first
                                    ' creates the node, and later rows for that serial don't
                                    ' change it. Trim removes surrounding spaces so padded model
                                    ' values still match the names below.
                                    strModel = Trim(clrMain.GetValue(intModelIndex))

                                    If strModel = "EAGLE2" Then
                                        nodeMain.ImageIndex = 20
                                    ElseIf strModel = "GX-2012" Then
                                        nodeMain.ImageIndex = 26
                                    ElseIf strModel = "Gas Tracer" Then
                                        nodeMain.ImageIndex = 28
                                    ElseIf strModel = "GX-2009" Then
                                        nodeMain.ImageIndex = 18
                                    ElseIf strModel = "CX-2" Then
                                        nodeMain.ImageIndex = 32
                                    ElseIf strModel = "GP-03" OrElse strModel = "OX-03" OrElse strModel = "HS-03" OrElse strModel = "CO-03" Then
                                        nodeMain.ImageIndex = 34
                                    ElseIf strModel = "GX-3R" Then
                                        nodeMain.ImageIndex = 36
                                    ElseIf strModel = "GX-3R Pro" Then
                                        nodeMain.ImageIndex = 38
                                    End If

                                ' STATIONID and USERID nodes get fixed icons whatever their
                                ' values.
                                Case "STATIONID"
                                    nodeMain.ImageIndex = 2

                                Case "USERID"
                                    nodeMain.ImageIndex = 3

                                ' DATE_GROUP is the only other column the queries return apart
                                ' from MODEL, so it reaches this case.
                                Case Else
                                    nodeMain.ImageIndex = 4
                            End Select

                            ' Using the same index for SelectedImageIndex keeps the icon unchanged
                            ' when the node is selected.
                            nodeMain.SelectedImageIndex = nodeMain.ImageIndex

                        Else
                            ' The found index refers to the collection that was searched: the root
                            ' nodes or LastNode's children.
                            If LastNode Is Nothing Then
                                nodeMain = tvwHistory.Nodes(intIndex)
                            Else
                                nodeMain = LastNode.Nodes(intIndex)
                            End If
                        End If

                        ' The node, whether new or reused, becomes the parent for the next column
                        ' of this row.
                        LastNode = nodeMain

                    End If
                Next
            End While

            ' Closes the reader once all rows have been turned into nodes; the connection itself
            ' is released in the Finally block.
            clrMain.Close()

            ' EndUpdate lets the tree redraw once, with all nodes in place.
            tvwHistory.EndUpdate()

        Finally
            ' cnMain is still Nothing if the constructor failed, and this test avoids calling
            ' Disconnect in that case.
            If cnMain IsNot Nothing Then
                cnMain.Disconnect()
            End If
        End Try

    End Sub

#End Region

End Class
