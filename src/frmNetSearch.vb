' Scans the network for devices that answer PingSDM. The load handler first runs doit in
' count-only mode to size the progress bar. A BackgroundWorker then runs doit again to queue one
' PingIP thread-pool item per address. Each PingIP reports progress to the UI thread, where
' ProgressChanged decrements restCnt, advances the bar, flushes new log lines and updates the
' found count. DoWork returns once restCnt reaches zero, and the completed handler then closes the
' form.
Imports System.ComponentModel
Imports System.Threading
Imports System.Net
Imports DockingE2.General
Public Class frmNetSearch
    ''' <summary>
    ''' doit reads regIPs and AddressGroup as scan inputs, and PingIP adds to foundIPs and foundINs
    ''' together for each SDM found.
    ''' </summary>
    Friend regIPs As New ArrayList
    Friend foundIPs As New ArrayList
    Friend regINs As New ArrayList
    Friend foundINs As New ArrayList
    Friend AddressGroup As New ArrayList
    Private hostname As String
    Private adrList As IPAddress()
    Private findCnt As Integer
    Private running As Boolean
    Private logs As New ArrayList
    ''' <summary>
    ''' Number of queued pings not yet reported: doit sets it, ProgressChanged decrements it on the
    ''' UI thread, and DoWork polls it.
    ''' </summary>
    Private restCnt As Integer
    ''' <summary>
    ''' Index of the next entry in logs to write to the app log.
    ''' </summary>
    Private logCnt As Integer
#Region " vb自動建立項目 "

    Private Sub frmNetSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        hostname = Dns.GetHostName()
        adrList = Dns.GetHostAddresses(hostname)
        Me.Font = g_Setting.Font
        ' The count-only pass walks the same lists as the queuing pass, so ProgressBar1.Maximum
        ' matches the number of pings that will be reported.
        doit(True)
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = restCnt
        findCnt = 0
        lblFound.Text = "0" & g_ClsAppMessage.GetMessage("foundMsg")
        foundIPs.Clear()
        foundINs.Clear()
        logCnt = 0
        running = True
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker1_DoWork( _
    ByVal sender As Object, _
    ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            doit(False)
            Debug.Print("ThreadPoolQueueing End.")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        'Wait for All Thread Return
        Do While restCnt > 0
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Sub doit(ByVal CountOnly As Boolean)
        Try
            Dim thvf As WaitCallback
            ' thvf is only assigned when items are really queued; count-only mode never uses it.
            If Not CountOnly Then thvf = AddressOf PingIP
            Dim useIPs = New ArrayList
            Dim usedIPs = New ArrayList
            restCnt = 0
            For i As Integer = 0 To regIPs.Count - 1
                Dim IP As String = regIPs.Item(i)
                useIPs.Add(IP)
                If Not CountOnly Then ThreadPool.QueueUserWorkItem(thvf, IP)
                restCnt += 1
            Next
            ' For each local IPv4 address, this records every a.b.c.0 to a.b.c.254 so that the
            ' AddressGroup loop skips addresses the last loop will cover.
            For Each EachIP As IPAddress In adrList
                If EachIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    Debug.Print(EachIP.ToString)
                    Dim AB() As Byte = EachIP.GetAddressBytes
                    Dim IPHead As String = AB(0) & "." & AB(1) & "." & AB(2) & "."
                    Dim i As Byte = 0
                    ' Stopping at 255 keeps the Byte counter inside its range and yields hosts 0
                    ' to 254.
                    Do Until (i >= 255)
                        Dim IP As String = (IPHead & i)
                        usedIPs.Add(IP)
                        i += 1
                    Loop
                End If
            Next

            For i As Integer = 0 To AddressGroup.Count - 1
                For j As Integer = 0 To 254
                    ' Each "*" in a group such as 10.0.5.* becomes 0 to 254, and addresses already
                    ' registered or inside a local subnet are skipped.
                    Dim IP As String = AddressGroup.Item(i).ToString.Replace("*", j)
                    If Not (useIPs.Contains(IP) OrElse usedIPs.Contains(IP)) Then
                        useIPs.Add(IP)
                        If Not CountOnly Then ThreadPool.QueueUserWorkItem(thvf, IP)
                        restCnt += 1
                    End If
                Next
            Next

            For Each EachIP As IPAddress In adrList
                If EachIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    Debug.Print(EachIP.ToString)
                    Dim AB() As Byte = EachIP.GetAddressBytes
                    Dim IPHead As String = AB(0) & "." & AB(1) & "." & AB(2) & "."
                    Dim i As Byte = 0
                    Do Until (i >= 255)
                        If i <> AB(3) Then
                            Dim IP As String = (IPHead & i)
                            If Not useIPs.Contains(IP) Then
                                If Not CountOnly Then ThreadPool.QueueUserWorkItem(thvf, IP)
                                restCnt += 1
                            End If
                        End If
                        i += 1
                    Loop
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.StackTrace)
        End Try
    End Sub

    Sub PingIP(ByVal IP As String)
        Dim idx As Integer = -1
        Try
            If running Then
                Dim ip2 As String = ""
                Dim status As mdlSMUSBVIEW.PingSdmStatus = mdlSMUSBVIEW.PingSDM(IP, ip2, Nothing)
                If status = mdlSMUSBVIEW.PingSdmStatus.IsSdm Then
                    ' ArrayList.Add returns the new index, which travels as ProgressPercentage; -1
                    ' means no SDM was found.
                    idx = foundIPs.Add(IP)
                    foundINs.Add(ip2)
                End If
                logs.Add(IP & " " & ip2 & " " & mdlSMUSBVIEW.PingSdmMsg(status))
            End If
            ' Progress is reported whether or not running is set, so after Abort the still-queued
            ' items skip the ping but still drain restCnt.
            BackgroundWorker1.ReportProgress(idx)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        btnAbort.Enabled = False
        running = False
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim idx As Integer = e.ProgressPercentage
        restCnt -= 1
        ' After Abort the bar and log flushing stop, but the found count still updates for pings
        ' already in progress.
        If running Then
            ProgressBar1.Value += 1
            Do While logs.Count > logCnt
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, logs(logCnt))
                logCnt += 1
            Loop
        End If
        If idx >= 0 Then
            findCnt += 1
            lblFound.Text = findCnt & g_ClsAppMessage.GetMessage("foundMsg")
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Runs only after DoWork has seen every queued item report.
        Me.Close()
    End Sub

#End Region
End Class
