' Part of the log viewer form: helpers that format numbers and turn fixed-width byte fields into
' Shift_JIS text, a database query that reduces one stored record to a single pass, fail or mixed
' code, and the two event handlers of the history list view. Both handlers read the node currently
' selected in tvwHistory, so they depend on the tree and the list being kept in step.
' Double-clicking a row either drills one level down the tree or, on a leaf node, opens a snapshot
' or trend window for that row, copying this form's header and sensor list into it. Selecting a
' row stores the index and item in m_lastSelectedIndex and m_lastSelectedListItem, then picks a
' detail refresh by the row's image index. Any exception in the handlers is written to the
' application log and shown as a generic error message.
Option Strict Off
Option Explicit On

Imports System
Imports System.Threading.Thread
Imports System.Data.OleDb
Imports System.Management
Imports Microsoft.Win32
Imports System.Text.Encoding
Imports Microsoft.VisualBasic.Compatibility

Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows 定義のコード "

#End Region

#Region "変数・定数"

    ' リストビューヘッダー位置
    ' 更新  2014.03.11 2014年2月改造伝票にLV追加
    ' 更新  2014.03.11 2014年2月改造伝票にLV追加　・終了

    ' 最後選択された項目インデックス
    ' 最後選択された項目

#End Region

#Region "共通関数"
    '--------------------------------------------------------------------------------
    ' frm - 任意の桁でフォーマット
    '   dat     : 値
    '   pnt     : 小数点以下桁数
#Region "format柔軟方式"
    ''' <summary>
    ''' format柔軟方式
    ''' </summary>
    ''' <param name="dat"></param>
    ''' <param name="pnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function frm(ByVal dat As Single, ByVal pnt As Integer) As String

        ' pnt 0 to 3 picks that many decimals, and any other value, negative or above 3, falls
        ' back to none; "#0" keeps at least one integer digit, so frm(0.5, 1) gives "0.5" and
        ' frm(3.14159, 2) gives "3.14".
        Select Case pnt
            Case 0
                frm = Format(dat, "#0")
            Case 1
                frm = Format(dat, "#0.0")
            Case 2
                frm = Format(dat, "#0.00")
            Case 3
                frm = Format(dat, "#0.000")
            Case Else
                frm = Format(dat, "#0")
        End Select
    End Function
#End Region
    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    ' LogFile データの文字列化
    '--------------------------------------------------------------------------------
#Region "logStr"
    ''' <summary>
    ''' データの文字列化
    ''' </summary>
    ''' <param name="vData">バイトデータ</param>
    ''' <param name="st">開始</param>
    ''' <param name="ln">長さ</param>
    ''' <returns>文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function logStr(ByVal vData As Byte(), ByVal st As Integer, ByVal ln As Integer) As String

        Dim i As Integer
        ' The buffer holds exactly ln bytes, so the caller must keep st + ln - 1 inside vData or
        ' the loop throws; ln of 0 gives an empty array and an empty result.
        Dim tmpData(ln - 1) As Byte
        For i = st To st + ln - 1
            ' Zero bytes become spaces (&H20), so NUL padding in a fixed-width field reads as
            ' blanks; bytes 41 42 00 00 decode to "AB" followed by two spaces.
            If vData(i) = 0 Then tmpData(i - st) = &H20 Else tmpData(i - st) = vData(i)
        Next i
        logStr = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(tmpData, 0, ln)

    End Function

#End Region
    '--------------------------------------------------------------------------------

