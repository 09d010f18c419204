Imports System.IO
Imports DockingE2.General

''' <summary>
''' Imports the logs of SDM-3R stations over the LAN (TCP port 1024): frmRead's counterpart for
''' stations instead of drives. The stations are an address book (name, IP address, serial number)
''' kept in the settings file, section [frmNetwork]; Add (frmAddIP) and Search (frmNetSearch) fill
''' it. Read fetches the log of each checked station (CradleGX3R.SDMLogRead) into a file named like
''' the station's own log files and imports it as frmRead does (ReadLog). g_isCancel is False
''' afterwards only when Read ran.
''' </summary>
Public Class frmNetwork

    Private Const SECTION As String = "frmNetwork"

    Private Sub frmNetwork_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
        g_isCancel = True
        Dim n As Integer = CInt(Val(g_Setting.ReadValueFromIniFile(SECTION, "Count", "0", g_Setting.IniFileName)))
        For i As Integer = 1 To n
            Dim v() As String = Split(g_Setting.ReadValueFromIniFile(SECTION, "Row" & i, "", g_Setting.IniFileName), ",")
            If v.Length >= 3 Then AddStation(v(0), v(1), v(2))
        Next
    End Sub

    Private Function AddStation(ByVal name As String, ByVal ip As String, ByVal serial As String) As ListViewItem
        Dim item As ListViewItem = lvwStation.Items.Add(Replace(name, ",", " "))
        item.SubItems.Add(ip)
        item.SubItems.Add(Replace(serial, ",", " "))
        Return item
    End Function

    Private Sub SaveStations()
        g_Setting.WriteValueToIniFile(SECTION, Nothing, Nothing, g_Setting.IniFileName)
        g_Setting.WriteValueToIniFile(SECTION, "Count", CStr(lvwStation.Items.Count), g_Setting.IniFileName)
        For i As Integer = 0 To lvwStation.Items.Count - 1
            With lvwStation.Items(i)
                g_Setting.WriteValueToIniFile(SECTION, "Row" & (i + 1), .Text & "," & .SubItems(1).Text & "," & .SubItems(2).Text, g_Setting.IniFileName)
            End With
        Next
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim frm As New frmAddIP
        Dim ip As Net.IPAddress = Nothing
        frm.strName = ""
        frm.strIPAddress = ""
        If frm.ShowDialog(Me) = DialogResult.OK Then
            If Net.IPAddress.TryParse(Trim(frm.strIPAddress), ip) Then
                AddStation(Trim(frm.strName), ip.ToString, "")
                SaveStations()
            Else
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        For Each item As ListViewItem In lvwStation.SelectedItems
            item.Remove()
        Next
        SaveStations()
    End Sub

    ''' <summary>Looks for stations (frmNetSearch); each one found is added, or its serial number filled in.</summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim frm As New frmNetSearch
        For Each item As ListViewItem In lvwStation.Items
            frm.regIPs.Add(item.SubItems(1).Text)
        Next
        frm.ShowDialog(Me)
        For i As Integer = 0 To frm.foundIPs.Count - 1
            Dim serial As String = Trim(CStr(frm.foundINs(i)))
            Dim found As ListViewItem = Nothing
            For Each item As ListViewItem In lvwStation.Items
                If item.SubItems(1).Text = CStr(frm.foundIPs(i)) Then found = item
            Next
            If found Is Nothing Then
                AddStation(serial, CStr(frm.foundIPs(i)), serial)
            Else
                found.SubItems(2).Text = serial
            End If
        Next
        SaveStations()
    End Sub

    Private Sub lvwStation_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwStation.ItemChecked
        btnRead.Enabled = lvwStation.CheckedItems.Count > 0
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        g_isCancel = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads each checked station's log into "SDM-3R_" + serial (or IP address) + ".TXT" in the
    ''' temporary folder, imports it with ReadLog and deletes the file. A station that does not
    ''' answer is named in a message at the end.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Dim frmWait As New frmWaiting()
        Dim folder As String = Path.GetTempPath()
        Dim failed As String = ""

        Me.Cursor = Cursors.WaitCursor
        Me.AddOwnedForm(frmWait)
        frmWait.Show()
        frmWait.Refresh()

        For Each item As ListViewItem In lvwStation.CheckedItems
            Dim cradle As New CradleGX3R(0)
            Dim id As String = IIf(item.SubItems(2).Text <> "", item.SubItems(2).Text, item.SubItems(1).Text)
            Dim fileName As String = "SDM-3R_" & id.PadRight(11).Substring(0, 11) & ".TXT"
            cradle.IPaddress = item.SubItems(1).Text
            Try
                If cradle.SDMLogRead(folder & fileName) = 0 Then
                    ReadLog(folder, fileName)
                Else
                    failed &= vbCrLf & item.Text & " (" & item.SubItems(1).Text & ")"
                End If
                cradle.SocketClose()
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End Try
            If File.Exists(folder & fileName) Then File.Delete(folder & fileName)
            Application.DoEvents()
        Next

        frmWait.Dispose()
        Me.Cursor = Cursors.Default
        If failed <> "" Then
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message061") & failed, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        g_isCancel = False
        Me.Close()
    End Sub

End Class
