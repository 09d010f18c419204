Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' The automatic process of the main window (frmMain.AutoProcessCheck) against an SDM-3R cradle
''' stand-in with a docked GX-3R, plugged in on /dev/ttyUSB96 with stubs/start-cradle.sh (an
''' SDM-2012 with a GX-2012 on /dev/ttyUSB98).
''' </summary>
<TestFixture>
Public Class AutoProcessTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>
    ''' A docked instrument whose bump test is due is bump-tested on the gases its sensors take,
    ''' with no gas selection saved before (M_STDGAS empty), and frmStatus shows the result.
    ''' </summary>
    <Test>
    Public Sub ADueBumpTestRunsOnDockingWithTheInstrumentsGases()
        RunOnDocking("", Sub() g_Setting.AutoBumpTest = True,
            Sub(result, db)
                Assert.AreEqual(1, CInt(db.SelectSqlScalar("SELECT COUNT(*) FROM BUMP WHERE PROCESS_ERR = 0 AND GAS1JUDGE = 2 AND GAS2JUDGE = 2 AND GAS3JUDGE = 2 AND GAS4JUDGE = 2")), "no bump test of the four gases was stored")
                Assert.AreEqual(Color.LawnGreen, CType(GetType(frmStatus).GetProperty("lblBump", Flags).GetValue(result), Label).BackColor)
            End Sub)
    End Sub

    ''' <summary>
    ''' A due calibration on docking whose CH4 sensor reads 15 of its 50 %LEL gas: the history row
    ''' of the run keeps no after value for it, and frmStatus lists the sensor with the run's date.
    ''' </summary>
    <Test>
    Public Sub AFailedCalibrationOnDockingListsTheFailedSensor()
        RunOnDocking("drift 1 0.3", Sub() g_Setting.AutoCalibration = True,
            Sub(result, db)
                Dim runDate As Object = db.SelectSqlScalar("SELECT CAL_DATE_PC FROM CHISTORY WHERE PROCESS_ERR = 0 AND GAS1AFTER < -101 AND GAS2AFTER >= 0")
                Assert.IsInstanceOf(Of Date)(runDate, "no calibration with a failed CH4 was stored")
                Assert.Greater(CDate(runDate), Now.AddMinutes(-3))
                Dim failed As ListView = CType(GetType(frmStatus).GetProperty("lvwCal", Flags).GetValue(result), ListView)
                Assert.AreEqual(1, failed.Items.Count)
                StringAssert.StartsWith("CH4", failed.Items(0).SubItems(3).Text)
                Assert.AreEqual(CStr(CDate(runDate)), failed.Items(0).SubItems(4).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' A due calibration of a GX-2012 on docking passes (the run's end must not take it for a
    ''' GX-3R) and keeps one history row, read back from the instrument.
    ''' </summary>
    <Test>
    Public Sub ADueCalibrationOfAGX2012OnDockingPassesWithOneHistoryRow()
        RunOnDocking("", Sub() g_Setting.AutoCalibration = True,
            Sub(result, db)
                Assert.AreEqual(1, CInt(db.SelectSqlScalar("SELECT COUNT(*) FROM CHISTORY")))
                Assert.AreEqual(1, CInt(db.SelectSqlScalar("SELECT COUNT(*) FROM CHISTORY WHERE PROCESS_ERR = 0 AND GAS1AFTER = 50 AND GAS4AFTER = 50 AND DATES >= CAL_DATE_PC")))
                Assert.AreEqual(Color.LawnGreen, CType(GetType(frmStatus).GetProperty("lblCal", Flags).GetValue(result), Label).BackColor)
            End Sub, "SDM-2012")
    End Sub

    ''' <summary>
    ''' Plugs in the stand-in (ctl: a control line for it), fresh databases, prepare picks the job;
    ''' runs AutoProcessCheck until frmStatus shows and hands it and the log database to check.
    ''' </summary>
    Private Sub RunOnDocking(ByVal ctl As String, ByVal prepare As Action, ByVal check As Action(Of frmStatus, General.OleDbCon), Optional ByVal model As String = "SDM-3R")
        Dim n As String = If(model = "SDM-3R", "96", "98"), port As String = "/dev/ttyUSB" & n
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        ' the instrument's flash is read into log\ beside the program (AirCal)
        Directory.CreateDirectory(Path.Combine(dir, "log"))
        Dim oldSetting As Setting = g_Setting, oldMain As frmMain = g_MainForm, oldSys As String = g_SysDataLocation, oldStartup As String = StartupDirectory
        StartupDirectory = dir
        Dim cradle As BaseCradle = Nothing, auto As Thread = Nothing, main As frmMain = Nothing
        StartCradle(model & " " & n)
        Try
            g_Setting = New Setting(Path.Combine(dir, "setting.ini"))
            g_Setting.DataLocation = Path.Combine(dir, "SDMLog.mdb")
            g_SysDataLocation = Path.Combine(dir, "SDMSystem.mdb")
            CreateLogDbIfMissing(g_Setting.DataLocation)
            CreateSystemDbIfMissing(g_SysDataLocation)
            ' no bump or calibration stored yet, so both are due on docking
            prepare()
            g_Setting.ValveOpenTimeAirCalibration = 5
            g_Setting.ValveOpenTimePurgeCalibration = 5
            g_Setting.ValveOpenTimeBumpTest.GAS1 = "5"
            g_Setting.ValveOpenTimeCalibration.GAS1 = "5"
            main = New frmMain()
            g_MainForm = main
            Dim handle As IntPtr = main.Handle
            Dim isSDM As MethodInfo = GetType(frmMain).GetMethod("FTDIisSDM", Flags)
            Dim until As Date = Now.AddSeconds(10)
            Do Until model <> "SDM-3R" OrElse CBool(isSDM.Invoke(main, New Object() {port})) OrElse Now > until
            Loop
            Assert.Less(Now, until, "no SDM-3R answered")
            If ctl <> "" Then File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("CRADLESIM_DIR"), "cradle" & n & ".ctl"), ctl & vbLf)
            cradle = If(model = "SDM-3R", CType(New CradleGX3R(port), BaseCradle), New CradleGX2012(port))
            g_Cradles.Add(cradle)

            ' as frmMain's Load starts it
            main.Status = frmMain.EnumStatus.STANDBY
            GetType(frmMain).GetField("m_EnableAutoProcess", Flags).SetValue(main, True)
            auto = New Thread(Sub() GetType(frmMain).GetMethod("AutoProcessCheck", Flags).Invoke(main, Nothing))
            auto.IsBackground = True
            auto.Start()

            ' until the run shows its result (frmStatus, owned by the main window)
            until = Now.AddSeconds(120)
            Do Until main.OwnedForms.Length > 0 OrElse Now > until
                Application.DoEvents()
                Thread.Sleep(5)
            Loop
            Assert.Less(Now, until, "no result shown")
            Dim db As New General.OleDbCon(g_Setting.DataLocation)
            Try
                check(CType(main.OwnedForms(0), frmStatus), db)
            Finally
                db.Disconnect()
            End Try
        Finally
            If auto IsNot Nothing Then auto.Abort()
            If cradle IsNot Nothing Then
                GetType(BaseCradle).GetMethod("AbortPolling", Flags).Invoke(cradle, Nothing)
                g_Cradles.RemoveByPort(cradle.CommPort)
            End If
            StartCradle("stop " & n)
            If main IsNot Nothing Then main.Dispose()
            g_MainForm = oldMain
            g_Setting = oldSetting
            g_SysDataLocation = oldSys
            StartupDirectory = oldStartup
            Try
                Directory.Delete(dir, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub
End Class
