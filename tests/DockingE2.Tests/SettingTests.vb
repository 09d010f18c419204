' Checks the Setting class against a fresh INI file per test. SetUp creates a unique temp path and
' TearDown deletes it, so no test sees another's file. One test writes values and reads them back
' through a new instance; the other checks that a Clone can be edited without touching the
' original.
Imports System.IO
Imports DockingE2

''' <summary>The program's settings: saved to the INI file by frmConfig's OK and read at the next start.</summary>
<TestFixture>
Public Class SettingTests

    Private m_Ini As String

    <SetUp>
    Public Sub CreateIniPath()
        ' The GUID in "N" format is 32 hex digits without hyphens, which makes the file name
        ' unique per test.
        m_Ini = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N") & ".ini")
    End Sub

    <TearDown>
    Public Sub DeleteIni()
        If File.Exists(m_Ini) Then File.Delete(m_Ini)
    End Sub

    <Test>
    Public Sub WrittenSettingsAreReadBackAtTheNextStart()
        Dim s As New Setting(m_Ini)
        s.TimeOutA = 4.5F
        s.SendTo = "service@example.com"
        s.ValveOpenTimeBumpTest.GAS2 = "45"
        ' WriteSetting is expected to return 0 when the write succeeds.
        Assert.AreEqual(0, s.WriteSetting())

        Dim again As New Setting(m_Ini)
        Assert.AreEqual(4.5F, again.TimeOutA)
        Assert.AreEqual("service@example.com", again.SendTo)
        Assert.AreEqual("45", again.ValveOpenTimeBumpTest.GAS2)
        ' A freshly read Setting must not report itself as modified.
        Assert.IsFalse(again.IsModify)
    End Sub

    <Test>
    Public Sub EditingTheCopyLeavesTheRunningSettingsAlone()
        Dim running As New Setting(m_Ini)
        Dim changes As Integer = 0
        ' This counts ValueChanged events on the original; edits made to the clone must raise
        ' none.
        AddHandler running.ValueChanged, Sub() changes += 1
        Dim copy As Setting = running.Clone()
        ' Adding 3 guarantees a different value whatever MaxRetry currently holds.
        copy.MaxRetry = running.MaxRetry + 3
        copy.ValveOpenTimeBumpTest.GAS1 = "60"
        Assert.AreEqual(0, changes)
        Assert.AreNotEqual(copy.MaxRetry, running.MaxRetry)
        Assert.AreNotEqual("60", running.ValveOpenTimeBumpTest.GAS1)
    End Sub
End Class