#Region "単純ログ判定"
    ''' <summary>
    ''' Returns a summary code for record seqno, chosen by datType: 2 reads CHISTORY, 6 reads BUMP
    ''' joined to LOG_HEAD, 11 reads ALARM_CHECK; any other datType, or any exception, leaves the
    ''' Integer default of 0 as the result.
    ''' </summary>
    Private Function SimpleJudge(ByVal seqno As Integer, ByVal datType As Integer) As Integer
        Dim judge As Integer = Nothing

        '--------------add 20211208

        Dim som As Integer

        ' DBオープン処理
        Dim con As OleDbCon = Nothing
        Dim dbr As System.Data.Common.DbDataReader

        Try

            ' DBオープン処理
            con = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim sqlSelect As String

            sqlSelect = ""


            If datType = 2 Then
                sqlSelect = "SELECT "
                sqlSelect += " GAS1AFTER, GAS2AFTER, GAS3AFTER, GAS4AFTER, GAS5AFTER, GAS6AFTER, "
                sqlSelect += " GAS1BEFORE, GAS2BEFORE, GAS3BEFORE, GAS4BEFORE, GAS5BEFORE, GAS6BEFORE, PROCESS_ERR "
                sqlSelect += " FROM CHISTORY "
                ' seqno is an Integer, so the concatenated WHERE clause can only hold a number.
                sqlSelect += " WHERE SEQNO = " & seqno

                dbr = con.SelectSql(sqlSelect)

                Dim errcnt As Integer
                Dim colcnt As Integer
                Dim i As Integer
                Dim logno As Integer

                errcnt = 0
                colcnt = 0
                logno = 0
                ' Every returned row is read; counts accumulate across rows, and logno keeps the
                ' value from the last row.
                Do Until Not dbr.Read
                    For i = 0 To 5
                        ' A channel counts only when its BEFORE column (i + 6) is non-null and not
                        ' -101; its AFTER value then adds to errcnt when zero or above, to colcnt
                        ' when negative.
                        If dbr.GetValue(i + 6) IsNot DBNull.Value Then
                            If dbr.GetValue(i + 6) <> -101 Then
                                som = dbr.GetValue(i)
                                If som >= 0 Then
                                    errcnt = errcnt + 1
                                Else
                                    colcnt = colcnt + 1
                                End If
                            End If
                        End If
                    Next i

                    ' A non-zero value in this column overrides the counted result entirely.
                    logno = dbr.GetValue(LVM_HISTORY_LOGNO_COL)
                Loop

                If logno <> 0 Then
                    judge = logno
                Else

                    ' Example: errcnt 3 and colcnt 0 give 1, errcnt 2 and colcnt 1 give 2, and
                    ' errcnt 0 gives 0 whatever colcnt is.
                    If errcnt > 0 And colcnt = 0 Then
                        judge = 1
                    ElseIf errcnt > 0 And colcnt > 0 Then
                        judge = 2
                    Else
                        judge = 0
                    End If

                End If


            ElseIf datType = 6 Then
                sqlSelect = "SELECT "
                sqlSelect += " GAS1JUDGE, GAS2JUDGE, GAS3JUDGE, GAS4JUDGE, GAS5JUDGE, GAS6JUDGE, "
                sqlSelect += " B.GAS1ENABLE, B.GAS2ENABLE, B.GAS3ENABLE, B.GAS4ENABLE, B.GAS5ENABLE, B.GAS6ENABLE, PROCESS_ERR, MODEL "
                sqlSelect += " FROM BUMP B, LOG_HEAD H"
                sqlSelect += " WHERE B.SEQNO = " & seqno & " AND B.RELNO = H.SEQNO"

                dbr = con.SelectSql(sqlSelect)

                Dim passcnt As Integer
                Dim failcnt As Integer
                Dim i As Integer
                Dim logno As Integer

                passcnt = 0
                failcnt = 0
                logno = 0
                Do Until Not dbr.Read
                    For i = 0 To 5
                        ' Column i + 6 is the enable flag of channel i; disabled channels are not
                        ' counted.
                        If dbr.GetValue(i + 6) = True Then
                            ' For the fifth channel (index 4) of the two named models in MODEL
                            ' (column 13), the channel is skipped when both the first and the
                            ' fifth judge values are non-zero; with GAS1JUDGE 2 and GAS5JUDGE 1
                            ' only the first is counted.
                            If i = 4 AndAlso (dbr.GetValue(13) = "GX-2012" Or dbr.GetValue(13) = "Gas Tracer") Then
                                If dbr.GetValue(0) <> 0 And dbr.GetValue(4) <> 0 Then
                                    Continue For
                                End If
                            End If
                            ' A judge of 2 counts as pass and 1 as fail; any other value is
                            ' ignored.
                            Select Case CInt(dbr.GetValue(i))
                                Case 2
                                    passcnt = passcnt + 1
                                Case 1
                                    failcnt = failcnt + 1
                            End Select
                        End If
                    Next i

                    logno = dbr.GetValue(LVM_HISTORY_LOGNO_COL)
                Loop

                If logno <> 0 Then
                    judge = logno
                Else

                    ' Same mapping as above: passes only give 1, passes with fails give 2, and no
                    ' pass at all gives 0 even when fails exist.
                    If passcnt > 0 And failcnt = 0 Then
                        judge = 1
                    ElseIf passcnt > 0 And failcnt > 0 Then
                        judge = 2
                    Else
                        judge = 0
                    End If

                End If
            ElseIf datType = 11 Then
                sqlSelect = "SELECT "
                sqlSelect += " LIGHT,"
                sqlSelect += " BUZZER,"
                sqlSelect += " VIBRATION"
                sqlSelect += " FROM ALARM_CHECK"
                sqlSelect += " WHERE SEQNO = " & seqno

                dbr = con.SelectSql(sqlSelect)

                ' Only the first row is read; if none exists, GetValue throws and the Catch path
                ' returns 0.
                dbr.Read()
                ' Any zero among light, buzzer and vibration gives 0, raised to 2 if any of them
                ' is 1; all non-zero gives 1. LIGHT 1, BUZZER 0, VIBRATION 2 gives 2; 0, 0, 0
                ' gives 0; 2, 2, 2 gives 1.
                If dbr.GetValue(0) = 0 OrElse dbr.GetValue(1) = 0 OrElse dbr.GetValue(2) = 0 Then
                    judge = 0

                    If dbr.GetValue(0) = 1 OrElse dbr.GetValue(1) = 1 OrElse _
                            dbr.GetValue(2) = 1 Then
                        'アラーム確認の機器のどれかが失敗していた
                        judge = 2  '失敗
                    End If
                Else
                    judge = 1
                End If

                dbr.Close()
            End If

            Return judge

        Catch ex As Exception
            ' After logging, control leaves the Try and the function ends without a Return, so the
            ' caller gets 0.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If con IsNot Nothing Then
                con.Disconnect()
            End If
        End Try

        '--------------end add 20211208

    End Function
#End Region

#Region "lvwHistory_DoubleClick"
    ''' <summary>
    ''' DoubleClick時に呼ばれる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lvwHistory_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwHistory.DoubleClick

        ' 変数
        Dim i As Integer
        Dim Type As Integer
        ' 選択されたノード
        Dim selectedNode As TreeNode
        Dim nodeFullName As String
        ' メッセージ文字列
        Dim message As String

        Try

            ' With no selected node, the next line throws and the Catch below reports it.
            selectedNode = tvwHistory.SelectedNode

            If selectedNode.GetNodeCount(False) > 0 Then
                ' 子があれば

                i = 0
                ' Linear search for the child whose text equals the first selected row's text; if
                ' none matches, Nodes(i) eventually throws and the error message is shown.
                Do
                    If selectedNode.Nodes(i).Text = sender.selecteditems(0).text Then
                        Exit Do
                    End If
                    i = i + 1
                Loop
                selectedNode = selectedNode.Nodes(i)
                ' Moving the tree selection to that child and expanding it makes a double-click
                ' drill down one level.
                tvwHistory.SelectedNode = selectedNode
                selectedNode.Expand()

            Else
                ' 子がない場合

                ' 名称のみ?
                If rdbType.Checked Then
                    ' With rdbType checked the category is the second-to-last path segment,
                    ' otherwise the last: for "A\B\C", InStrRev gives 4, Substring(0, 3) is "A\B",
                    ' and Mid after position 2 gives "B"; unchecked, Substring(4) gives "C".
                    nodeFullName = selectedNode.FullPath.Substring(0, InStrRev(selectedNode.FullPath, "\") - 1)
                    nodeFullName = Mid(nodeFullName, InStrRev(nodeFullName, "\") + 1)
                Else
                    nodeFullName = selectedNode.FullPath.Substring(InStrRev(selectedNode.FullPath, "\"))
                End If

                ' The category is matched against localized message texts, so these resource
                ' strings must equal the tree node texts.
                Select Case nodeFullName
                    Case g_ClsAppMessage.GetMessage("String061")
                        Type = mdlSdmFile.EnumLogType.SingleLog
                    Case g_ClsAppMessage.GetMessage("String062")
                        Type = mdlSdmFile.EnumLogType.GasTestLog
                    Case g_ClsAppMessage.GetMessage("String063")
                        Type = mdlSdmFile.EnumLogType.GasHistoryLog
                    Case g_ClsAppMessage.GetMessage("String064")
                        Type = mdlSdmFile.EnumLogType.GasBumpLog
                    Case g_ClsAppMessage.GetMessage("String065")
                        Type = mdlSdmFile.EnumLogType.BumpLog
                    Case g_ClsAppMessage.GetMessage("String066")
                        Type = mdlSdmFile.EnumLogType.SetupLog
                    Case g_ClsAppMessage.GetMessage("String080")
                        Type = mdlSdmFile.EnumLogType.Synce
                    Case g_ClsAppMessage.GetMessage("String070")
                        Type = mdlSdmFile.EnumLogType.SensorCheck
                End Select

                ' Only single, gas test, sensor check and sync logs open a window; every other
                ' category ends the double-click here.
                If Type <> mdlSdmFile.EnumLogType.SingleLog _
                And Type <> mdlSdmFile.EnumLogType.GasTestLog _
                And Type <> mdlSdmFile.EnumLogType.SensorCheck _
                And Type <> mdlSdmFile.EnumLogType.Synce Then Exit Sub

                ' Sensor check and sync logs open the snapshot window, with LogType 1 for sync and
                ' 0 for sensor check.
                If Type = mdlSdmFile.EnumLogType.SensorCheck Or Type = mdlSdmFile.EnumLogType.Synce Then
                    Dim s_Form As New frmSnap
                    Dim tmp As String = ""
                    ' When getOs returns True, the main form owns the new window.
                    If g_ClsOther.getOs(tmp) = True Then
                        g_MainForm.AddOwnedForm(s_Form)
                    End If
                    If Type = mdlSdmFile.EnumLogType.Synce Then
                        s_Form.LogType = 1
                    Else
                        s_Form.LogType = 0
                    End If
                    ' Subitem indexes 11, 1, 12, 4 and 5 supply ID, serial number, sample ID,
                    ' model and sample date, so they must stay aligned with the list view's column
                    ' layout.
                    s_Form.LogID = sender.SelectedItems(0).SubItems(11).Text
                    s_Form.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    s_Form.LogSamID = sender.SelectedItems(0).SubItems(12).Text
                    s_Form.LogModel = sender.SelectedItems(0).SubItems(4).Text
                    s_Form.LogSamDate = sender.SelectedItems(0).SubItems(5).Text
                    s_Form.Show()

                Else

                    Dim t_Form As frmTrend
                    ' A trend needs a non-zero sample count in the header; non-numeric text makes
                    ' CInt throw, which the Catch reports.
                    If CInt(lhdHeader.txtSampleCount.Text) = 0 Then
                        message = g_ClsAppMessage.GetMessage("Message035")
                        MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    t_Form = New frmTrend
                    Dim tmp As String = ""
                    If g_ClsOther.getOs(tmp) = True Then
                        g_MainForm.AddOwnedForm(t_Form)
                    End If
                    t_Form.LogID = sender.SelectedItems(0).SubItems(11).Text
                    t_Form.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    t_Form.LogSamID = sender.SelectedItems(0).SubItems(12).Text
                    t_Form.LogModel = sender.SelectedItems(0).SubItems(4).Text
                    ' SingleLog gives trend LogType 0, and GasTestLog, the only other type that
                    ' reaches here, gives 1.
                    If Type = mdlSdmFile.EnumLogType.SingleLog Then
                        t_Form.LogType = 0
                    Else
                        t_Form.LogType = 1
                    End If
                    t_Form.LogSamDate = sender.SelectedItems(0).SubItems(5).Text

                    ' The header fields are copied so the trend window shows the same header as
                    ' this form.
                    t_Form.lhdHeader.txtSerialNo.Text = lhdHeader.txtSerialNo.Text
                    t_Form.lhdHeader.txtStationID.Text = lhdHeader.txtStationID.Text
                    t_Form.lhdHeader.txtUserID.Text = lhdHeader.txtUserID.Text
                    t_Form.lhdHeader.lblDateTime.Text = lhdHeader.lblDateTime.Text
                    t_Form.lhdHeader.txtDateTime.Text = lhdHeader.txtDateTime.Text
                    t_Form.lhdHeader.txtSampleCount.Text = lhdHeader.txtSampleCount.Text
                    t_Form.lhdHeader.txtSampleInterval.Text = lhdHeader.txtSampleInterval.Text
                    t_Form.lhdHeader.pnlHistoryDetailTrend.Visible = lhdHeader.pnlHistoryDetailTrend.Visible

                    ' Columns and items are cloned because a ColumnHeader or ListViewItem can
                    ' belong to only one ListView; adding the originals would throw.
                    For Each clm As ColumnHeader In lhdHeader.lvwSensor.Columns
                        t_Form.lhdHeader.lvwSensor.Columns.Add(clm.Clone)
                    Next
                    For Each itm As ListViewItem In lhdHeader.lvwSensor.Items
                        t_Form.lhdHeader.lvwSensor.Items.Add(itm.Clone)
                    Next

                    ' Menu captions are copied so the trend window shows the same localized texts.
                    t_Form.MenuItem1.Text = Me.MenuItem1.Text
                    t_Form.MenuItem2.Text = Me.MenuItem2.Text
                    t_Form.MenuItem4.Text = Me.MenuItem4.Text
                    t_Form.MenuItem5.Text = Me.MenuItem5.Text
                    t_Form.MenuItem6.Text = Me.MenuItem6.Text
                    t_Form.MenuItem7.Text = Me.MenuItem7.Text
                    t_Form.MenuItem8.Text = Me.MenuItem8.Text
                    t_Form.MenuItem9.Text = Me.MenuItem9.Text

                    t_Form.Show()
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

            message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

#End Region

#Region "lvwHistory_SelectedIndexChanged"
    ''' <summary>
    ''' SelectedIndexChanged時に呼ばれる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lvwHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwHistory.SelectedIndexChanged

        ' 変数
        Dim message As String
        ' 選択されたノード
        Dim selectedNode As TreeNode
        Dim nodeName As String
        Dim nodeFullName As String

        Try

            selectedNode = tvwHistory.SelectedNode

            If selectedNode.GetNodeCount(False) > 0 Then
                ' 子があれば

                If sender.SelectedItems.count > 0 Then

                    ' When the tree node has children, selecting a row only records it for later
                    ' use.
                    m_lastSelectedIndex = lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = lvwHistory.SelectedItems(0)

                End If

            Else
                ' 子がない場合

                If sender.SelectedItems.count > 0 Then

                    m_lastSelectedIndex = lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = lvwHistory.SelectedItems(0)

                    ' 歴史履歴 詳細リフレッシュ
                    Select Case m_lastSelectedListItem.ImageIndex - 40
                        ' ImageIndex 40 to 46 (offset 0 to 6) uses RefreshHistoryDetail_SM, and
                        ' any other index uses RefreshHistoryDetail; 43 goes to the first and 47
                        ' or 12 to the second.
                        Case 0, 1, 2, 3, 4, 5, 6
                            RefreshHistoryDetail_SM()
                        Case Else
                            RefreshHistoryDetail()
                    End Select

                    nodeFullName = tvwHistory.SelectedNode.FullPath
                    ' 名称のみ?
                    If rdbType.Checked Then
                        ' Same path parsing as in the double-click handler, so both handlers
                        ' resolve the same category name.
                        nodeName = nodeFullName.Substring(0, InStrRev(nodeFullName, "\") - 1)
                        nodeName = Mid(nodeName, InStrRev(nodeName, "\") + 1)
                    Else
                        nodeName = nodeFullName.Substring(InStrRev(nodeFullName, "\"))
                    End If

                    ' For gas history and gas bump categories, the row is deselected right after
                    ' its detail is refreshed; the SelectedIndexChanged raised by deselecting
                    ' finds no selected items and does nothing.
                    If nodeName = g_ClsAppMessage.GetMessage("String063") Or nodeName = g_ClsAppMessage.GetMessage("String064") Then lvwHistory.SelectedItems.Item(0).Selected = False

                End If

            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

            message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

#End Region

#End Region

End Class
