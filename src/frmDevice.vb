''' <summary>
''' The EAGLE2 instrument window; the other models' windows (frmDevice2012, frmDevice2009,
''' frmDeviceCX2, frmDevice03) derive from it.
''' </summary>
Public Class frmDevice
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtHeaderSerialNo As New System.Windows.Forms.TextBox
    Friend WithEvents btnOK As New System.Windows.Forms.Button

    Protected m_ID As Integer

    Public Sub New(ByVal id As Integer)
        m_ID = id
    End Sub

    Public Overridable Sub ToEditMode()
    End Sub

    Public Overridable Sub ReloadDevice(ByVal id As Integer)
        m_ID = id
    End Sub

    Public Sub CloseByDeviceEject()
        Me.Close()
    End Sub
End Class
