Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>Judgement of a calibration or bump record, as SimpleJudge returns it.</summary>
    Private Enum ENUM_JUDGE
        FAIL = 0
        PASS = 1
        PASS_FAIL = 2
    End Enum

    Private Class DContain
        ''' <summary>Which catalytic reading a calibration row shows: its LUNCHBREAK value 0, 1 or 2.</summary>
        Public Enum ENUM_CATZERO
            ENUM_BEFORE = 0
            ENUM_AFTER = 1
            ENUM_CAL = 2
        End Enum
    End Class

    ''' <summary>
    ''' Codes of a channel's GASnJUDGE. The downloads store the instrument's judge byte plus 1
    ''' (1 OK, 2 fail); its next code, plus 1, marks a result the relay gave.
    ''' </summary>
    Private Enum enuRegCode
        RELAY_ON = 3
    End Enum

    Private Sub frmLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Font = g_Setting.Font
        Me.KeyPreview = True
        initialView()
    End Sub

    ''' <summary>F5 reads the history tree again.</summary>
    Private Sub frmLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then rdb_CheckedChanged(sender, e)
    End Sub

    ''' <summary>Rebuilds the tree for the chosen base (type or date).</summary>
    Private Sub rdb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbType.CheckedChanged
        If m_DoNotExec Then Exit Sub
        m_DoNotExec = True
        Try
            RefreshHistoryTree()
        Finally
            m_DoNotExec = False
        End Try
    End Sub

    ''' <summary>
    ''' The tree levels follow the checked serial, station and user boxes; with none checked the
    ''' base (type or date) can be chosen, otherwise the base is type (as initialView sets it).
    ''' </summary>
    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSerialNo.CheckedChanged, chkStationID.CheckedChanged, chkUserID.CheckedChanged
        If m_DoNotExec Then Exit Sub
        m_DoNotExec = True
        Try
            If (Not chkSerialNo.Checked) And (Not chkStationID.Checked) And (Not chkUserID.Checked) Then
                grpBase.Visible = True
            Else
                grpBase.Visible = False
                rdbType.Checked = True
            End If
            RefreshHistoryTree()
        Finally
            m_DoNotExec = False
        End Try
    End Sub

    ''' <summary>
    ''' A month node (no children) lists its records; any other node lists its children, which a
    ''' double-click opens.
    ''' </summary>
    Private Sub tvwHistory_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwHistory.AfterSelect
        If m_DoNotExec Then Exit Sub
        Try
            m_lastSelectedTree = e.Node
            ClearHistoryDetail()
            If e.Node.Nodes.Count = 0 Then
                RefreshHistoryList()
            Else
                lvwHistory.BeginUpdate()
                lvwHistory.Clear()
                lvwHistory.Columns.Add(e.Node.Text, 200, HorizontalAlignment.Left)
                For Each child As TreeNode In e.Node.Nodes
                    lvwHistory.Items.Add(child.Text, child.ImageIndex)
                Next
                lvwHistory.EndUpdate()
                lhdHeader.Visible = True
            End If
            pnlButton.Enabled = True
            btnReport.Enabled = True
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub tvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwHistory.MouseDown
        m_lastClickTreeNode = tvwHistory.GetNodeAt(e.X, e.Y)
    End Sub

    Private Sub lvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwHistory.MouseDown
        m_lastClickListItem = lvwHistory.GetItemAt(e.X, e.Y)
    End Sub

    ''' <summary>Delete removes the selected node, as its context menu does.</summary>
    Private Sub tvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwHistory.KeyDown
        If e.KeyCode <> Keys.Delete Then Exit Sub
        m_lastClickTreeNode = tvwHistory.SelectedNode
        mnuTree_Popup(sender, e)
        If mniDeleteTree.Enabled Then mniDeleteTree_Click(sender, e)
    End Sub

    ''' <summary>Enter opens the selected row as a double-click does; Delete removes it, as its context menu does.</summary>
    Private Sub lvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwHistory.KeyDown
        If e.KeyCode = Keys.Return Then
            If lvwHistory.SelectedItems.Count > 0 Then lvwHistory_DoubleClick(sender, e)
        ElseIf e.KeyCode = Keys.Delete Then
            m_lastClickListItem = m_lastSelectedListItem
            mnuList_Popup(sender, e)
            If mniDeleteList.Enabled Then mniDeleteList_Click(sender, e)
        End If
    End Sub

    ''' <summary>Empties the detail pane (header texts and sensor list).</summary>
    Private Sub ClearHistoryDetail()
        With lhdHeader
            .txtSerialNo.Text = ""
            .txtStationID.Text = ""
            .txtUserID.Text = ""
            .txtDateTime.Text = ""
            .txtSampleCount.Text = ""
            .txtSampleInterval.Text = ""
            .txtMemo.Text = ""
            .txtOperator.Text = ""
            .lvwSensor.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Adds to files the trend files (.Dat) of the LOG_HEAD rows a "DELETE FROM LOG_HEAD WHERE ..."
    ''' statement matches: DataLocation's name + "_Trend\" + serial + "\" + folder + "\" + name + ".Dat".
    ''' Called before the statement runs.
    ''' </summary>
    Private Sub getTrendFolder(ByVal con As OleDbCon, ByVal deleteSql As String, ByRef files() As String)
        Dim n As Integer = 0
        Dim rs As System.Data.Common.DbDataReader
        If files IsNot Nothing Then n = files.Length
        rs = con.SelectSql("SELECT SERIALNO, FOLDERID, [NAMES] " & deleteSql.Substring(InStr(deleteSql, "FROM", CompareMethod.Text) - 1))
        Try
            Do While rs.Read
                If Not IsDBNull(rs.GetValue(1)) AndAlso Trim(CStr(rs.GetValue(1))) <> "" Then
                    ReDim Preserve files(n)
                    files(n) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(CStr(rs.GetValue(0)))) & "\" & _
                               g_ClsOther.SwitchRL(CStr(rs.GetValue(1))) & "\" & ValideName(CStr(rs.GetValue(2))) & ".Dat"
                    n += 1
                End If
            Loop
        Finally
            rs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The header menu shows the first gas with a catalytic ratio and the LEL, ppm and vol alarm
    ''' limits of the selected log (as frmTrend's mnuHeaderSetup); blank when there is none.
    ''' </summary>
    Private Sub mnuHeaderSetup()
        Dim limits() As MenuItem = {MenuItem4, MenuItem5, MenuItem6, MenuItem7, MenuItem8, MenuItem9}
        Dim names() As String = {"LEL 1st ", "LEL 2nd ", "ppm 1st ", "ppm 2nd ", "vol 1st ", "vol 2nd "}
        Dim d As OleDbCon = Nothing
        Dim rcd As System.Data.Common.DbDataReader
        Dim gas, i As Integer
        Dim strTemp As String

        MenuItem1.Text = ""
        MenuItem2.Text = ""
        For Each mi As MenuItem In limits
            mi.Text = ""
        Next
        Try
            d = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            rcd = d.SelectSql("SELECT LEL_LO, LEL_HI, PPM_LO, PPM_HI, VOL_LO, VOL_HI," & _
                              " GAS1RATIO, GAS2RATIO, GAS3RATIO, GAS4RATIO, GAS5RATIO, GAS6RATIO," & _
                              " GAS1NAME, GAS2NAME, GAS3NAME, GAS4NAME, GAS5NAME, GAS6NAME FROM LOG_HEAD WHERE SEQNO = @p0", _
                              CInt(lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text))
            If rcd.Read Then
                For gas = 6 To 11
                    If rcd.GetValue(gas) > 0 Then Exit For
                Next
                If gas <= 11 Then
                    MenuItem1.Text = ">>> " & rcd.GetValue(gas + 6) & " <<<"
                    MenuItem2.Text = "Ratio " & rcd.GetValue(gas)
                    For i = 0 To 5
                        If rcd.GetValue(i) = -121 Or rcd.GetValue(i) = -101 Then
                            strTemp = "*****"
                        Else
                            strTemp = Format(rcd.GetValue(i), IIf(i < 4, "#0", "#0.00"))
                        End If
                        limits(i).Text = names(i) & strTemp.PadLeft(10, " ")
                    Next
                End If
            End If
            rcd.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If d IsNot Nothing Then d.Disconnect()
        End Try
    End Sub

End Class
