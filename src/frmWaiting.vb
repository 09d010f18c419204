Public Class frmWaiting

    Private Sub frmWaiting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Font and caption come from the application settings, not the designer values.
        Me.Font = g_Setting.Font
        Me.Text = Application.ProductName
        lblMsg.Text = g_ClsAppMessage.GetMessage("Message612")
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
