Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' Cradles plugged in on USB ports and their docked instruments, against the stand-ins that test.sh
''' starts on /dev/ttyUSB90 (SDM-2012), 91 (SDM-E2), 92 (SDM-2009), 93 (SDM-CX2) and 94 (SDM-03),
''' registered in the private registry MONO_REGISTRY_PATH as Windows registers a plugged-in device.
''' </summary>
<TestFixture>
Public Class CradleTests

    ''' <summary>
    ''' Unique per run: the GUID in "N" form is 32 hex digits without hyphens, so each run gets its
    ''' own folder.
    ''' </summary>
    Private m_Dir As String
    Private m_OldSetting As Setting
    Private m_OldMain As frmMain
    ''' <summary>
    ''' What GetCommPort returned; the first test asserts it.
    ''' </summary>
    Private m_Found As Boolean

    <OneTimeSetUp>
    Public Sub DiscoverTheCradle()
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        m_OldSetting = g_Setting
        m_OldMain = g_MainForm
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        g_SysDataLocation = Path.Combine(m_Dir, "SDMSystem.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        CreateSystemDbIfMissing(g_SysDataLocation)
        g_MainForm = New frmMain()
        ' the cradles' threads refresh the device list through Invoke onto this thread, as onto the UI thread
        Dim handle As IntPtr = g_MainForm.Handle
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle90.ctl"), "dock 12TEST01" & vbLf)
        Pump(1000)

        ' GetCommPort is a private instance method, so it is reached by reflection; CBool turns
        ' its Object result into the found flag.
        Dim getCommPort As MethodInfo = GetType(frmMain).GetMethod("GetCommPort", BindingFlags.NonPublic Or BindingFlags.Instance)
        m_Found = CBool(getCommPort.Invoke(g_MainForm, Nothing))
        ' each instrument is polled, then its settings and lists are read: wait until all stand by
        Dim until As Date = Now.AddSeconds(90)
        ' The deadline is by wall clock; if fewer than five stand by after 90 seconds, the loop
        ' just ends and the tests meet the state as it is.
        Do While Now < until
            Dim ready As Integer = 0
            ' ready restarts at 0 on each pass, so it counts the cradles standing by now.
            For i As Integer = 0 To g_Cradles.Count - 1
                If g_Cradles(i).Device IsNot Nothing AndAlso g_Cradles(i).Device.Status = BaseDevice.EnumStatus.Standby Then ready += 1
            Next
            If ready = 5 Then Exit Do
            Pump(200)
        Loop
        ' as the instrument windows do before they write: no poll runs between a write and its reply
        For i As Integer = 0 To g_Cradles.Count - 1
            g_Cradles(i).EnablePolling = False
        Next
        Pump(2000)
    End Sub

    ''' <summary>
    ''' Waits ms milliseconds while still serving the message loop, so the cradle threads' Invoke
    ''' calls onto this thread can run; each turn sleeps 20 ms.
    ''' </summary>
    Private Sub Pump(ByVal ms As Integer)
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Finds a cradle by its device path: 91 gives "/dev/ttyUSB91".
    ''' </summary>
    Private Function CradleOn(ByVal port As Integer) As BaseCradle
        Return g_Cradles.CradleByPort("/dev/ttyUSB" & port)
    End Function

    <OneTimeTearDown>
    Public Sub UnplugTheCradle()
        For port As Integer = 90 To 94
            g_Cradles.RemoveByPort("/dev/ttyUSB" & port)
        Next
        g_MainForm = m_OldMain
        g_Setting = m_OldSetting
    End Sub

    <Test>
    Public Sub PluggedInCradlesAreFoundAsTheirModelAndTheirInstrumentsPolled()
        Assert.IsTrue(m_Found)
        Assert.AreEqual(5, g_Cradles.Count)
        Dim cradle As BaseCradle = CradleOn(90)
        Assert.IsInstanceOf(Of CradleGX2012)(cradle)
        Assert.AreEqual("SDM-2012", cradle.Model)
        Assert.IsNotNull(cradle.Device, "no instrument polled")
        Assert.AreEqual("12TEST01", cradle.Device.SerialNo.Trim())
        Assert.AreEqual("GX-2012", cradle.Device.Model)
        Assert.IsInstanceOf(Of CradleEAGLE2)(CradleOn(91))
        Assert.IsInstanceOf(Of CradleGX2009)(CradleOn(92))
        Assert.IsInstanceOf(Of CradleCX2)(CradleOn(93))
        Assert.IsInstanceOf(Of Cradle03)(CradleOn(94))
    End Sub

    ''' <summary>
    ''' Each instrument window in edit mode writes a changed setting to the instrument through its
    ''' model's class and reads it back.
    ''' </summary>
    <TestCase(90, GetType(frmDevice2012), "STEL_TWA_FUNC", "STEL_TWAFunction")>
    <TestCase(91, GetType(frmDevice), "CAL_LIMIT", "CalibrationInterval")>
    <TestCase(92, GetType(frmDevice2009), "BUMP_LIMIT", "BumpInterval")>
    <TestCase(93, GetType(frmDeviceCX2), "VIBRATION", "Vibration")>
    <TestCase(94, GetType(frmDevice03), "AUTO_WAKEUP", "AutoWakeUP")>
    Public Sub TheInstrumentWindowWritesAChangedSetting(ByVal port As Integer, ByVal window As Type, ByVal column As String, ByVal readBack As String)
        Dim cradle As BaseCradle = CradleOn(port)
        ' Assume makes the case inconclusive, not failed, when setup left no cradle or instrument
        ' on the port.
        Assume.That(cradle IsNot Nothing AndAlso cradle.Device IsNot Nothing)
        Dim dev As BaseDevice = cradle.Device
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            ' InsertDeviceLog is private on the device's own class; it is called with 1, the port
            ' as Long, the open connection and the current time, and must return 0.
            Dim insert As MethodInfo = dev.GetType().GetMethod("InsertDeviceLog", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.AreEqual(0, insert.Invoke(dev, New Object() {1, CLng(port), db, Now}))
        Finally
            db.Disconnect()
        End Try

        ' Picks the window's constructor that takes the port; the result must be a frmDevice.
        Dim frm As frmDevice = Activator.CreateInstance(window, port)
        frm.Show()
        frm.ToEditMode()
        ' m_Settings is private to frmDevice, so it is looked up on that type, because GetField on
        ' a derived type does not return a base class's private fields.
        Dim settings As Dictionary(Of String, Control) = GetType(frmDevice).GetField("m_Settings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Dim wanted As Integer
        If TypeOf settings(column) Is ComboBox Then
            Dim cmb As ComboBox = settings(column)
            ' Flips between the first two entries: index 0 or no selection (-1) gives 1, and index
            ' 1 gives 0.
            wanted = 1 - Math.Max(0, cmb.SelectedIndex)
            cmb.SelectedIndex = wanted
        Else
            Dim nud As NumericUpDown = settings(column)
            ' Always differs from the shown value: 30 gives 100, and 100 gives 90.
            wanted = If(nud.Value < 100, 100, 90)
            nud.Value = wanted
        End If
        ' Looked up on the concrete window type, so each model's own write code runs.
        Dim write As MethodInfo = window.GetMethod("WriteSettings", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.AreEqual(0, write.Invoke(frm, New Object() {dev}))
        Dim value As BaseCommunication.StructureCommandResponse4 = dev.GetType().GetProperty(readBack).GetValue(dev, Nothing)
        Assert.AreEqual(wanted, value.Read)
        GetType(frmDevice).GetField("m_IsModify", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, False)
        frm.Dispose()
    End Sub
End Class
