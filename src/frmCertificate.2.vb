' Exposes CalDate as a read-write Date property on the form, held in m_CalDate.
Imports System.Drawing.Printing

Partial Public Class frmCertificate
    Inherits System.Windows.Forms.Form

    Public Property CalDate() As Date
        Get
            Return m_CalDate
        End Get
        Set(ByVal value As Date)
            ' Any Date is stored as given, with no range check.
            m_CalDate = value
        End Set
    End Property
End Class
