Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' The main window's jobs through frmMain's own code: the window is shown as the program shows it
''' (its Load fills the device list from a log database that holds downloads of two GX-3R), with
''' COM discovery held off so no port is opened.
''' </summary>
<TestFixture>
Public Class MainWindowTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private m_Dir As String
    Private m_Main As frmMain
    Private m_OldSetting As Setting, m_OldMain As frmMain, m_OldComCheck As Boolean, m_OldSys As String

    <SetUp>
    Public Sub ShowTheMainWindow()
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        m_OldSetting = g_Setting : m_OldMain = g_MainForm : m_OldComCheck = g_EnableComCheck : m_OldSys = g_SysDataLocation
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        g_SysDataLocation = Path.Combine(m_Dir, "SDMSystem.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        CreateSystemDbIfMissing(g_SysDataLocation)
        StoreDownload(1, "3R0002", "STATION-B", "USER-B", #5/3/2024 9:00:00 AM#)
        StoreDownload(2, "3R0001", "STATION-A", "USER-A", #5/3/2024 8:00:00 AM#)
        g_EnableComCheck = False
        m_Main = New frmMain()
        g_MainForm = m_Main
        m_Main.Show()
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseTheMainWindow()
        m_Main.Close()
        m_Main.Dispose()
        g_MainForm = m_OldMain : g_Setting = m_OldSetting : g_EnableComCheck = m_OldComCheck : g_SysDataLocation = m_OldSys
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>A GX-3R download as the list reads it: its IDS row and its settings rows under the same ID.</summary>
    Private Sub StoreDownload(ByVal id As Integer, ByVal serial As String, ByVal station As String, ByVal user As String, ByVal loaded As Date)
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Exec(db, "INSERT INTO IDS (ID, TYPE, MODEL, SERIALNO, STATION, [USER], DATE_TIME, LOAD_DATE, TREND_CYCLE, CRADLE_SERIALNO)" &
                " VALUES (@p0, 1, 'GX-3R', @p1, @p2, @p3, @p4, @p4, 60, 'C0001')", id, serial, station, user, loaded)
            Exec(db, "INSERT INTO SETUP2012 (ID, AUTO_ZERO, PASSWORD_ONOFF, CAL_REMINDER, CAL_LIMIT, BUMP_LIMIT, CAL_PAST_DUE_ACT, OVERWRITE," &
                " BACKLIGHT_TIME, ID_DISP, CONFIRMATION_BEEP, LANGUAGE, LCD_CONTRAST, DATE_FORMAT) VALUES (@p0, 0, 0, 1, 180, 30, 0, 0, 30, 0, 1, 0, 3, 2)", id)
            Exec(db, "INSERT INTO FACTORY2012 (ID, ALARM_PATTERN, HC_MODE, LUNCH_BREAK, ALARM_SILENCE, DATA_LOG_CLEAR, LBMODE, BARHOLE_TIME)" &
                " VALUES (@p0, 0, 0, 0, 0, 0, 0, 0)", id)
            Exec(db, "INSERT INTO OTHER2012 (ID, OXY_ALARM_TYPE, BUMP_FUNC, BATTERY, BOARD_TYPE) VALUES (@p0, 0, 0, 0, 0)", id)
        Finally
            db.Disconnect()
        End Try
    End Sub

    ''' <summary>Runs SQL with its values as parameters (OleDbCon's own parameter overload).</summary>
    Private Shared Sub Exec(ByVal db As General.OleDbCon, ByVal sql As String, ByVal ParamArray values() As Object)
        GetType(General.OleDbCon).GetMethod("ExecuteSql", Flags, Nothing, New Type() {GetType(String), GetType(Object())}, Nothing).Invoke(db, New Object() {sql, values})
    End Sub

    Private Function Field(ByVal name As String) As Object
        Return GetType(frmMain).GetField(name, Flags).GetValue(m_Main)
    End Function

    ''' <summary>A control of the window (its WithEvents property).</summary>
    Private Function Ctl(ByVal name As String) As Object
        Return GetType(frmMain).GetProperty(name, Flags).GetValue(m_Main)
    End Function

    Private Function Col(ByVal name As String) As Integer
        Return CType(Ctl(name), ColumnHeader).Index
    End Function

    Private ReadOnly Property List As ListView
        Get
            Return Ctl("lvwDevice")
        End Get
    End Property

    ''' <summary>The listed serials, top to bottom.</summary>
    Private Function Serials() As String()
        Dim l As New List(Of String)
        For Each lvi As ListViewItem In List.Items
            l.Add(lvi.SubItems(Col("chdSerialNo")).Text)
        Next
        Return l.ToArray()
    End Function

    ''' <summary>F5 reloads the list: a later download of a serial replaces its row.</summary>
    <Test>
    Public Sub F5ListsEachSerialsLatestDownload()
        StoreDownload(3, "3R0001", "STATION-NEW", "USER-NEW", #6/1/2024 8:00:00 AM#)
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(m_Main, New Object() {New KeyEventArgs(Keys.F5)})
        Assert.AreEqual(2, List.Items.Count)
        Dim lvi As ListViewItem = List.Items(Array.IndexOf(Serials(), "3R0001"))
        Assert.AreEqual("STATION-NEW", lvi.SubItems(Col("chdStationID")).Text)
        Assert.AreEqual("GX-3R", lvi.SubItems(Col("chdModel")).Text)
        Assert.AreEqual("3", lvi.SubItems(lvi.SubItems.Count - 1).Text, "the hidden last cell is the record ID")
    End Sub

    ''' <summary>Connected devices only: instruments that no cradle holds leave the list, and come back.</summary>
    <Test>
    Public Sub ConnectedOnlyHidesUndockedInstruments()
        Ctl("chkConnectedDevice").Checked = True
        CollectionAssert.DoesNotContain(Serials(), "3R0001")
        CollectionAssert.DoesNotContain(Serials(), "3R0002")
        Ctl("chkConnectedDevice").Checked = False
        CollectionAssert.AreEquivalent(New String() {"3R0001", "3R0002"}, Serials())
    End Sub

    ''' <summary>A click on the serial header sorts by serial; a second click reverses the order.</summary>
    <Test>
    Public Sub SecondClickOnTheSerialHeaderReversesTheList()
        Dim click As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", Flags)
        click.Invoke(List, New Object() {New ColumnClickEventArgs(Col("chdSerialNo"))})
        Assert.AreEqual(New String() {"3R0001", "3R0002"}, Serials())
        click.Invoke(List, New Object() {New ColumnClickEventArgs(Col("chdSerialNo"))})
        Assert.AreEqual(New String() {"3R0002", "3R0001"}, Serials())
    End Sub

    ''' <summary>Save CSV: the list as filled from the database, title, header and one line per instrument.</summary>
    <Test>
    Public Sub SaveCsvWritesOneLinePerInstrument()
        Dim ms As MemoryStream = GetType(frmMain).GetMethod("MakeDeviceListStream", Flags).Invoke(m_Main, New Object() {separator()})
        Dim lines As String() = New StreamReader(ms).ReadToEnd().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.AreEqual(4, lines.Length)
        Assert.AreEqual(g_ClsAppMessage.GetMessage("String191"), lines(0))
        Dim rows As New List(Of String)
        For i As Integer = 2 To 3
            Dim f As String() = lines(i).Split(New String() {separator()}, StringSplitOptions.None)
            Assert.AreEqual(8, f.Length)
            rows.Add(String.Join("|", f, 0, 4))
        Next
        CollectionAssert.AreEquivalent(New String() {"3R0001|GX-3R|STATION-A|USER-A", "3R0002|GX-3R|STATION-B|USER-B"}, rows)
    End Sub

    Private Sub PressKey(ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(m_Main, New Object() {New KeyEventArgs(key)})
    End Sub

    Private Function Scalar(ByVal sql As String) As Object
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Return db.SelectSqlScalar(sql)
        Finally
            db.Disconnect()
        End Try
    End Function

    ''' <summary>Large icons and back to details: Print is only offered in the details view.</summary>
    <Test>
    Public Sub ViewToggleSwitchesTheListAndPrint()
        Ctl("rdoLargeIcon").Checked = True
        Assert.AreEqual(View.LargeIcon, List.View)
        Assert.IsFalse(Ctl("btnPrint").Enabled)
        Ctl("rdoDetails").Checked = True
        Assert.AreEqual(View.Details, List.View)
        Assert.IsTrue(Ctl("btnPrint").Enabled)
    End Sub

    ''' <summary>F12 compacts the log database: the room that deleted rows left is given back.</summary>
    <Test>
    Public Sub F12CompactsTheLogDatabase()
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            For i As Integer = 1 To 60
                Exec(db, "INSERT INTO TABLE_DATA (ID, STATION) VALUES (9, @p0)", New String("x"c, 8000))
            Next
            Exec(db, "DELETE FROM TABLE_DATA")
        Finally
            db.Disconnect()
        End Try
        Dim before As Long = New FileInfo(g_Setting.DataLocation).Length
        PressKey(Keys.F12)
        Assert.Less(New FileInfo(g_Setting.DataLocation).Length, before - 400000)
        Assert.AreEqual(2, Scalar("SELECT COUNT(*) FROM IDS"))
    End Sub

    ''' <summary>Copy puts the list on the clipboard as tab-separated text, one line per instrument.</summary>
    <Test>
    Public Sub CopyPutsTheListOnTheClipboard()
        Ctl("btnClipBoard").PerformClick()
        Dim lines As String() = Clipboard.GetText().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.AreEqual(4, lines.Length)
        Assert.AreEqual(g_ClsAppMessage.GetMessage("String191"), lines(0))
        CollectionAssert.AreEquivalent(New String() {"3R0001", "3R0002"}, New String() {lines(2).Split(vbTab)(0), lines(3).Split(vbTab)(0)})
    End Sub

    ''' <summary>
    ''' Delete with two instruments selected: the password (none set: empty) and the confirmation are
    ''' answered as a user would; both instruments' records leave the database and the list.
    ''' </summary>
    <Test>
    Public Sub DeleteRemovesEverySelectedInstrument()
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Exec(db, "INSERT INTO CLATESTHIST (SERIALNO, SEQNO) VALUES ('3R0001', 1), ('3R0002', 1)")
        Finally
            db.Disconnect()
        End Try
        For Each lvi As ListViewItem In List.Items
            lvi.Selected = True
        Next
        Dim answer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                                        If TypeOf f Is frmPassword Then
                                            CType(f.AcceptButton, Button).PerformClick()
                                        ElseIf f.Modal Then
                                            f.DialogResult = DialogResult.OK
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Try
            PressKey(Keys.Delete)
        Finally
            answer.Dispose()
        End Try
        Assert.AreEqual(0, Serials().Length)
        Assert.AreEqual(0, Scalar("SELECT COUNT(*) FROM IDS"))
        Assert.AreEqual(0, Scalar("SELECT COUNT(*) FROM SETUP2012"))
        Assert.AreEqual(0, Scalar("SELECT COUNT(*) FROM CLATESTHIST"))
    End Sub

    ''' <summary>Closing the window stops the discovery and automatic-process threads its Load started.</summary>
    <Test>
    Public Sub ClosingStopsTheWindowsThreads()
        Dim threads As Thread() = {Field("m_ComCheckThread"), Field("m_AutoProcThread")}
        Assert.IsTrue(threads(0).IsAlive AndAlso threads(1).IsAlive)
        m_Main.Close()
        For Each t As Thread In threads
            Assert.IsTrue(t.Join(5000), t.Name & " still running")
        Next
    End Sub
End Class
