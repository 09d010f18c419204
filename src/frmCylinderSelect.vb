''' <summary>
''' Picks the cylinders used for a certificate from the active rows of T_CYLINDER; the caller
''' reads the selected rows' lot number (column 2) and expiry date (column 3).
''' </summary>
Public Class frmCylinderSelect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The grid is read-only with full-row multi-select, so several cylinders can be picked and no
    ''' rows can be added or deleted.
    ''' </summary>
    Friend WithEvents dgvCylinder As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(520, 260), .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = True, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' Setting DialogResult on the buttons closes the dialog with that result without any click
    ''' code.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Location = New Point(376, 284), .Size = New Size(75, 25), .Text = "OK", .DialogResult = DialogResult.OK}
    Private WithEvents btnCancel As New Button With {.Location = New Point(457, 284), .Size = New Size(75, 25), .Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.ClientSize = New Size(544, 321)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Cylinder"
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {dgvCylinder, btnOK, btnCancel})
    End Sub

    Private Sub frmCylinderSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Font = g_Setting.Font
        Dim dbc As New General.OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
        Try
            ' Only active cylinders are listed, in cylinder-number order. The column order is
            ' fixed here because the caller reads LOTNO as column 2 and EXPIRATION as column 3.
            Dim dr As System.Data.Common.DbDataReader = dbc.SelectSql("SELECT CYLINDERNO, NAME, LOTNO, EXPIRATION FROM T_CYLINDER WHERE ACTIVE <> 0 ORDER BY CYLINDERNO")
            Dim tbl As New DataTable
            ' DataTable.Load copies the rows, so the reader can be closed before the table is
            ' bound to the grid.
            tbl.Load(dr)
            dr.Close()
            dgvCylinder.DataSource = tbl
        Catch ex As Exception
            ' On a failure the grid stays empty and the error is only logged.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' The connection is always disconnected, including after a failed query.
            dbc.Disconnect()
        End Try
    End Sub
End Class
