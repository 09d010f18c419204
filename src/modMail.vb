' Queues subject and body pairs and later sends each one as a separate plain-text mail through the
' Smtp class, from one fixed sender to one fixed recipient. Init must run before Send, because
' Send reads the addresses, server, HELO name and time zone that Init stores. Send connects on
' port 25 without authentication. It reports any failure to the log and in an error box, and then
' empties the queue.
Imports DockingE2.General
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Windows.Forms
Public Class modMail

    Public Structure mailInfo
        Dim subject As String
        Dim text As String
    End Structure


    Private sendAddress As String
    Private recvAddress As String
    Private smtpServer As String
    Private domainName As String
    Private zoneTime As String
    ''' <summary>
    ''' Holds the messages queued by addMailData until the next Send.
    ''' </summary>
    Private sendMailInfo As New List(Of mailInfo)()

    Public Sub Init(ByVal fromAddress As String, ByVal toAddress As String, ByVal server As String, ByVal dn As String, ByVal zt As String)
        sendAddress = fromAddress
        recvAddress = toAddress
        smtpServer = server
        domainName = dn
        zoneTime = zt
    End Sub

    Public Sub addMailData(ByVal subject As String, ByVal text As String)
        Dim mail As mailInfo
        mail.subject = subject
        mail.text = text
        sendMailInfo.Add(mail)
    End Sub

    Public Sub Send()
        Dim i As Integer
        Dim mailClass As New SmtpMailMessage
        Dim mailSender As New Smtp

        Try
            ' The Try wraps the whole loop, so the first failure stops the remaining messages from
            ' being attempted.
            For i = 0 To (sendMailInfo.Count() - 1)
                ' The same message object is reused and overwritten on each pass, so only From,
                ' To, Subject and Body change between mails.
                With mailClass
                    .From = sendAddress

                    .To = recvAddress

                    .Subject = sendMailInfo(i).subject
                    .Body = sendMailInfo(i).text
                End With

                With mailSender
                    .SmtpServer = smtpServer
                    .SmtpPort = 25
                    .HeloName = domainName
                    .ZoneTime = zoneTime
                    ' Each call opens its own connection and closes it when done, so a queue of
                    ' three messages means three separate SMTP sessions.
                    .Send(mailClass)
                End With
            Next
        Catch ex As System.Net.Mail.SmtpException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message682")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message682")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after success or after a handled failure alike, so messages that were never sent
        ' are dropped too.
        sendMailInfo.Clear()
    End Sub
End Class
