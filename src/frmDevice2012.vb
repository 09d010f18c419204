Public Class frmDevice2012
    Inherits frmDevice

    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub
End Class
