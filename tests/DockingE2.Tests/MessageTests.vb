Imports DockingE2

''' <summary>The texts of message boxes, log lines and labels, filled in by StringHandler.FormatMessage.</summary>
<TestFixture>
Public Class MessageTests

    <Test>
    Public Sub AMessageIsFilledWithItsValues()
        Assert.AreEqual("Communication error: COM3", g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), "COM3", "", ""))
        Assert.AreEqual("", g_ClsAppMessage.GetMessage("NoSuchKey"))
    End Sub
End Class
