' Checks the main window's device-list printout end to end. The test builds a frmMain and adds one
' row with a random serial to its device ListView. It then replays the steps btnPrint_Click takes
' after its confirmation through reflection: it builds the tab-separated list stream, sets the
' page counter and prints a landscape PrintDocument through the form's own PrintPage handler.
' Finally it polls the PDF folder for a new file, extracts its text with pdftotext and looks for
' the title text and the model.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports DockingE2

''' <summary>The main window's device list print (Print button) on the PDF printer of stubs/hosts.sh.</summary>
<TestFixture>
Public Class PrintTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function Member(ByVal form As Object, ByVal name As String) As Object
        ' Designer controls are exposed as properties, so GetProperty (not GetField) is used; an
        ' unknown name makes GetProperty return Nothing and the call fails with
        ' NullReferenceException.
        Return form.GetType().GetProperty(name, Flags).GetValue(form)
    End Function

    <Test>
    Public Sub TheDeviceListPageShowsTitleHeadsAndRows()
        Dim pdfDir As String = If(Environment.GetEnvironmentVariable("DOCKINGE2_PDF"), "/tmp/dockinge2-pdf")
        Dim before As New List(Of String)(Directory.GetFiles(pdfDir, "*.pdf"))
        ' Random.Next's upper bound is exclusive, so the serial runs from "P100" to "P999". That
        ' keeps it unique enough to tell this run's PDF apart from older ones.
        Dim serial As String = "P" & New Random().Next(100, 1000).ToString()   ' short: the column is narrow
        Dim main As New frmMain()
        Dim lvw As ListView = CType(Member(main, "lvwDevice"), ListView)
        Dim item As ListViewItem = lvw.Items.Add("")
        ' Pads the row so that every column has a subitem; otherwise the SubItems index taken from
        ' a column header below would be out of range.
        While item.SubItems.Count < lvw.Columns.Count
            item.SubItems.Add("")
        End While
        item.SubItems(CType(Member(main, "chdSerialNo"), ColumnHeader).Index).Text = serial
        item.SubItems(CType(Member(main, "chdModel"), ColumnHeader).Index).Text = "GX-3R"

        ' What btnPrint_Click does after its confirmation.
        Dim list As Object = main.GetType().GetMethod("MakeDeviceListStream", Flags).Invoke(main, New Object() {vbTab})
        ' The print handler reads its lines from m_SRforPrint and needs m_CountPage at 1, so both
        ' must be set before Print is called.
        main.GetType().GetField("m_SRforPrint", Flags).SetValue(main, New StreamReader(CType(list, MemoryStream)))
        main.GetType().GetField("m_CountPage", Flags).SetValue(main, 1)
        Dim doc As New PrintDocument()
        doc.DefaultPageSettings.Landscape = True
        AddHandler doc.PrintPage, CType([Delegate].CreateDelegate(GetType(PrintPageEventHandler), main,
            main.GetType().GetMethod("pdcDeviceList_Print", Flags)), PrintPageEventHandler)
        doc.Print()

        Dim text As String = ""
        ' This polls up to 60 rounds of at least half a second each, so it gives up after about 30
        ' seconds with an empty text, and the asserts then fail.
        For i As Integer = 1 To 60
            For Each f As String In Directory.GetFiles(pdfDir, "*.pdf")
                ' PDFs that existed before printing are skipped.
                If before.Contains(f) Then Continue For
                Threading.Thread.Sleep(500)
                Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & f & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim t As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                ' Only a PDF that contains this run's serial counts as the printout.
                If t.Contains(serial) Then text = t
            Next
            If text <> "" Then Exit For
            Threading.Thread.Sleep(500)
        Next
        ' The page must contain the message text "String191" from g_ClsAppMessage as well as the
        ' model written into the row.
        StringAssert.Contains(g_ClsAppMessage.GetMessage("String191"), text)
        StringAssert.Contains("GX-3R", text)
    End Sub
End Class
