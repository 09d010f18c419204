Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' Discovery of a cradle plugged in on a USB port and one poll of its docked instrument, against the
''' SDM-2012 stand-in that test.sh starts on /dev/ttyUSB90 (registered in the private registry
''' MONO_REGISTRY_PATH, as Windows registers a plugged-in device).
''' </summary>
<TestFixture>
Public Class CradleTests

    <Test>
    Public Sub APluggedInCradleIsFoundAndItsInstrumentPolled()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim oldSetting As Setting = g_Setting, oldMain As frmMain = g_MainForm
        Try
            g_Setting = New Setting(Path.Combine(dir, "setting.ini"))
            g_Setting.DataLocation = Path.Combine(dir, "SDMLog.mdb")
            g_SysDataLocation = Path.Combine(dir, "SDMSystem.mdb")
            CreateLogDbIfMissing(g_Setting.DataLocation)
            CreateSystemDbIfMissing(g_SysDataLocation)
            g_MainForm = New frmMain()
            File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle90.ctl"), "dock 12TEST01" & vbLf)
            Thread.Sleep(1000)

            Dim getCommPort As MethodInfo = GetType(frmMain).GetMethod("GetCommPort", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.IsTrue(CBool(getCommPort.Invoke(g_MainForm, Nothing)))
            Assert.AreEqual(1, g_Cradles.Count)
            Dim cradle As BaseCradle = g_Cradles(0)
            Try
                Assert.IsInstanceOf(Of CradleGX2012)(cradle)
                Assert.AreEqual("/dev/ttyUSB90", cradle.CommPort)
                Assert.AreEqual("SDM-2012", cradle.Model)

                Dim until As Date = Now.AddSeconds(30)
                While cradle.Device Is Nothing AndAlso Now < until
                    Thread.Sleep(200)
                End While
                Assert.IsNotNull(cradle.Device, "no instrument polled")
                Assert.AreEqual("12TEST01", cradle.Device.SerialNo.Trim())
                Assert.AreEqual("GX-2012", cradle.Device.Model)
            Finally
                g_Cradles.RemoveByPort(cradle.CommPort)
            End Try
        Finally
            g_MainForm = oldMain
            g_Setting = oldSetting
        End Try
    End Sub
End Class
