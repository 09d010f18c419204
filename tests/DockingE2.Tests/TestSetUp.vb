Imports System.IO

''' <summary>
''' The windows load their images from bmp beside the program (Application.StartupPath & "\bmp\…"),
''' which under the test runner is the runner's folder: the program's bmp folder is copied there
''' once for the run where it is missing, and removed again after the run.
''' </summary>
<SetUpFixture>
Public Class TestSetUp

    Private m_Copied As String

    <OneTimeSetUp>
    Public Sub CopyImages()
        Dim bmp As String = Path.Combine(Application.StartupPath, "bmp")
        If Directory.Exists(bmp) Then Exit Sub
        Directory.CreateDirectory(bmp)
        m_Copied = bmp
        For Each f As String In Directory.GetFiles(Path.Combine(TestContext.CurrentContext.TestDirectory, "bmp"))
            File.Copy(f, Path.Combine(bmp, Path.GetFileName(f)))
        Next
    End Sub

    <OneTimeTearDown>
    Public Sub RemoveImages()
        If m_Copied IsNot Nothing Then Directory.Delete(m_Copied, True)
    End Sub
End Class

''' <summary>Runs stubs/start-cradle.sh ("MODEL N [--tcp]" plugs a cradle stand-in in on /dev/ttyUSBN, "stop N"
''' unplugs it): the repository is above the test assembly, or the directory test.sh runs in.</summary>
Friend Module StandIn
    Friend Sub StartCradle(ByVal args As String)
        Dim dir As New DirectoryInfo(TestContext.CurrentContext.TestDirectory)
        Do Until dir Is Nothing OrElse File.Exists(Path.Combine(dir.FullName, "stubs/start-cradle.sh"))
            dir = dir.Parent
        Loop
        If dir Is Nothing Then dir = New DirectoryInfo(Environment.CurrentDirectory)
        Assume.That(Environment.GetEnvironmentVariable("CRADLESIM_DIR") IsNot Nothing)
        Dim psi As New ProcessStartInfo(Path.Combine(dir.FullName, "stubs/start-cradle.sh"), args) With {.UseShellExecute = False}
        psi.EnvironmentVariables.Remove("LD_PRELOAD")
        Process.Start(psi).WaitForExit()
    End Sub
End Module
