Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

End Class 'frmLog
