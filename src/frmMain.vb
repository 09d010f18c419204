' Switches the device list between a large-icon view and a detail grid, with printing enabled only
' in the grid. It rebuilds the list when the connected-device filter changes and shows a
' double-clicked log entry in a message box. RefreshDeviceList can be called from any thread
' because it hands the work to the form's own thread.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Friend WithEvents lvwDevice As System.Windows.Forms.ListView
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
#End Region

    Private Sub rdoLargeIcon_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoLargeIcon.CheckedChanged
        ' The sender is read late-bound. The event fires on both check and uncheck, so only the
        ' newly checked button acts.
        If sender.Checked = True Then
            lvwDevice.View = View.LargeIcon
            btnPrint.Enabled = False
        End If
    End Sub

    Private Sub rdoDetails_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoDetails.CheckedChanged
        Dim isChecked As Boolean = sender.Checked = True
        If isChecked Then
            Dim i As Short
            btnPrint.Enabled = True
            lvwDevice.BeginUpdate()
            lvwDevice.View = View.Details
            ' A zero width hides these columns in the grid.
            lvwDevice.Columns(0).Width = 0
            lvwDevice.Columns(11).Width = 0
            lvwDevice.Columns(12).Width = 0
            lvwDevice.Columns(20).Width = 0
            lvwDevice.Columns(22).Width = 0
            lvwDevice.Columns(27).Width = 0
            lvwDevice.Columns(29).Width = 0
            lvwDevice.Columns(30).Width = 0
            lvwDevice.Columns(31).Width = 0
            lvwDevice.EndUpdate()
            ' A width of -2 sizes each column to its header. Zero-width columns are skipped, so
            ' they stay hidden.
            For i = 1 To lvwDevice.Columns.Count - 1
                If lvwDevice.Columns(i).Width <> 0 Then lvwDevice.Columns(i).Width = -2
            Next
            lvwDevice.Refresh()
        End If
    End Sub

    Private Sub chkConnectedDevice_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkConnectedDevice.CheckedChanged
        RefreshDeviceList()
    End Sub

    Private Sub lstLog_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstLog.DoubleClick
        MessageBox.Show(lstLog.SelectedItem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub RefreshDeviceList()
        ' Invoke blocks until RefreshDeviceList_ has finished on the UI thread.
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf RefreshDeviceList_))
        Else
            RefreshDeviceList_()
        End If
    End Sub

End Class
