Partial Public Class frmLog

    ''' <summary> Where the window was opened from: the main window, a device window or a result list. </summary>
    Public Enum enumWhereFrom
        MAIN
        DEVICE
        RESULT
    End Enum

    Public Property whereFrom() As enumWhereFrom
        Get
            Return m_whereFrom
        End Get
        Set(ByVal value As enumWhereFrom)
            m_whereFrom = value
        End Set
    End Property

    Public Property SerialNo() As String
        Get
            Return m_SerialNo
        End Get
        Set(ByVal value As String)
            m_SerialNo = value
        End Set
    End Property

End Class
