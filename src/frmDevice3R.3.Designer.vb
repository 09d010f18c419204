Partial Class frmDevice3R
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkRCM As System.Windows.Forms.CheckBox
    Friend WithEvents chkKC As System.Windows.Forms.CheckBox
    Friend WithEvents txtRadio5 As System.Windows.Forms.TextBox
    Friend WithEvents chkAsAlarmDefault As System.Windows.Forms.CheckBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView
End Class
