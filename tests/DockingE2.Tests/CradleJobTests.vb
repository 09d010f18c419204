Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' The main window's jobs on a docked instrument (download logs, clear logs, reload, power off, F1
''' flash dump) through frmMain's own handlers, against an SDM-3R cradle stand-in with a docked GX-3R
''' that the fixture plugs in on /dev/ttyUSB97. Each confirmation is answered OK as a user would.
''' </summary>
<TestFixture>
Public Class CradleJobTests

    Private Const Port As String = "/dev/ttyUSB97"
    Private m_Dir As String, m_DumpFile As String
    Private m_OldSetting As Setting, m_OldMain As frmMain, m_OldSys As String, m_OldStartup As String
    Private m_Cradle As CradleGX3R, m_Serial As String

    <OneTimeSetUp>
    Public Sub DockTheInstrument()
        Assume.That(Environment.GetEnvironmentVariable("CRADLESIM_DIR") IsNot Nothing)
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(m_Dir, "log"))
        m_OldSetting = g_Setting : m_OldMain = g_MainForm : m_OldSys = g_SysDataLocation : m_OldStartup = StartupDirectory
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        g_SysDataLocation = Path.Combine(m_Dir, "SDMSystem.mdb")
        StartupDirectory = m_Dir
        CreateLogDbIfMissing(g_Setting.DataLocation)
        CreateSystemDbIfMissing(g_SysDataLocation)
        StartCradle("SDM-3R 97")
        g_MainForm = New frmMain()
        ' the cradle's thread refreshes the device list through Invoke onto this thread, as onto the UI thread
        Dim handle As IntPtr = g_MainForm.Handle
        ' as frmMain.GetCommPort does: the FTDI port answers as an SDM-3R, then becomes its cradle
        Dim isSDM As MethodInfo = GetType(frmMain).GetMethod("FTDIisSDM", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim until As Date = Now.AddSeconds(10)
        Do Until CBool(isSDM.Invoke(g_MainForm, New Object() {Port})) OrElse Now > until
        Loop
        m_Cradle = New CradleGX3R(Port)
        g_Cradles.Add(m_Cradle)
        Assert.IsTrue(WaitFor(Function() m_Cradle.Device IsNot Nothing AndAlso m_Cradle.Device.Status = BaseDevice.EnumStatus.Standby, 90), "no instrument polled")
        m_Serial = m_Cradle.Device.SerialNo
        Assert.IsTrue(WaitFor(Function() Row() IsNot Nothing, 10), "the instrument is not in the list")
        m_DumpFile = Path.Combine(m_Dir, "log", m_Serial & "_GX-3R.DAT")
    End Sub

    <OneTimeTearDown>
    Public Sub UnplugTheCradle()
        ' as frmMain.GetCommPort does with a cradle no longer found
        If m_Cradle IsNot Nothing Then
            GetType(BaseCradle).GetMethod("AbortPolling", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_Cradle, Nothing)
            g_Cradles.RemoveByPort(Port)
        End If
        StartCradle("stop 97")
        g_MainForm = m_OldMain : g_Setting = m_OldSetting : g_SysDataLocation = m_OldSys : StartupDirectory = m_OldStartup
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Function WaitFor(ByVal done As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until done()
            If Now > until Then Return False
            ' each command the cradle sends lights the port lamp through Invoke: pump often
            Application.DoEvents()
            Thread.Sleep(2)
        Loop
        Return True
    End Function

    ''' <summary>The instrument's row in the main window's device list.</summary>
    Private Function Row() As ListViewItem
        Dim list As ListView = GetType(frmMain).GetProperty("lvwDevice", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(g_MainForm, Nothing)
        For Each lvi As ListViewItem In list.Items
            If lvi.SubItems(2).Text.Trim() = m_Serial.Trim() Then Return lvi
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the instrument's row, runs the menu item's handler and answers its confirmation;
    ''' True when one was asked.
    ''' </summary>
    Private Function Answer(ByVal handler As String, ByVal result As DialogResult) As Boolean
        Row().Selected = True
        Dim asked As Boolean = False
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                    For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                                        If f.Modal Then f.DialogResult = result : asked = True
                                    Next
                                End Sub
        timer.Start()
        Try
            GetType(frmMain).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g_MainForm, New Object() {Nothing, EventArgs.Empty})
        Finally
            timer.Dispose()
        End Try
        Return asked
    End Function

    ''' <summary>Runs the job as a user confirms it and waits until the cradle has done it and polls again.</summary>
    Private Sub RunJob(ByVal handler As String)
        Assert.IsTrue(Answer(handler, DialogResult.OK), "no confirmation asked")
        Assert.IsFalse(m_Cradle.EnablePolling, "the job was not started")
        Assert.IsTrue(WaitFor(Function() m_Cradle.EnablePolling AndAlso (m_Cradle.Device Is Nothing OrElse m_Cradle.Device.Status = BaseDevice.EnumStatus.Standby), 60), handler & " did not finish")
    End Sub

    Private Shared Function Count(ByVal table As String) As Integer
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Return CInt(db.SelectSqlScalar("SELECT COUNT(*) FROM " & table))
        Finally
            db.Disconnect()
        End Try
    End Function

    Private Function DumpIsBlank() As Boolean
        Return File.ReadAllBytes(m_DumpFile).All(Function(b) b = &HFF)
    End Function

    ''' <summary>Download logs: the instrument's memory is dumped to its file and its logs stored.</summary>
    <Test, Order(1)>
    Public Sub DownloadStoresTheInstrumentsLogs()
        Dim before As Integer = Count("LOG_HEAD")
        RunJob("mniDownload_Click")
        Assert.IsFalse(DumpIsBlank())
        Assert.Greater(Count("LOG_HEAD"), before)
    End Sub

    ''' <summary>Clear logs empties the instrument's memory: a download after it finds nothing.</summary>
    <Test, Order(2)>
    Public Sub ClearLogsEmptiesTheInstrumentsMemory()
        RunJob("mniClearLogs_Click")
        RunJob("mniDownload_Click")
        Assert.IsTrue(DumpIsBlank())
    End Sub

    ''' <summary>Reload reads the instrument's settings again: a setting changed on it shows.</summary>
    <Test, Order(3)>
    Public Sub ReloadReadsTheChangedSetting()
        Dim wanted As Integer = If(m_Cradle.Device.IntervalTrendCycle.Read = 120, 180, 120)
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle97.ctl"), "set 02 XP " & wanted.ToString("000") & vbLf)
        Thread.Sleep(1000)
        RunJob("mniReload_Click")
        Assert.AreEqual(wanted, m_Cradle.Device.IntervalTrendCycle.Read)
    End Sub

    ''' <summary>F1 dumps the calibration area of each docked instrument to its file and stores its history.</summary>
    <Test, Order(4)>
    Public Sub F1DumpsTheCalibrationHistory()
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle97.ctl"), "test cal" & vbLf)
        Thread.Sleep(1500)
        File.Delete(m_DumpFile)
        GetType(frmMain).GetMethod("frmMain_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g_MainForm, New Object() {g_MainForm, New KeyEventArgs(Keys.F1)})
        Dim dump As Byte() = File.ReadAllBytes(m_DumpFile)
        Assert.AreEqual(&HEE, dump(&H70000))
        Assert.AreEqual(&HEE, dump(&H70001))
        Assert.AreEqual(1, Count("CHISTORY"))
    End Sub

    ''' <summary>Cancel on the confirmation leaves the instrument alone.</summary>
    <Test, Order(5)>
    Public Sub PowerOffCancelledLeavesTheInstrumentOn()
        Assert.IsTrue(Answer("mniPowerOff_Click", DialogResult.Cancel))
        Assert.IsTrue(m_Cradle.EnablePolling)
        Assert.AreEqual(BaseDevice.EnumStatus.Standby, m_Cradle.Device.Status)
    End Sub

    ''' <summary>Power off switches the instrument off: it leaves its cradle and the list shows it undocked.</summary>
    <Test, Order(6)>
    Public Sub PowerOffTakesTheInstrumentOffTheCradle()
        RunJob("mniPowerOff_Click")
        Assert.IsNull(m_Cradle.Device)
        Assert.IsNull(g_Cradles.DeviceBySerialNo(m_Serial))
        Assert.AreEqual("___", Row().SubItems(3).Text)
    End Sub
End Class
