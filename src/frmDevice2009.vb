Public Class frmDevice2009
    Inherits frmDevice

    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub
End Class
