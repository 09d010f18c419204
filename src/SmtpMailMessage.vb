''' <summary>
''' One plain-text mail for Smtp.Send: sender, recipient, subject, body and the encoding the
''' session writes them in. The encoding writes no byte-order mark, or the server would read
''' one in front of the first command.
''' </summary>
Public Class SmtpMailMessage
    Public Property From As String = ""
    Public Property [To] As String = ""
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property Encoding As System.Text.Encoding = New System.Text.UTF8Encoding(False)
End Class
