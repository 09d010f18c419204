' Decides when the history list's delete command is offered and carries out that deletion. The
' menu popup handler enables the item only when the right-clicked list entry is the selected one,
' the main form is idle, no download is running, and neither the selected tree node, its parent
' nor the list item has image index 16. The click handler stops polling, repeats the node checks,
' asks for a password and a confirmation, then calls deleteHistoryList, and restores polling in
' its Finally block.
Imports DockingE2.Communication
Imports DockingE2.Parameters
Imports DockingE2.DataVerification
Imports DockingE2.General
Imports DockingE2.Analysis
Imports System.Management
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Private Sub mnuList_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList.Popup

        Dim pNode As TreeNode

        ' The branches are tested in order, so the first condition that fails disables the item
        ' and the rest are skipped.
        If m_lastSelectedListItem IsNot m_lastClickListItem Then

            mniDeleteList.Enabled = False

        ElseIf (g_MainForm.Status <> frmMain.EnumStatus.STANDBY) And (g_MainForm.Status <> frmMain.EnumStatus.POLLING_STOPPED) Then

            mniDeleteList.Enabled = False

        ElseIf g_MainForm.checkStatus(BaseDevice.EnumStatus.Download) Then

            mniDeleteList.Enabled = False

        ElseIf (tvwHistory.SelectedNode Is Nothing) Or (lvwHistory.Items.Count - 1 < m_lastSelectedIndex) Then

            ' This check guards the Items(m_lastSelectedIndex) lookup two branches down: with 3
            ' items (Count - 1 = 2) and index 3, the item is disabled instead of throwing.
            mniDeleteList.Enabled = False

        ElseIf tvwHistory.SelectedNode.ImageIndex = 16 Then

            mniDeleteList.Enabled = False

        ElseIf lvwHistory.Items(m_lastSelectedIndex).ImageIndex = 16 Then

            mniDeleteList.Enabled = False

        Else
            ' A top-level node has no parent and may be deleted; a child node is blocked when its
            ' parent has image index 16.
            pNode = tvwHistory.SelectedNode.Parent

            If pNode Is Nothing Then

                mniDeleteList.Enabled = True

            ElseIf pNode.ImageIndex = 16 Then

                mniDeleteList.Enabled = False

            Else
                mniDeleteList.Enabled = True

            End If

        End If

    End Sub

    Private Sub mniDeleteList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDeleteList.Click

        Dim strMsg As String
        Dim frmPassword As frmPassword
        Dim rslt As Windows.Forms.DialogResult
        Dim pNode As TreeNode
        Dim bolDeleteCurve As Boolean

        ' When PollingEnable(False) returns True the handler leaves before the Try, so the Finally
        ' that re-enables polling does not run.
        If g_MainForm.PollingEnable(False) Then Exit Sub

        Try
            ' These repeat the popup's checks, so a click is refused if the tree or list changed
            ' after the menu opened.
            If (tvwHistory.SelectedNode Is Nothing) Or (lvwHistory.Items.Count - 1 < m_lastSelectedIndex) Then

                Exit Sub

            ElseIf tvwHistory.SelectedNode.ImageIndex = 16 Then

                Exit Sub

            ElseIf lvwHistory.Items(m_lastSelectedIndex).ImageIndex = 16 Then

                Exit Sub

            Else
                pNode = tvwHistory.SelectedNode.Parent

                If pNode IsNot Nothing Then

                    If pNode.ImageIndex = 16 Then

                        Exit Sub

                    End If

                End If

                Try

                    frmPassword = New frmPassword

                    ' Cancel aborts; Yes sets bolDeleteCurve, and any other result clears it.
                    rslt = frmPassword.ShowDialog
                    If rslt = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    ElseIf rslt = Windows.Forms.DialogResult.Yes Then
                        bolDeleteCurve = True
                    Else
                        bolDeleteCurve = False
                    End If

                    frmPassword.Dispose()

                    strMsg = g_ClsAppMessage.GetMessage("Message014")

                    If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

                    deleteHistoryList()

                Catch ex As Exception

                    ' Any failure is logged with its stack trace and reported to the user as the
                    ' generic message Message000.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                    strMsg = g_ClsAppMessage.GetMessage("Message000")

                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

            End If

        Finally

            ' Polling resumes on every path out of the outer Try, including the early exits.
            g_MainForm.PollingEnable(True)

        End Try

    End Sub

End Class
