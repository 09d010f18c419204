Imports System.IO
Imports DockingE2

''' <summary>The result mail after a calibration, bump test or alarm check, sent to the local mail server (stubs/hosts.sh).</summary>
<TestFixture>
Public Class SmtpTests

    <Test>
    Public Sub AResultMailArrivesAtTheServerWithItsBody()
        ' DOCKINGE2_MAIL overrides the mail directory; "new" is the maildir subfolder that holds
        ' delivered messages.
        Dim box As String = Path.Combine(If(Environment.GetEnvironmentVariable("DOCKINGE2_MAIL"), "/tmp/dockinge2-mail"), "new")
        Dim marker As String = "Bump test result " & Guid.NewGuid().ToString("N")
        Dim mail As New SmtpMailMessage With {.From = "station@example.com", .To = "service@example.com", .Subject = "Result", .Body = marker & vbCrLf & "CO PASS"}
        Dim sender As New Smtp With {.SmtpServer = "127.0.0.1", .SmtpPort = 25, .HeloName = "localhost", .ZoneTime = "+0900"}
        sender.Send(mail)

        Dim found As String = Nothing
        ' The folder is read only once, right after Send, so the mail must already be stored when
        ' Send returns.
        For Each f As String In Directory.GetFiles(box)
            ' The GUID marker singles out this run's mail among earlier ones.
            If File.ReadAllText(f).Contains(marker) Then found = File.ReadAllText(f)
        Next
        Assert.IsNotNull(found, "the mail did not arrive")
        StringAssert.Contains("CO PASS", found)
        StringAssert.Contains("Subject: Result", found)
    End Sub
End Class
