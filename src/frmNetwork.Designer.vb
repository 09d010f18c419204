<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetwork
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwStation = New System.Windows.Forms.ListView
        Me.chdName = New System.Windows.Forms.ColumnHeader
        Me.chdIP = New System.Windows.Forms.ColumnHeader
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnRead = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvwStation
        '
        Me.lvwStation.CheckBoxes = True
        Me.lvwStation.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdName, Me.chdIP, Me.chdSerialNo})
        Me.lvwStation.FullRowSelect = True
        Me.lvwStation.HideSelection = False
        Me.lvwStation.Location = New System.Drawing.Point(12, 12)
        Me.lvwStation.Name = "lvwStation"
        Me.lvwStation.Size = New System.Drawing.Size(420, 240)
        Me.lvwStation.View = System.Windows.Forms.View.Details
        Me.chdName.Text = "Name"
        Me.chdName.Width = 140
        Me.chdIP.Text = "IP address"
        Me.chdIP.Width = 120
        Me.chdSerialNo.Text = "Serial No."
        Me.chdSerialNo.Width = 150
        '
        'buttons
        '
        Me.btnSearch.Location = New System.Drawing.Point(444, 12)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(96, 26)
        Me.btnSearch.Text = "Search"
        Me.btnAdd.Location = New System.Drawing.Point(444, 44)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(96, 26)
        Me.btnAdd.Text = "Add..."
        Me.btnDelete.Location = New System.Drawing.Point(444, 76)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(96, 26)
        Me.btnDelete.Text = "Delete"
        Me.btnRead.Enabled = False
        Me.btnRead.Location = New System.Drawing.Point(444, 194)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(96, 26)
        Me.btnRead.Text = "Read"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(444, 226)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 26)
        Me.btnCancel.Text = "Cancel"
        '
        'frmNetwork
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(552, 264)
        Me.Controls.Add(Me.lvwStation)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNetwork"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SDM-3R (LAN)"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lvwStation As System.Windows.Forms.ListView
    Friend WithEvents chdName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
