''' <summary>
''' A notice of two lines that closes itself after CloseSecond seconds (or on OK).
''' </summary>
Public Class frmTimingDialog
    Inherits System.Windows.Forms.Form

    Private WithEvents lblMessage1 As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 40)}
    Private WithEvents lblMessage2 As New Label With {.Location = New Point(12, 56), .Size = New Size(360, 40)}
    ''' <summary>
    ''' Because DialogResult is OK, a click closes a form shown with ShowDialog and returns OK
    ''' without any handler. As the AcceptButton, it also answers to Enter.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Location = New Point(297, 104), .Size = New Size(75, 25), .Text = "OK", .DialogResult = DialogResult.OK}
    ''' <summary>
    ''' Ticks once a second on the UI thread, and the dialog's lifetime is counted in these ticks.
    ''' </summary>
    Private WithEvents tmrClose As New Timer With {.Interval = 1000}

    Public Property Message1() As String
    Public Property Message2() As String
    Public Property CloseSecond() As Integer

    Public Sub New()
        Me.ClientSize = New Size(384, 141)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ControlBox = False
        Me.Text = Application.ProductName
        Me.AcceptButton = btnOK
        Me.Controls.AddRange(New Control() {lblMessage1, lblMessage2, btnOK})
    End Sub

    Private Sub frmTimingDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' g_Setting must already be set when the dialog loads.
        Me.Font = g_Setting.Font
        lblMessage1.Text = Message1
        lblMessage2.Text = Message2
        tmrClose.Start()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        ' The count drops before the check. CloseSecond 5 closes the dialog on the fifth tick,
        ' about five seconds after Load. CloseSecond 0 or less closes it on the first tick, after
        ' one second.
        CloseSecond -= 1
        If CloseSecond <= 0 Then
            tmrClose.Stop()
            Me.Close()
        End If
    End Sub
End Class
