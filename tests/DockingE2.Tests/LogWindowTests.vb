Imports System.IO
Imports System.Reflection
Imports DockingE2

''' <summary>The log windows (issue 13): frmLog's history, frmTrend's zoom, frmConfig's OK, frmRead's file list.</summary>
<TestFixture>
Public Class LogWindowTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private Const Serial As String = "TR0001"
    Private m_Dir As String
    Private m_OldSetting As Setting, m_OldMain As frmMain

    <SetUp>
    Public Sub CreateLogDatabase()
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        m_OldSetting = g_Setting : m_OldMain = g_MainForm
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        g_MainForm = New frmMain()
    End Sub

    <TearDown>
    Public Sub DeleteLogDatabase()
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If Not TypeOf f Is frmMain Then f.Dispose()
        Next
        g_MainForm = m_OldMain : g_Setting = m_OldSetting
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
    End Sub

    Private Shared Function Run(ByVal target As Object, ByVal method As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(method, Flags).Invoke(target, args)
    End Function

    ''' <summary>An interval log of one CH4 channel, downloaded on 2024-05-03, with three readings in its trend file.</summary>
    Private Sub SeedIntervalLog()
        Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
        db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, NAMES, TYPES, MODEL, SERIALNO, USERID, STATIONID, DATES, [LAST], [INTERVAL], DCOUNT, FOLDERID," &
                      " GAS1NAME, GAS1FULL, GAS1UNIT, GAS1DESIT, GAS1POINT, GAS1ENABLE) VALUES (1, 'INT0001', 1, 'GX-2012', '" & Serial &
                      "', 'USER-01', 'STATION-01', #2024/05/03 08:00:00#, #2024/05/03 08:03:00#, 60, 3, '1', 'CH4', 100, '%LEL', 1, 0, True)")
        db.Disconnect()
        Dim dat As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & Serial & "\" & g_ClsOther.SwitchRL("1") & "\INT0001.Dat"
        dat = dat.Replace("\", Path.DirectorySeparatorChar)
        Directory.CreateDirectory(Path.GetDirectoryName(dat))
        Using w As New BinaryWriter(File.Create(dat))
            For i As Integer = 0 To 2
                w.Write(#5/3/2024 8:00:00 AM#.AddMinutes(i).ToOADate())
                For g As Integer = 0 To 5
                    w.Write(If(g = 0, CSng(10 * (i + 1)), 0.0F))
                Next
            Next
        End Using
    End Sub

    ''' <summary>frmLog opened from the main window, the tree's first leaf and the list's first row selected.</summary>
    Private Function OpenLog() As frmLog
        SeedIntervalLog()
        Dim log As New frmLog(frmLog.enumWhereFrom.MAIN, "")
        log.Show()
        Pump()
        Dim node As TreeNode = log.tvwHistory.Nodes(0)
        While node.Nodes.Count > 0
            node = node.Nodes(0)
        End While
        log.tvwHistory.SelectedNode = node
        Pump()
        Assert.AreEqual(1, log.lvwHistory.Items.Count)
        log.lvwHistory.Items(0).Selected = True
        Pump()
        Return log
    End Function

    <Test>
    Public Sub TheLogWindowShowsADownloadedInstrumentsHistory()
        Dim log As frmLog = OpenLog()
        Assert.AreEqual(Serial, log.lhdHeader.txtSerialNo.Text.Trim())
        Assert.AreEqual("3", log.lhdHeader.txtSampleCount.Text.Trim())
    End Sub

    <Test>
    Public Sub DraggingOverTheTrendZoomsIn()
        Dim log As frmLog = OpenLog()
        Run(log, "lvwHistory_DoubleClick", log.lvwHistory, EventArgs.Empty)
        Pump()
        Dim trend As frmTrend = Application.OpenForms.OfType(Of frmTrend)().Single()
        Dim graph As Object = trend.GetType().GetField("m_Graph", Flags).GetValue(trend)
        Dim pic As Control = CType(trend.GetType().GetField("_picLogGraph", Flags).GetValue(trend), Control)
        Dim minX As Object = graph.MinX, maxX As Object = graph.MaxX
        Dim x0 As Integer = graph.MarginLeft + 10, y0 As Integer = graph.MarginTop + 10
        Dim x1 As Integer = pic.Width - graph.MarginRight - 10, y1 As Integer = pic.Height - graph.MarginBottom - 10
        Run(trend, "picLogGraph_MouseDown", pic, New MouseEventArgs(MouseButtons.Left, 1, x0 + (x1 - x0) \ 2, y0, 0))
        Run(trend, "picLogGraph_MouseMove", pic, New MouseEventArgs(MouseButtons.Left, 0, x1, y1, 0))
        Run(trend, "picLogGraph_MouseUp", pic, New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
        Pump()
        Assert.Greater(graph.MinX, minX)
        Assert.LessOrEqual(graph.MaxX, maxX)
    End Sub

    <Test>
    Public Sub ASettingSavedByOkSurvivesARestart()
        Dim config As New frmConfig()
        config.Show()
        Pump()
        Dim combo As ComboBox = CType(config.GetType().GetField("_cmbBumpTime1", Flags).GetValue(config), ComboBox)
        Dim other As String = If(CStr(combo.SelectedItem) = "90", "60", "90")
        combo.SelectedItem = other
        ' The Yes of OK's "save the changes?" question.
        Dim yes As New Timer With {.Interval = 200}
        AddHandler yes.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = DialogResult.Yes
                                 Next
                             End Sub
        yes.Start()
        Run(config, "btnOK_Click", config, EventArgs.Empty)
        yes.Stop()
        Assert.AreEqual(other, New Setting(Path.Combine(m_Dir, "setting.ini")).ValveOpenTimeBumpTest.GAS1)
    End Sub

    <Test>
    Public Sub TheReadWindowListsTheImportFilesOfAFolder()
        File.WriteAllText(Path.Combine(m_Dir, "SDM-3R_20240503_080000.TXT"), "")
        File.WriteAllText(Path.Combine(m_Dir, "notes.TXT"), "")
        Dim read As New frmRead()
        read.Show()
        Pump()
        Dim list As CheckedListBox = CType(read.GetType().GetField("_List1", Flags).GetValue(read), CheckedListBox)
        CType(read.GetType().GetField("_chkTXT", Flags).GetValue(read), CheckBox).Checked = True
        Run(read, "ShowFolder", m_Dir)
        Assert.AreEqual(New String() {"SDM-3R_20240503_080000.TXT"}, list.Items.Cast(Of String)().ToArray())
    End Sub
End Class
