' Form for choosing a drive and folder, listing log files whose names fit set patterns, and
' reading the files the user checks. Picking a drive calls ShowFolder, which fills Dir1 and then
' calls Dir1_Change to rebuild List1 and set the shared g_Drive to the folder path with a trailing
' backslash. cmdRead joins g_Drive with each checked name to build the full path. m_doNot stops
' handlers from running again while the code itself sets controls. g_isCancel tells the caller
' whether the form closed through Cancel or after reading.
Imports System.IO

Public Class frmRead

    Dim m_doNot As Boolean
    ''' <summary> The folder whose files are listed; Dir1 lists its subfolders, ".." first. </summary>
    Dim m_Path As String = ""

    Private Sub frmRead_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_doNot = False

        Me.Font = g_Setting.Font

        For Each d As DriveInfo In DriveInfo.GetDrives()
            Drive1.Items.Add(d.Name)
        Next
        g_Drive = Drive1.Items(0)
        Drive1.Text = g_Drive

        chkTXT.Checked = g_Setting.frmNetwork_chkTest
        chkDAT.Checked = g_Setting.frmNetwork_chkLog
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        g_isCancel = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Files ending in .DAT go to a new GX3R, and only when their length is exactly 1024*1024 =
    ''' 1,048,576 bytes; other sizes are skipped without notice. All other names go to ReadLog with
    ''' the folder and the name passed separately.
    ''' </summary>
    Private Sub cmdRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRead.Click
        Dim s As String
        Dim frmWait As New frmWaiting() 'must be on heap
        Dim i As Integer
        Dim fi As FileInfo

        'set wait cursor before showing frmWait
        Me.Cursor = Cursors.WaitCursor

        Me.AddOwnedForm(frmWait)
        frmWait.Show()
        frmWait.Refresh()

        For i = 0 To List1.CheckedItems.Count - 1
            s = List1.CheckedItems(i)
            If s.ToUpper.EndsWith(".DAT") Then
                fi = New FileInfo(g_Drive & s)
                fi.Refresh()

                'read only 1 Mbytes file
                If fi.Length = 1024 * 1024 Then
                    Dim frm As New GX3R
                    frm.ReadLog(g_Drive & s)
                    frm = Nothing
                End If
            Else
                ReadLog(g_Drive, s)
            End If
            ' Lets the wait form repaint between files.
            Application.DoEvents()
        Next

        frmWait.Dispose()
        Me.Cursor = Cursors.Default

        g_isCancel = False
        Me.Close()
    End Sub

    Private Sub Drive1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Drive1.SelectedIndexChanged
        ' Set while err_handler writes Drive1.Text back, so that write does not start another
        ' folder load.
        If m_doNot Then Exit Sub

        On Error GoTo err_handler
        cmdRead.Enabled = False
        ShowFolder(Drive1.Text)
        Exit Sub

' ShowFolder failed (for example, the drive is not ready), so the previous drive is shown again.
err_handler:
        m_doNot = True
        Drive1.Text = g_Drive
        m_doNot = False
    End Sub

    Private Sub ShowFolder(ByVal path As String)
        Dir1.Items.Clear()
        Dir1.Items.Add("..")
        For Each d As String In Directory.GetDirectories(path)
            Dir1.Items.Add(IO.Path.GetFileName(d))
        Next
        ' Set only after GetDirectories succeeds, so a failing path leaves m_Path as it was.
        m_Path = path
        Dir1_Change(Dir1, EventArgs.Empty)
    End Sub

    Private Sub Dir1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dir1.DoubleClick
        If Dir1.SelectedItem Is Nothing Then Exit Sub
        ' GetFullPath resolves "..", so "C:\Logs" plus ".." becomes "C:\".
        Dim folder As String = IO.Path.GetFullPath(IO.Path.Combine(m_Path, CStr(Dir1.SelectedItem)))
        If Directory.Exists(folder) Then ShowFolder(folder)
    End Sub

    Private Sub Dir1_Change(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim s As String
        Dim Match As Boolean

        ' The first Dir$ call takes the folder pattern; each Dir$() with no argument returns the
        ' next name, and "" ends the loop.
        s = Dir$(m_Path & "\")
        List1.Items.Clear()
        Do Until s = ""
            If s <> "." And s <> ".." Then

                If chkTXT.Checked Then
                    'NOTE: xxxxxx.TXT
                    Match = (Microsoft.VisualBasic.Mid$(s, 25).ToUpper() = ".TXT" And Len(s) = 28)
                    Match = Match And (Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SM-2001" Or Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SM-2003" Or _
                                       Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SM-2009")
                    If Match Then
                        List1.Items.Add(s)
                    Else
                        'OLD updated file
                        Match = (Microsoft.VisualBasic.Mid$(s, 25).ToUpper() = ".TXT" And Len(s) = 28)
                        Match = Match And (Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SDM-E2 " Or Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SDM2012" Or _
                                           Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SDM-CX " Or Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SDM-03 " Or _
                                           Microsoft.VisualBasic.Mid(s, 1, 7).ToUpper() = "SDM2009")
                        If Match Then
                            List1.Items.Add(s)
                        Else
                            'latest updated file
                            Match = s.ToUpper.StartsWith("SDM-3R") And s.ToUpper.EndsWith(".TXT")
                            If Match Then List1.Items.Add(s)
                        End If
                    End If
                End If

                If chkDAT.Checked Then
                    Match = s.ToUpper.StartsWith("GX-3R") And s.ToUpper.EndsWith(".DAT")
                    If Match Then List1.Items.Add(s)
                End If
            End If
            s = Dir$()
        Loop

        g_Drive = m_Path & "\"   'changing made by dir1
        ' Clearing chkAll fires its handler, which unchecks every item in the new list.
        chkAll.Checked = False
        cmdRead.Enabled = False
    End Sub

    Private Sub chkAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAll.CheckedChanged
        If m_doNot Then Exit Sub
        Dim i As Integer

        For i = 0 To List1.Items.Count - 1
            List1.SetItemChecked(i, chkAll.Checked)
        Next
    End Sub

    Private Sub List1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles List1.ItemCheck
        ' ItemCheck fires before the state changes, so CheckedItems.Count is still the old count.
        ' Going from 0 to 1 checked item enables Read; going from 1 to 0 disables it.
        If List1.CheckedItems.Count = 0 And e.NewValue = CheckState.Checked Then
            cmdRead.Enabled = True
        ElseIf List1.CheckedItems.Count = 1 And e.NewValue = CheckState.Unchecked Then
            cmdRead.Enabled = False
        End If
    End Sub

    Private Sub chkTXT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTXT.CheckedChanged
        ' Saves the filter choice to settings, then rebuilds the list with the new filter.
        g_Setting.frmNetwork_chkTest = chkTXT.Checked
        Dir1_Change(sender, e)
    End Sub

    Private Sub chkDAT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDAT.CheckedChanged
        g_Setting.frmNetwork_chkLog = chkDAT.Checked
        Dir1_Change(sender, e)
    End Sub
End Class
