Imports System.IO
Imports System.Reflection
Imports System.Linq
Imports DockingE2

''' <summary>The log windows (issue 13): frmLog's history, frmRead's file list.</summary>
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

    ''' <summary>A control of a form (the designer's Friend WithEvents property).</summary>
    Private Shared Function Ctl(Of T)(ByVal form As Object, ByVal name As String) As T
        Return CType(form.GetType().GetProperty(name, Flags).GetValue(form), T)
    End Function

    ''' <summary>An interval log of one CH4 channel, downloaded on 2024-05-03, with its trend file of three readings.</summary>
    Private Sub SeedIntervalLog()
        Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
        db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, NAMES, TYPES, MODEL, SERIALNO, USERID, STATIONID, DATES, [LAST], [INTERVAL], DCOUNT, FOLDERID," &
                      " A1H, GAS1NAME, GAS1FULL, GAS1UNIT, GAS1DESIT, GAS1POINT, GAS1ENABLE) VALUES (1, 'INT0001', 1, 'GX-2012', '" & Serial &
                      "', 'USER-01', 'STATION-01', #2024/05/03 08:00:00#, #2024/05/03 08:03:00#, 60, 3, '1', 0, 'CH4', 100, '%LEL', 1, 0, True)")
        ' A download fills every reading column; those not named above read 0.
        Dim cols As New List(Of String)
        Dim dr As System.Data.Common.DbDataReader = db.SelectSql("SELECT name FROM pragma_table_info('LOG_HEAD') WHERE type NOT IN ('TEXT', 'DATETIME')")
        While dr.Read()
            cols.Add("[" & dr.GetString(0) & "] = IFNULL([" & dr.GetString(0) & "], 0)")
        End While
        dr.Close()
        db.ExecuteSql("UPDATE LOG_HEAD SET " & String.Join(", ", cols))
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

    ''' <summary>
    ''' frmLog opened from the main window, its tree's first leaf selected and the detail of the leaf's first log shown. The
    ''' row is selected with the list's handlers off, so a failing detail throws here instead of showing Message000.
    ''' </summary>
    Private Shared Function ShowFirstLog() As frmLog
        Dim log As New frmLog(frmLog.enumWhereFrom.MAIN, "")
        log.Show()
        Pump()
        Dim node As TreeNode = Ctl(Of TreeView)(log, "tvwHistory").Nodes(0)
        While node.Nodes.Count > 0
            node = node.Nodes(0)
        End While
        Ctl(Of TreeView)(log, "tvwHistory").SelectedNode = node
        Pump()
        Dim list As PropertyInfo = GetType(frmLog).GetProperty("lvwHistory", Flags)
        Dim lv As ListView = CType(list.GetValue(log), ListView)
        list.SetValue(log, Nothing)
        lv.Items(0).Selected = True
        list.SetValue(log, lv)
        Run(log, "RefreshHistoryDetail")
        Return log
    End Function

    ''' <summary>frmLog opened from the main window: the tree's leaf lists the log, its row shows the header.</summary>
    <Test>
    Public Sub TheLogWindowShowsADownloadedInstrumentsHistory()
        SeedIntervalLog()
        Dim log As frmLog = ShowFirstLog()
        Assert.AreEqual(1, Ctl(Of ListView)(log, "lvwHistory").Items.Count)
        Assert.AreEqual(Serial, Ctl(Of TextBox)(Ctl(Of Object)(log, "lhdHeader"), "txtSerialNo").Text.Trim())
        Assert.AreEqual("3", Ctl(Of TextBox)(Ctl(Of Object)(log, "lhdHeader"), "txtSampleCount").Text.Trim())
    End Sub

    ''' <summary>An interval trend as the models other than the GX-3R store it (A1H and the third alarm left empty) shows its detail.</summary>
    <Test>
    Public Sub AnotherModelsIntervalTrendShowsItsDetail()
        Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
        db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, NAMES, TYPES, MODEL, SERIALNO, USERID, STATIONID, DATES, [LAST], [INTERVAL], DCOUNT, FOLDERID," &
                      " GAS1NAME, GAS1FULL, GAS1UNIT, GAS1DESIT, GAS1POINT, GAS1ENABLE, GAS1AVR, GAS1MAX, GAS1MIN, GAS1WARNING, GAS1ALARM, GAS1STEL," &
                      " GAS1TWA, GAS1RATIO, GAS1_IRHIFS, GAS1_IRHICHG, GAS1_IRHIPNT) VALUES (1, 'INT0001', 9, 'GX-2012', '" & Serial & "', 'USER-01'," &
                      " 'STATION-01', #2024/05/03 08:00:00#, #2024/05/03 08:30:00#, 60, 30, '1', 'CH4', 50, '%LEL', 1, 0, True, 1, 2, 0, 10, 20, 0, 0," &
                      " 0, -101, -101, -101)")
        db.Disconnect()
        Dim sensors As ListView = Ctl(Of ListView)(Ctl(Of Object)(ShowFirstLog(), "lhdHeader"), "lvwSensor")
        Assert.AreEqual(1, sensors.Items.Count)
        Assert.AreEqual(g_ClsAppMessage.GetMessage("String044"), sensors.Columns(sensors.Columns.Count - 1).Text)
    End Sub

    ''' <summary>
    ''' A calibration the SDM-3R station ran by itself, read over the LAN as frmNetwork reads it, is listed in the log
    ''' window frmDevice3R opens for the instrument's serial (20 characters, as the instrument and the download give it).
    ''' </summary>
    <Test>
    Public Sub AStationsTestReadOverTheLanIsListedForTheInstrument()
        Dim sim As String = Environment.GetEnvironmentVariable("CRADLESIM_DIR")
        StartCradle("SDM-3R 79 --tcp")
        Try
            File.AppendAllText(Path.Combine(sim, "cradle79.ctl"), "test cal" & vbLf)
            Dim station As New CradleGX3R(0) With {.IPaddress = "127.0.0.1"}
            Dim until As Date = Now.AddSeconds(10)
            Do
                System.Threading.Thread.Sleep(300)
                station.SDMLogRead(Path.Combine(m_Dir, "SDM-3R.TXT"))
            Loop Until ReadLog(m_Dir & Path.DirectorySeparatorChar, "SDM-3R.TXT") OrElse Now > until
            Run(station, "SocketClose")
        Finally
            StartCradle("stop 79")
        End Try
        Dim log As New frmLog(frmLog.enumWhereFrom.DEVICE, "3R0079I".PadRight(20))
        log.Show()
        log.SelectDevice("3R0079I".PadRight(20), False)
        Assert.IsNotNull(Ctl(Of TreeView)(log, "tvwHistory").SelectedNode)
    End Sub

    <Test>
    Public Sub TheReadWindowListsTheImportFilesOfAFolder()
        File.WriteAllText(Path.Combine(m_Dir, "SDM-3R_20240503_080000.TXT"), "")
        File.WriteAllText(Path.Combine(m_Dir, "notes.TXT"), "")
        Dim read As New frmRead()
        read.Show()
        Pump()
        Dim list As CheckedListBox = Ctl(Of CheckedListBox)(read, "List1")
        Ctl(Of CheckBox)(read, "chkTXT").Checked = True
        Run(read, "ShowFolder", m_Dir)
        Assert.AreEqual(New String() {"SDM-3R_20240503_080000.TXT"}, list.Items.Cast(Of String)().ToArray())
    End Sub
End Class
