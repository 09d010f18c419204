Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2

''' <summary>
''' The main window's manual alarm check, calibration and bump test, and the cradle settings window,
''' started from frmMain's own handlers on the selected docked GX-3R of an SDM-3R cradle stand-in
''' that the fixture plugs in on /dev/ttyUSB99. Every dialog that comes up (confirmation, gas
''' selection, gas groups) is answered with its OK or Yes button, as a user would.
''' </summary>
<TestFixture>
Public Class ManualJobTests

    Private Const Port As String = "/dev/ttyUSB99"
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private m_Dir As String
    Private m_OldSetting As Setting, m_OldMain As frmMain, m_OldSys As String, m_OldStartup As String
    Private m_Main As frmMain, m_Cradle As CradleGX3R, m_Serial As String

    <OneTimeSetUp>
    Public Sub DockTheInstrument()
        Assume.That(Environment.GetEnvironmentVariable("CRADLESIM_DIR") IsNot Nothing)
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        ' the instrument's flash is read into log\ beside the program (AirCal)
        Directory.CreateDirectory(Path.Combine(m_Dir, "log"))
        m_OldSetting = g_Setting : m_OldMain = g_MainForm : m_OldSys = g_SysDataLocation : m_OldStartup = StartupDirectory
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        g_SysDataLocation = Path.Combine(m_Dir, "SDMSystem.mdb")
        StartupDirectory = m_Dir
        CreateLogDbIfMissing(g_Setting.DataLocation)
        CreateSystemDbIfMissing(g_SysDataLocation)
        g_Setting.ValveOpenTimeAirCalibration = 5
        g_Setting.ValveOpenTimePurgeCalibration = 5
        g_Setting.ValveOpenTimeBumpTest.GAS1 = "5"
        g_Setting.ValveOpenTimeCalibration.GAS1 = "5"
        StartCradle("SDM-3R 99")
        m_Main = New frmMain()
        g_MainForm = m_Main
        Dim handle As IntPtr = m_Main.Handle
        ' the list's selection counts once the list has its window
        handle = CType(GetType(frmMain).GetProperty("lvwDevice", Flags).GetValue(m_Main, Nothing), ListView).Handle
        ' as frmMain.GetCommPort does: the FTDI port answers as an SDM-3R, then becomes its cradle
        Dim isSDM As MethodInfo = GetType(frmMain).GetMethod("FTDIisSDM", Flags)
        Dim until As Date = Now.AddSeconds(10)
        Do Until CBool(isSDM.Invoke(m_Main, New Object() {Port})) OrElse Now > until
        Loop
        m_Cradle = New CradleGX3R(Port)
        g_Cradles.Add(m_Cradle)
        m_Main.Status = frmMain.EnumStatus.STANDBY
        Assert.IsTrue(WaitFor(Function() m_Cradle.Device IsNot Nothing AndAlso m_Cradle.Device.Status = BaseDevice.EnumStatus.Standby, 90), "no instrument polled")
        m_Serial = m_Cradle.Device.SerialNo
        Assert.IsTrue(WaitFor(Function() Row() IsNot Nothing, 10), "the instrument is not in the list")
    End Sub

    <OneTimeTearDown>
    Public Sub UnplugTheCradle()
        If m_Cradle IsNot Nothing Then
            GetType(BaseCradle).GetMethod("AbortPolling", Flags).Invoke(m_Cradle, Nothing)
            g_Cradles.RemoveByPort(Port)
        End If
        StartCradle("stop 99")
        If m_Main IsNot Nothing Then m_Main.Dispose()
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
            Application.DoEvents()
            Thread.Sleep(2)
        Loop
        Return True
    End Function

    ''' <summary>The instrument's row in the main window's device list.</summary>
    Private Function Row() As ListViewItem
        Dim list As ListView = GetType(frmMain).GetProperty("lvwDevice", Flags).GetValue(m_Main, Nothing)
        For Each lvi As ListViewItem In list.Items
            If lvi.SubItems(2).Text.Trim() = m_Serial.Trim() Then Return lvi
        Next
        Return Nothing
    End Function

    ''' <summary>A timer on this thread that presses OK (or Yes) on each dialog that comes up; it names the dialogs it answered.</summary>
    Private Shared Function Answering(ByVal answered As List(Of String)) As Windows.Forms.Timer
        Dim timer As New Windows.Forms.Timer With {.Interval = 300}
        Dim pressing As Boolean = False
        AddHandler timer.Tick, Sub()
                                   ' the dialog on top: the last one opened that is still up
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Modal AndAlso o.Visible)
                                   If f Is Nothing OrElse pressing Then Exit Sub
                                   For Each b As Button In AllButtons(f)
                                       Dim text As String = b.Text.Replace("&", "").Trim()
                                       If b.Name = "btnOK" OrElse text = "OK" OrElse text = "Yes" Then
                                           answered.Add(f.GetType().Name)
                                           ' pressed from the message loop, so that the timer ticks on in a dialog the press opens
                                           pressing = True
                                           f.BeginInvoke(Sub()
                                                             pressing = False
                                                             b.PerformClick()
                                                         End Sub)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Iterator Function AllButtons(ByVal parent As Control) As IEnumerable(Of Button)
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Visible AndAlso c.Enabled Then Yield CType(c, Button)
            For Each b As Button In AllButtons(c)
                Yield b
            Next
        Next
    End Function

    ''' <summary>
    ''' Selects the instrument, presses the main window's button, answers its dialogs and waits
    ''' until the run has ended; returns the result window it shows.
    ''' </summary>
    Private Function Run(ByVal button As String, ByVal dialogs As String()) As frmStatus
        For Each f As Form In m_Main.OwnedForms
            If TypeOf f Is frmStatus Then f.Dispose()
        Next
        Row().Selected = True
        Dim answered As New List(Of String)
        Dim timer As Windows.Forms.Timer = Answering(answered)
        Try
            GetType(frmMain).GetMethod(button & "_Click", Flags).Invoke(m_Main, New Object() {Nothing, EventArgs.Empty})
            For Each d As String In dialogs
                CollectionAssert.Contains(answered, d, "not asked")
            Next
            Dim job As Thread = GetType(frmMain).GetField("m_CommandThread", Flags).GetValue(m_Main)
            Assert.IsNotNull(job, "the job was not started")
            Assert.IsTrue(WaitFor(Function() Not job.IsAlive, 100), "the job did not finish")
        Finally
            timer.Dispose()
            GetType(frmMain).GetField("m_CommandThread", Flags).SetValue(m_Main, Nothing)
        End Try
        Dim result As frmStatus = m_Main.OwnedForms.OfType(Of frmStatus)().FirstOrDefault()
        Assert.IsNotNull(result, "no result shown")
        Assert.IsTrue(WaitFor(Function() m_Cradle.EnablePolling, 10), "polling not resumed")
        Return result
    End Function

    Private Shared Function Scalar(ByVal sql As String) As Object
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Return db.SelectSqlScalar(sql)
        Finally
            db.Disconnect()
        End Try
    End Function

    Private Shared Function Verdict(ByVal result As frmStatus, ByVal label As String) As Color
        Return CType(GetType(frmStatus).GetProperty(label, Flags).GetValue(result), Label).BackColor
    End Function

    ''' <summary>Alarm check: the confirmation is answered OK, LED and buzzer pass, and frmStatus says so.</summary>
    <Test, Order(1)>
    Public Sub ManualAlarmCheckStoresAPassedCheck()
        Dim result As frmStatus = Run("btnAlarmCheck", {"MessageBoxForm"})
        Assert.AreEqual(1, CInt(Scalar("SELECT COUNT(*) FROM ALARM_CHECK WHERE LIGHT = 1 AND BUZZER = 1")), "no passed alarm check stored")
        Assert.AreEqual(Color.LawnGreen, Verdict(result, "lblAlarm"))
    End Sub

    ''' <summary>Calibration on the gases selected in both gas dialogs: every sensor reaches its gas and frmStatus passes it.</summary>
    <Test, Order(2)>
    Public Sub ManualCalibrationStoresAPassedCalibration()
        Dim result As frmStatus = Run("btnCalibration", {"frmGas1Select", "frmGasGroup"})
        Assert.AreEqual(1, CInt(Scalar("SELECT COUNT(*) FROM CHISTORY WHERE PROCESS_ERR = 0 AND GAS1AFTER = 50 AND GAS1JUDGE = 2 AND GAS2JUDGE = 2 AND GAS3JUDGE = 2 AND GAS4JUDGE = 2")), "no passed calibration of the four gases stored")
        Assert.AreEqual(Color.LawnGreen, Verdict(result, "lblCal"))
    End Sub

    ''' <summary>Bump test on the gases selected in both gas dialogs: the four gases pass and frmStatus says so.</summary>
    <Test, Order(3)>
    Public Sub ManualBumpStoresAPassedBumpTest()
        Dim result As frmStatus = Run("btnBump", {"frmGas1Select", "frmGasGroup"})
        Assert.AreEqual(1, CInt(Scalar("SELECT COUNT(*) FROM BUMP WHERE PROCESS_ERR = 0 AND GAS1JUDGE = 2 AND GAS2JUDGE = 2 AND GAS3JUDGE = 2 AND GAS4JUDGE = 2")), "no bump test of the four gases stored")
        Assert.AreEqual(Color.LawnGreen, Verdict(result, "lblBump"))
    End Sub

    ''' <summary>The cradle settings window: auto bump switched and the window closed with Yes (save) reaches the cradle.</summary>
    <Test, Order(4)>
    Public Sub CradleSettingsSavedReachTheCradle()
        Row().Selected = True
        GetType(frmMain).GetMethod("mniSDMOpen_Click", Flags).Invoke(m_Main, New Object() {Nothing, EventArgs.Empty})
        Dim config As frmSDMConfig = m_Main.OwnedForms.OfType(Of frmSDMConfig)().Single()
        Dim check As CheckBox = GetType(frmSDMConfig).GetProperty("chkAutoBump", Flags).GetValue(config)
        Dim wanted As Integer = If(check.Checked, 0, 1)
        check.Checked = Not check.Checked
        Dim answered As New List(Of String)
        Dim timer As Windows.Forms.Timer = Answering(answered)
        Try
            config.Close()
            Assert.IsTrue(WaitFor(Function() config.IsDisposed, 20), "the window did not save and close")
        Finally
            timer.Dispose()
        End Try
        CollectionAssert.Contains(answered, "MessageBoxForm", "saving was not asked")
        ' read back from the cradle, with its polling held as the window holds it
        m_Cradle.EnablePolling = False
        Try
            Thread.Sleep(500)
            m_Cradle.AutoBump = -1
            Assert.AreEqual(0, GetType(CradleGX3R).GetMethod("BumpSettingRead", Flags).Invoke(m_Cradle, Nothing))
        Finally
            m_Cradle.EnablePolling = True
        End Try
        Assert.AreEqual(wanted, m_Cradle.AutoBump)
    End Sub
End Class
