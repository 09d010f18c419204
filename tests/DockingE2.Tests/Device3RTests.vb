Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' The GX-3R window (frmDevice3R) against an SDM-3R cradle stand-in with a docked GX-3R, which the
''' test plugs in on /dev/ttyUSB95 with stubs/start-cradle.sh (as test.sh does for the other models).
''' </summary>
<TestFixture>
Public Class Device3RTests

    ''' <summary>Edit mode: a changed sampling interval goes to the instrument through the window's write code.</summary>
    <Test>
    Public Sub TheWindowWritesAChangedSettingToTheInstrument()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim oldSetting As Setting = g_Setting, oldMain As frmMain = g_MainForm
        Dim cradle As CradleGX3R = Nothing, frm As frmDevice3R = Nothing
        StartCradle("SDM-3R 95")
        Try
            g_Setting = New Setting(Path.Combine(dir, "setting.ini"))
            g_Setting.DataLocation = Path.Combine(dir, "SDMLog.mdb")
            g_SysDataLocation = Path.Combine(dir, "SDMSystem.mdb")
            CreateLogDbIfMissing(g_Setting.DataLocation)
            CreateSystemDbIfMissing(g_SysDataLocation)
            g_MainForm = New frmMain()
            ' the cradle's thread refreshes the device list through Invoke onto this thread, as onto the UI thread
            Dim handle As IntPtr = g_MainForm.Handle
            ' as frmMain.GetCommPort does on each scan: the FTDI port answers as an SDM-3R, then becomes its cradle
            Dim isSDM As MethodInfo = GetType(frmMain).GetMethod("FTDIisSDM", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim until As Date = Now.AddSeconds(10)
            Do Until CBool(isSDM.Invoke(g_MainForm, New Object() {"/dev/ttyUSB95"})) OrElse Now > until
            Loop
            Assert.Less(Now, until, "no SDM-3R answered")
            cradle = New CradleGX3R("/dev/ttyUSB95")
            g_Cradles.Add(cradle)
            until = Now.AddSeconds(90)
            Do Until (cradle.Device IsNot Nothing AndAlso cradle.Device.Status = BaseDevice.EnumStatus.Standby) OrElse Now > until
                Application.DoEvents()
                Thread.Sleep(200)
            Loop
            Assert.IsNotNull(cradle.Device, "no instrument polled")
            cradle.EnablePolling = False
            For i As Integer = 1 To 100
                Application.DoEvents()
                Thread.Sleep(20)
            Next
            Dim dev As GX3R = cradle.Device
            ' the instrument's settings as a download or reload reads them, stored as the window reads them
            Assert.AreEqual(0, GetType(GX3R).GetMethod("getAllParameter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dev, Nothing))
            Dim db As New General.OleDbCon(g_Setting.DataLocation)
            Try
                Dim insert As MethodInfo = GetType(GX3R).GetMethod("InsertDeviceLog", BindingFlags.NonPublic Or BindingFlags.Instance)
                Assert.AreEqual(0, insert.Invoke(dev, New Object() {1, 95L, db, Now}))
            Finally
                db.Disconnect()
            End Try

            frm = New frmDevice3R(95)
            frm.Show()
            Application.DoEvents()
            frm.ToEditMode()
            Dim nud As NumericUpDown = GetType(frmDevice3R).GetProperty("nudSamInterval", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm, Nothing)
            Assert.AreEqual(dev.IntervalTrendCycle.Read, CInt(nud.Value), "the stored setting is shown")
            Dim wanted As Integer = If(nud.Value = 180, 300, 180)
            nud.Value = wanted
            Dim write As MethodInfo = GetType(frmDevice3R).GetMethod("SettingDeviceAndInsertDeviceLog", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.AreEqual(0, write.Invoke(frm, New Object() {dev}))
            Assert.AreEqual(0, dev.IntervalTrendCycleRead())
            Assert.AreEqual(wanted, dev.IntervalTrendCycle.Read)
        Finally
            If frm IsNot Nothing Then
                GetType(frmDevice3R).GetField("m_IsModify", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, False)
                frm.Dispose()
            End If
            If cradle IsNot Nothing Then
                g_Cradles.RemoveByPort(cradle.CommPort)
            End If
            StartCradle("stop 95")
            g_MainForm = oldMain
            g_Setting = oldSetting
        End Try
    End Sub
End Class
