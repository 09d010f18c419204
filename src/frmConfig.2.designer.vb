Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtLogoPath As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents cmbPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtCertificateNumberPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents chkMatchNo As System.Windows.Forms.CheckBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
End Class
