' Drives the settings form through reflection on its non-public controls, fields and methods. Each
' test gets a fresh temporary directory with new system and log databases and an INI-backed
' Setting; setup saves the globals it replaces and teardown restores them. Saved plays OK answered
' Yes: it checks that a change is pending, runs ApplySetting and rereads the INI, so the
' assertions see what reached the file.
Imports System.IO
Imports System.Reflection
Imports DockingE2

''' <summary>The settings window (issue 13): frmConfig's parameter page saved to the INI file.</summary>
<TestFixture>
Public Class ConfigTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private m_Dir As String
    ''' <summary>
    ''' Globals replaced by setup, restored in teardown so other fixtures keep theirs.
    ''' </summary>
    Private m_OldSetting As Setting, m_OldMain As frmMain, m_OldSys As String, m_OldGuid As String
    Private m_Config As frmConfig

    <SetUp>
    Public Sub OpenTheSettings()
        ' A GUID-named directory keeps runs apart.
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        m_OldSetting = g_Setting : m_OldMain = g_MainForm : m_OldSys = g_SysDataLocation : m_OldGuid = g_CertificateGUID
        g_SysDataLocation = Path.Combine(m_Dir, "SDMSystem.mdb")
        CreateSystemDbIfMissing(g_SysDataLocation)
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        g_MainForm = New frmMain()
        m_Config = New frmConfig()
        m_Config.Show()
        ' Pumps pending window messages so the shown form settles before a test touches it.
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseTheSettings()
        m_Config.Dispose()
        g_MainForm = m_OldMain : g_Setting = m_OldSetting : g_SysDataLocation = m_OldSys : g_CertificateGUID = m_OldGuid
        ' An IOException from the delete is swallowed so a leftover directory does not fail the
        ' test.
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Reads a control by name through the form's non-public property and casts it to T.
    ''' </summary>
    Private Function Ctl(Of T)(ByVal name As String) As T
        Return CType(GetType(frmConfig).GetProperty(name, Flags).GetValue(m_Config), T)
    End Function

    Private Function Modified() As Boolean
        Return CBool(GetType(frmConfig).GetField("m_IsModify", Flags).GetValue(m_Config))
    End Function

    ''' <summary>OK past its question (Yes): the settings written by ApplySetting.</summary>
    Private Function Saved() As Setting
        Assert.IsTrue(Modified(), "OK would close without saving")
        ' ApplySetting must return 0; the Setting built from the same INI path then reflects only
        ' what reached the file.
        Assert.AreEqual(0, GetType(frmConfig).GetMethod("ApplySetting", Flags).Invoke(m_Config, Nothing))
        Return New Setting(g_Setting.IniFileName)
    End Function

    ''' <summary>A calibration valve time goes to its own inlet of the calibration times only.</summary>
    <Test>
    Public Sub AChangedValveTimeIsSavedToTheIni()
        Assert.IsFalse(Modified())
        ' Only the second inlet changes: calibration times become 60, 90, 60 while bump times stay
        ' 30.
        Ctl(Of ComboBox)("cmbCalTime2").SelectedItem = "90"
        Dim s As Setting = Saved()
        Assert.AreEqual(New String() {"60", "90", "60"}, New String() {s.ValveOpenTimeCalibration.GAS1, s.ValveOpenTimeCalibration.GAS2, s.ValveOpenTimeCalibration.GAS3})
        Assert.AreEqual(New String() {"30", "30", "30"}, New String() {s.ValveOpenTimeBumpTest.GAS1, s.ValveOpenTimeBumpTest.GAS2, s.ValveOpenTimeBumpTest.GAS3})
    End Sub

    ''' <summary>The alarm check after a bump test and after a calibration are two settings.</summary>
    <Test>
    Public Sub TheAlarmChecksAfterBumpAndCalibrationAreSavedApart()
        Ctl(Of CheckBox)("chkBump2AlarmCheck").Checked = True
        Dim s As Setting = Saved()
        Assert.IsTrue(s.AlarmCheckAfterBump)
        Assert.IsFalse(s.AlarmCheckAfterCalibration)
    End Sub

    ''' <summary>The certificate number prefix: trimmed on leaving the box, a change is kept for OK, and OK stores it where the start reads it.</summary>
    <Test>
    Public Sub TheCertificatePrefixIsTrimmedAndStored()
        Dim txt As TextBox = Ctl(Of TextBox)("txtCertificateNumberPrefix")
        txt.Text = " KS "
        Assert.IsTrue(Modified())
        ' Leaving the box is simulated by calling OnLostFocus directly, which trims " KS " to
        ' "KS".
        GetType(TextBox).GetMethod("OnLostFocus", Flags).Invoke(txt, New Object() {EventArgs.Empty})
        Assert.AreEqual("KS", txt.Text)
        GetType(frmConfig).GetMethod("changeCertificateGUID", Flags).Invoke(m_Config, Nothing)
        Dim db As New General.OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
        Try
            Assert.AreEqual("KS", db.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_GUID'"))
        Finally
            ' Closed in Finally so a failed assertion still releases the file before teardown
            ' deletes the directory.
            db.Disconnect()
        End Try
    End Sub
End Class
