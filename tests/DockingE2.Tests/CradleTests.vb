Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' A cradle plugged in on a USB port and its docked instrument, against the SDM-2012 stand-in that
''' test.sh starts on /dev/ttyUSB90 (registered in the private registry MONO_REGISTRY_PATH, as
''' Windows registers a plugged-in device).
''' </summary>
<TestFixture>
Public Class CradleTests

    Private m_Dir As String
    Private m_OldSetting As Setting
    Private m_OldMain As frmMain
    Private m_Found As Boolean
    Private m_Cradle As BaseCradle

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
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle90.ctl"), "dock 12TEST01" & vbLf)
        Thread.Sleep(1000)

        Dim getCommPort As MethodInfo = GetType(frmMain).GetMethod("GetCommPort", BindingFlags.NonPublic Or BindingFlags.Instance)
        m_Found = CBool(getCommPort.Invoke(g_MainForm, Nothing))
        If g_Cradles.Count = 0 Then Exit Sub
        m_Cradle = g_Cradles(0)
        ' the instrument is polled, then its station and user lists are read: wait until it stands by
        Dim until As Date = Now.AddSeconds(60)
        While (m_Cradle.Device Is Nothing OrElse m_Cradle.Device.Status <> BaseDevice.EnumStatus.Standby) AndAlso Now < until
            Thread.Sleep(200)
        End While
    End Sub

    <OneTimeTearDown>
    Public Sub UnplugTheCradle()
        If m_Cradle IsNot Nothing Then g_Cradles.RemoveByPort(m_Cradle.CommPort)
        g_MainForm = m_OldMain
        g_Setting = m_OldSetting
    End Sub

    <Test>
    Public Sub APluggedInCradleIsFoundAndItsInstrumentPolled()
        Assert.IsTrue(m_Found)
        Assert.AreEqual(1, g_Cradles.Count)
        Assert.IsInstanceOf(Of CradleGX2012)(m_Cradle)
        Assert.AreEqual("/dev/ttyUSB90", m_Cradle.CommPort)
        Assert.AreEqual("SDM-2012", m_Cradle.Model)
        Assert.IsNotNull(m_Cradle.Device, "no instrument polled")
        Assert.AreEqual("12TEST01", m_Cradle.Device.SerialNo.Trim())
        Assert.AreEqual("GX-2012", m_Cradle.Device.Model)
    End Sub

    ''' <summary>The GX-2012 window in edit mode writes a changed setting to the instrument and reads it back.</summary>
    <Test>
    Public Sub TheInstrumentWindowWritesAChangedSetting()
        Assume.That(m_Cradle IsNot Nothing AndAlso m_Cradle.Device IsNot Nothing)
        Dim dev As GX2012 = DirectCast(m_Cradle.Device, GX2012)
        m_Cradle.EnablePolling = False
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Dim insert As MethodInfo = GetType(GX2012).GetMethod("InsertDeviceLog", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.AreEqual(0, insert.Invoke(dev, New Object() {1, 7L, db, Now}))
        Finally
            db.Disconnect()
        End Try

        Dim frm As New frmDevice2012(7)
        frm.Show()
        frm.ToEditMode()
        Dim settings As Dictionary(Of String, Control) = GetType(frmDevice).GetField("m_Settings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Dim stelTwa As ComboBox = settings("STEL_TWA_FUNC")
        Dim wanted As Integer = 1 - stelTwa.SelectedIndex
        stelTwa.SelectedIndex = wanted
        Dim write As MethodInfo = GetType(frmDevice2012).GetMethod("WriteSettings", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.AreEqual(0, write.Invoke(frm, New Object() {dev}))
        Assert.AreEqual(wanted, CInt(dev.STEL_TWAFunction.Read))
        GetType(frmDevice).GetField("m_IsModify", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, False)
        frm.Dispose()
    End Sub
End Class
