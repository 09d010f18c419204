Option Strict Off
Option Explicit On 

Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form
End Class
