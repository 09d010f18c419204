<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkSendMail = New System.Windows.Forms.CheckBox
        Me.pnlSetting = New System.Windows.Forms.Panel
        Me.lblServerIP = New System.Windows.Forms.Label
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.lblDomain = New System.Windows.Forms.Label
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.lblFrom = New System.Windows.Forms.Label
        Me.txtFrom = New System.Windows.Forms.TextBox
        Me.lblTo = New System.Windows.Forms.Label
        Me.txtTo = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoPlus = New System.Windows.Forms.RadioButton
        Me.rdoMinus = New System.Windows.Forms.RadioButton
        Me.nudHour = New System.Windows.Forms.NumericUpDown
        Me.lblColon = New System.Windows.Forms.Label
        Me.nudMin = New System.Windows.Forms.NumericUpDown
        Me.chkOnlyFail = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlSetting.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudHour, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkSendMail
        '
        Me.chkSendMail.Location = New System.Drawing.Point(12, 12)
        Me.chkSendMail.Size = New System.Drawing.Size(300, 20)
        Me.chkSendMail.Name = "chkSendMail"
        Me.chkSendMail.Text = "Send the results by e-mail"
        '
        'pnlSetting
        '
        Me.pnlSetting.Controls.Add(Me.lblServerIP)
        Me.pnlSetting.Controls.Add(Me.txtIP)
        Me.pnlSetting.Controls.Add(Me.lblDomain)
        Me.pnlSetting.Controls.Add(Me.txtDomain)
        Me.pnlSetting.Controls.Add(Me.lblFrom)
        Me.pnlSetting.Controls.Add(Me.txtFrom)
        Me.pnlSetting.Controls.Add(Me.lblTo)
        Me.pnlSetting.Controls.Add(Me.txtTo)
        Me.pnlSetting.Controls.Add(Me.GroupBox1)
        Me.pnlSetting.Controls.Add(Me.chkOnlyFail)
        Me.pnlSetting.Location = New System.Drawing.Point(12, 38)
        Me.pnlSetting.Size = New System.Drawing.Size(360, 236)
        Me.pnlSetting.Name = "pnlSetting"
        '
        Me.lblServerIP.Location = New System.Drawing.Point(0, 6)
        Me.lblServerIP.Size = New System.Drawing.Size(110, 20)
        Me.lblServerIP.Text = "Mail server IP"
        Me.txtIP.Location = New System.Drawing.Point(116, 3)
        Me.txtIP.Size = New System.Drawing.Size(236, 20)
        Me.txtIP.Name = "txtIP"
        Me.lblDomain.Location = New System.Drawing.Point(0, 36)
        Me.lblDomain.Size = New System.Drawing.Size(110, 20)
        Me.lblDomain.Text = "Domain"
        Me.txtDomain.Location = New System.Drawing.Point(116, 33)
        Me.txtDomain.Size = New System.Drawing.Size(236, 20)
        Me.txtDomain.Name = "txtDomain"
        Me.lblFrom.Location = New System.Drawing.Point(0, 66)
        Me.lblFrom.Size = New System.Drawing.Size(110, 20)
        Me.lblFrom.Text = "From"
        Me.txtFrom.Location = New System.Drawing.Point(116, 63)
        Me.txtFrom.Size = New System.Drawing.Size(236, 20)
        Me.txtFrom.Name = "txtFrom"
        Me.lblTo.Location = New System.Drawing.Point(0, 96)
        Me.lblTo.Size = New System.Drawing.Size(110, 20)
        Me.lblTo.Text = "To"
        Me.txtTo.Location = New System.Drawing.Point(116, 93)
        Me.txtTo.Size = New System.Drawing.Size(236, 20)
        Me.txtTo.Name = "txtTo"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoPlus)
        Me.GroupBox1.Controls.Add(Me.rdoMinus)
        Me.GroupBox1.Controls.Add(Me.nudHour)
        Me.GroupBox1.Controls.Add(Me.lblColon)
        Me.GroupBox1.Controls.Add(Me.nudMin)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 124)
        Me.GroupBox1.Size = New System.Drawing.Size(352, 52)
        Me.GroupBox1.Text = "Time zone (UTC offset)"
        Me.rdoPlus.Location = New System.Drawing.Point(10, 20)
        Me.rdoPlus.Size = New System.Drawing.Size(40, 20)
        Me.rdoPlus.Text = "+"
        Me.rdoPlus.Name = "rdoPlus"
        Me.rdoMinus.Location = New System.Drawing.Point(56, 20)
        Me.rdoMinus.Size = New System.Drawing.Size(40, 20)
        Me.rdoMinus.Text = "-"
        Me.rdoMinus.Name = "rdoMinus"
        Me.nudHour.Location = New System.Drawing.Point(110, 20)
        Me.nudHour.Size = New System.Drawing.Size(50, 20)
        Me.nudHour.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.nudHour.Name = "nudHour"
        Me.lblColon.Location = New System.Drawing.Point(164, 22)
        Me.lblColon.Size = New System.Drawing.Size(10, 20)
        Me.lblColon.Text = ":"
        Me.nudMin.Location = New System.Drawing.Point(178, 20)
        Me.nudMin.Size = New System.Drawing.Size(50, 20)
        Me.nudMin.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.nudMin.Name = "nudMin"
        '
        Me.chkOnlyFail.Location = New System.Drawing.Point(0, 186)
        Me.chkOnlyFail.Size = New System.Drawing.Size(352, 20)
        Me.chkOnlyFail.Text = "Send only failed results"
        Me.chkOnlyFail.Name = "chkOnlyFail"
        '
        Me.btnOK.Location = New System.Drawing.Point(216, 284)
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.Text = "OK"
        Me.btnOK.Name = "btnOK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(297, 284)
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Name = "btnCancel"
        '
        'frmMail
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 321)
        Me.Controls.Add(Me.chkSendMail)
        Me.Controls.Add(Me.pnlSetting)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "E-mail"
        Me.pnlSetting.ResumeLayout(False)
        Me.pnlSetting.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.nudHour, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkSendMail As System.Windows.Forms.CheckBox
    Friend WithEvents pnlSetting As System.Windows.Forms.Panel
    Friend WithEvents lblServerIP As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoPlus As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMinus As System.Windows.Forms.RadioButton
    Friend WithEvents nudHour As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblColon As System.Windows.Forms.Label
    Friend WithEvents nudMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkOnlyFail As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
