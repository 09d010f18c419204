' A dialog for entering a name and an IP address. The caller can preset strName and strIPAddress,
' and Load copies them into the text boxes. OK copies the edited text back before closing. Cancel
' closes and leaves both fields as they were set.
Imports System.Windows.Forms

Public Class frmAddIP
    Friend strName As String
    Friend strIPAddress As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.strName = Me.txtName.Text
        Me.strIPAddress = Me.txtIPAddress.Text
        Me.Close()
    End Sub

    Private Sub frmAddIP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        txtName.Text = strName
        txtIPAddress.Text = strIPAddress
    End Sub

    Private Sub txtIPAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIPAddress.TextChanged

    End Sub
End Class
