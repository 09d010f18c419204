' Shows the day's application log: the file AppLogyyyyMMdd.log for the current date, in the log
' folder under StartupDirectory. Load calls the Refresh handler, so opening the window and
' clicking Refresh run the same code.
Imports System.IO

''' <summary>
''' Shows today's application log file (Ctrl+Shift+L in the main window).
''' </summary>
Public Class frmDebug
    Inherits System.Windows.Forms.Form

    Private WithEvents txtLog As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private WithEvents btnRefresh As New Button With {.Text = "Refresh", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.ClientSize = New Size(640, 420)
        Me.Text = "Log File"
        Me.Controls.Add(txtLog)
        Me.Controls.Add(btnRefresh)
    End Sub

    Private Sub frmDebug_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        btnRefresh_Click(sender, e)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Dim file As String = Path.Combine(Path.Combine(StartupDirectory, "log"), "AppLog" & Format(Now, "yyyyMMdd") & ".log")
        ' A missing file, for example before anything was logged that day, shows an empty box.
        If IO.File.Exists(file) Then txtLog.Text = IO.File.ReadAllText(file) Else txtLog.Text = ""
        ' Moves the caret to the end so the newest lines are in view.
        txtLog.SelectionStart = txtLog.TextLength
        txtLog.ScrollToCaret()
    End Sub
End Class
