Partial Class frmSDMConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabSetting As System.Windows.Forms.TabControl
    Friend WithEvents tpgBumpCal As System.Windows.Forms.TabPage
    Friend WithEvents tpgAutomatic As System.Windows.Forms.TabPage
    Friend WithEvents tpgInternal As System.Windows.Forms.TabPage
    Friend WithEvents tpgEtc As System.Windows.Forms.TabPage
    Friend WithEvents lblAutomatic As System.Windows.Forms.Label
    Friend WithEvents lblCycle As System.Windows.Forms.Label
    Friend WithEvents nudCycle As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAutoTime As System.Windows.Forms.Label
    Friend WithEvents dtpAutoTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblWeekly As System.Windows.Forms.Label
    Friend WithEvents dgvWeekly As System.Windows.Forms.DataGridView
    Friend WithEvents lblIP As System.Windows.Forms.Label
    Friend WithEvents lblSubnet As System.Windows.Forms.Label
    Friend WithEvents lblGateway As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tmrSave = New System.Windows.Forms.Timer(Me.components)
        Me.tabSetting = New System.Windows.Forms.TabControl
        Me.tpgBumpCal = New System.Windows.Forms.TabPage
        Me.tpgAutomatic = New System.Windows.Forms.TabPage
        Me.tpgInternal = New System.Windows.Forms.TabPage
        Me.tpgEtc = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkAutoBump = New System.Windows.Forms.CheckBox
        Me.chkFastBump = New System.Windows.Forms.CheckBox
        Me.chkAutoBumpPast = New System.Windows.Forms.CheckBox
        Me.lblBumpGas = New System.Windows.Forms.Label
        Me.lblBumpGas2 = New System.Windows.Forms.Label
        Me.nudBumpGas2 = New System.Windows.Forms.NumericUpDown
        Me.Label34 = New System.Windows.Forms.Label
        Me.lblBumpGas3 = New System.Windows.Forms.Label
        Me.nudBumpGas3 = New System.Windows.Forms.NumericUpDown
        Me.Label37 = New System.Windows.Forms.Label
        Me.pnlCalOpenTime = New System.Windows.Forms.Panel
        Me.chkAutoCalibration = New System.Windows.Forms.CheckBox
        Me.chkAutoCalPast = New System.Windows.Forms.CheckBox
        Me.chkManualCal = New System.Windows.Forms.CheckBox
        Me.lblCalGas = New System.Windows.Forms.Label
        Me.lblCalGas2 = New System.Windows.Forms.Label
        Me.nudCalGas2 = New System.Windows.Forms.NumericUpDown
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblCalGas3 = New System.Windows.Forms.Label
        Me.nudCalGas3 = New System.Windows.Forms.NumericUpDown
        Me.Label25 = New System.Windows.Forms.Label
        Me.chkDuplicate = New System.Windows.Forms.CheckBox
        Me.lblAutomatic = New System.Windows.Forms.Label
        Me.cmbAutomatic = New System.Windows.Forms.ComboBox
        Me.pnlDownloadInterval = New System.Windows.Forms.Panel
        Me.lblCycle = New System.Windows.Forms.Label
        Me.nudCycle = New System.Windows.Forms.NumericUpDown
        Me.lblAutoTime = New System.Windows.Forms.Label
        Me.dtpAutoTime = New System.Windows.Forms.DateTimePicker
        Me.lblWeekly = New System.Windows.Forms.Label
        Me.dgvWeekly = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Enable = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.rdoON = New System.Windows.Forms.RadioButton
        Me.rdoOff = New System.Windows.Forms.RadioButton
        Me.lblIP = New System.Windows.Forms.Label
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.lblSubnet = New System.Windows.Forms.Label
        Me.txtSubnet = New System.Windows.Forms.TextBox
        Me.lblGateway = New System.Windows.Forms.Label
        Me.txtDGateway = New System.Windows.Forms.TextBox
        Me.btnMail = New System.Windows.Forms.Button
        Me.btnNetTime = New System.Windows.Forms.Button
        Me.btnLanTrans = New System.Windows.Forms.Button
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.chkPassword = New System.Windows.Forms.CheckBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.tabSetting.SuspendLayout()
        Me.tpgBumpCal.SuspendLayout()
        Me.tpgAutomatic.SuspendLayout()
        Me.tpgInternal.SuspendLayout()
        Me.tpgEtc.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlCalOpenTime.SuspendLayout()
        Me.pnlDownloadInterval.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        CType(Me.nudBumpGas2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpGas3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalGas2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalGas3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCycle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvWeekly, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrSave
        '
        Me.tmrSave.Interval = 500
        '
        'tabSetting
        '
        Me.tabSetting.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSetting.Controls.Add(Me.tpgBumpCal)
        Me.tabSetting.Controls.Add(Me.tpgAutomatic)
        Me.tabSetting.Controls.Add(Me.tpgInternal)
        Me.tabSetting.Controls.Add(Me.tpgEtc)
        Me.tabSetting.Location = New System.Drawing.Point(8, 8)
        Me.tabSetting.Name = "tabSetting"
        Me.tabSetting.SelectedIndex = 0
        Me.tabSetting.Size = New System.Drawing.Size(544, 384)
        Me.tabSetting.TabIndex = 0
        '
        'tpgBumpCal
        '
        Me.tpgBumpCal.Controls.Add(Me.Panel1)
        Me.tpgBumpCal.Controls.Add(Me.pnlCalOpenTime)
        Me.tpgBumpCal.Controls.Add(Me.chkDuplicate)
        Me.tpgBumpCal.Name = "tpgBumpCal"
        Me.tpgBumpCal.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgBumpCal.TabIndex = 0
        Me.tpgBumpCal.Text = "Bump test / Calibration"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkAutoBump)
        Me.Panel1.Controls.Add(Me.chkFastBump)
        Me.Panel1.Controls.Add(Me.chkAutoBumpPast)
        Me.Panel1.Controls.Add(Me.lblBumpGas)
        Me.Panel1.Controls.Add(Me.lblBumpGas2)
        Me.Panel1.Controls.Add(Me.nudBumpGas2)
        Me.Panel1.Controls.Add(Me.Label34)
        Me.Panel1.Controls.Add(Me.lblBumpGas3)
        Me.Panel1.Controls.Add(Me.nudBumpGas3)
        Me.Panel1.Controls.Add(Me.Label37)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 112)
        Me.Panel1.TabIndex = 0
        '
        'chkAutoBump
        '
        Me.chkAutoBump.AutoSize = True
        Me.chkAutoBump.Location = New System.Drawing.Point(10, 10)
        Me.chkAutoBump.Name = "chkAutoBump"
        Me.chkAutoBump.TabIndex = 0
        Me.chkAutoBump.Text = "Auto bump test"
        '
        'chkFastBump
        '
        Me.chkFastBump.AutoSize = True
        Me.chkFastBump.Location = New System.Drawing.Point(10, 42)
        Me.chkFastBump.Name = "chkFastBump"
        Me.chkFastBump.TabIndex = 1
        Me.chkFastBump.Text = "Fast bump test"
        '
        'chkAutoBumpPast
        '
        Me.chkAutoBumpPast.AutoSize = True
        Me.chkAutoBumpPast.Location = New System.Drawing.Point(10, 74)
        Me.chkAutoBumpPast.Name = "chkAutoBumpPast"
        Me.chkAutoBumpPast.TabIndex = 2
        Me.chkAutoBumpPast.Text = "Bump test when past due"
        '
        'lblBumpGas
        '
        Me.lblBumpGas.AutoSize = True
        Me.lblBumpGas.Location = New System.Drawing.Point(270, 12)
        Me.lblBumpGas.Name = "lblBumpGas"
        Me.lblBumpGas.Text = "Bump gas open time"
        '
        'lblBumpGas2
        '
        Me.lblBumpGas2.AutoSize = True
        Me.lblBumpGas2.Location = New System.Drawing.Point(280, 44)
        Me.lblBumpGas2.Name = "lblBumpGas2"
        Me.lblBumpGas2.Text = "Gas 2"
        '
        'nudBumpGas2
        '
        Me.nudBumpGas2.Location = New System.Drawing.Point(350, 41)
        Me.nudBumpGas2.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudBumpGas2.Name = "nudBumpGas2"
        Me.nudBumpGas2.Size = New System.Drawing.Size(70, 23)
        Me.nudBumpGas2.TabIndex = 3
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(428, 44)
        Me.Label34.Name = "Label34"
        Me.Label34.Text = "sec"
        '
        'lblBumpGas3
        '
        Me.lblBumpGas3.AutoSize = True
        Me.lblBumpGas3.Location = New System.Drawing.Point(280, 76)
        Me.lblBumpGas3.Name = "lblBumpGas3"
        Me.lblBumpGas3.Text = "Gas 3"
        '
        'nudBumpGas3
        '
        Me.nudBumpGas3.Location = New System.Drawing.Point(350, 73)
        Me.nudBumpGas3.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudBumpGas3.Name = "nudBumpGas3"
        Me.nudBumpGas3.Size = New System.Drawing.Size(70, 23)
        Me.nudBumpGas3.TabIndex = 4
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(428, 76)
        Me.Label37.Name = "Label37"
        Me.Label37.Text = "sec"
        '
        'pnlCalOpenTime
        '
        Me.pnlCalOpenTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCalOpenTime.Controls.Add(Me.chkAutoCalibration)
        Me.pnlCalOpenTime.Controls.Add(Me.chkAutoCalPast)
        Me.pnlCalOpenTime.Controls.Add(Me.chkManualCal)
        Me.pnlCalOpenTime.Controls.Add(Me.lblCalGas)
        Me.pnlCalOpenTime.Controls.Add(Me.lblCalGas2)
        Me.pnlCalOpenTime.Controls.Add(Me.nudCalGas2)
        Me.pnlCalOpenTime.Controls.Add(Me.Label24)
        Me.pnlCalOpenTime.Controls.Add(Me.lblCalGas3)
        Me.pnlCalOpenTime.Controls.Add(Me.nudCalGas3)
        Me.pnlCalOpenTime.Controls.Add(Me.Label25)
        Me.pnlCalOpenTime.Location = New System.Drawing.Point(8, 128)
        Me.pnlCalOpenTime.Name = "pnlCalOpenTime"
        Me.pnlCalOpenTime.Size = New System.Drawing.Size(520, 112)
        Me.pnlCalOpenTime.TabIndex = 1
        '
        'chkAutoCalibration
        '
        Me.chkAutoCalibration.AutoSize = True
        Me.chkAutoCalibration.Location = New System.Drawing.Point(10, 10)
        Me.chkAutoCalibration.Name = "chkAutoCalibration"
        Me.chkAutoCalibration.TabIndex = 0
        Me.chkAutoCalibration.Text = "Auto calibration"
        '
        'chkAutoCalPast
        '
        Me.chkAutoCalPast.AutoSize = True
        Me.chkAutoCalPast.Location = New System.Drawing.Point(10, 42)
        Me.chkAutoCalPast.Name = "chkAutoCalPast"
        Me.chkAutoCalPast.TabIndex = 1
        Me.chkAutoCalPast.Text = "Calibrate when past due"
        '
        'chkManualCal
        '
        Me.chkManualCal.AutoSize = True
        Me.chkManualCal.Location = New System.Drawing.Point(10, 74)
        Me.chkManualCal.Name = "chkManualCal"
        Me.chkManualCal.TabIndex = 2
        Me.chkManualCal.Text = "Manual calibration"
        '
        'lblCalGas
        '
        Me.lblCalGas.AutoSize = True
        Me.lblCalGas.Location = New System.Drawing.Point(270, 12)
        Me.lblCalGas.Name = "lblCalGas"
        Me.lblCalGas.Text = "Calibration gas open time"
        '
        'lblCalGas2
        '
        Me.lblCalGas2.AutoSize = True
        Me.lblCalGas2.Location = New System.Drawing.Point(280, 44)
        Me.lblCalGas2.Name = "lblCalGas2"
        Me.lblCalGas2.Text = "Gas 2"
        '
        'nudCalGas2
        '
        Me.nudCalGas2.Location = New System.Drawing.Point(350, 41)
        Me.nudCalGas2.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudCalGas2.Name = "nudCalGas2"
        Me.nudCalGas2.Size = New System.Drawing.Size(70, 23)
        Me.nudCalGas2.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(428, 44)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "sec"
        '
        'lblCalGas3
        '
        Me.lblCalGas3.AutoSize = True
        Me.lblCalGas3.Location = New System.Drawing.Point(280, 76)
        Me.lblCalGas3.Name = "lblCalGas3"
        Me.lblCalGas3.Text = "Gas 3"
        '
        'nudCalGas3
        '
        Me.nudCalGas3.Location = New System.Drawing.Point(350, 73)
        Me.nudCalGas3.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudCalGas3.Name = "nudCalGas3"
        Me.nudCalGas3.Size = New System.Drawing.Size(70, 23)
        Me.nudCalGas3.TabIndex = 4
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(428, 76)
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "sec"
        '
        'chkDuplicate
        '
        Me.chkDuplicate.AutoSize = True
        Me.chkDuplicate.Location = New System.Drawing.Point(10, 252)
        Me.chkDuplicate.Name = "chkDuplicate"
        Me.chkDuplicate.TabIndex = 2
        Me.chkDuplicate.Text = "Duplicate others"
        '
        'tpgAutomatic
        '
        Me.tpgAutomatic.Controls.Add(Me.lblAutomatic)
        Me.tpgAutomatic.Controls.Add(Me.cmbAutomatic)
        Me.tpgAutomatic.Controls.Add(Me.pnlDownloadInterval)
        Me.tpgAutomatic.Name = "tpgAutomatic"
        Me.tpgAutomatic.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgAutomatic.TabIndex = 1
        Me.tpgAutomatic.Text = "Automatic download"
        '
        'lblAutomatic
        '
        Me.lblAutomatic.AutoSize = True
        Me.lblAutomatic.Location = New System.Drawing.Point(10, 14)
        Me.lblAutomatic.Name = "lblAutomatic"
        Me.lblAutomatic.Text = "Automatic download"
        '
        'cmbAutomatic
        '
        Me.cmbAutomatic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAutomatic.Items.AddRange(New Object() {"OFF", "Interval", "Daily", "Weekly"})
        Me.cmbAutomatic.Location = New System.Drawing.Point(200, 10)
        Me.cmbAutomatic.Name = "cmbAutomatic"
        Me.cmbAutomatic.Size = New System.Drawing.Size(160, 24)
        Me.cmbAutomatic.TabIndex = 0
        '
        'pnlDownloadInterval
        '
        Me.pnlDownloadInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDownloadInterval.Controls.Add(Me.lblCycle)
        Me.pnlDownloadInterval.Controls.Add(Me.nudCycle)
        Me.pnlDownloadInterval.Controls.Add(Me.lblAutoTime)
        Me.pnlDownloadInterval.Controls.Add(Me.dtpAutoTime)
        Me.pnlDownloadInterval.Controls.Add(Me.lblWeekly)
        Me.pnlDownloadInterval.Controls.Add(Me.dgvWeekly)
        Me.pnlDownloadInterval.Location = New System.Drawing.Point(8, 44)
        Me.pnlDownloadInterval.Name = "pnlDownloadInterval"
        Me.pnlDownloadInterval.Size = New System.Drawing.Size(520, 300)
        Me.pnlDownloadInterval.TabIndex = 1
        '
        'lblCycle
        '
        Me.lblCycle.AutoSize = True
        Me.lblCycle.Location = New System.Drawing.Point(10, 12)
        Me.lblCycle.Name = "lblCycle"
        Me.lblCycle.Text = "Download cycle"
        '
        'nudCycle
        '
        Me.nudCycle.Location = New System.Drawing.Point(190, 9)
        Me.nudCycle.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.nudCycle.Name = "nudCycle"
        Me.nudCycle.Size = New System.Drawing.Size(70, 23)
        Me.nudCycle.TabIndex = 0
        '
        'lblAutoTime
        '
        Me.lblAutoTime.AutoSize = True
        Me.lblAutoTime.Location = New System.Drawing.Point(10, 46)
        Me.lblAutoTime.Name = "lblAutoTime"
        Me.lblAutoTime.Text = "Download time"
        '
        'dtpAutoTime
        '
        Me.dtpAutoTime.CustomFormat = "HH:mm"
        Me.dtpAutoTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpAutoTime.Location = New System.Drawing.Point(190, 42)
        Me.dtpAutoTime.Name = "dtpAutoTime"
        Me.dtpAutoTime.ShowUpDown = True
        Me.dtpAutoTime.Size = New System.Drawing.Size(90, 23)
        Me.dtpAutoTime.TabIndex = 1
        '
        'lblWeekly
        '
        Me.lblWeekly.AutoSize = True
        Me.lblWeekly.Location = New System.Drawing.Point(10, 80)
        Me.lblWeekly.Name = "lblWeekly"
        Me.lblWeekly.Text = "Days of the week"
        '
        'dgvWeekly
        '
        Me.dgvWeekly.AllowUserToAddRows = False
        Me.dgvWeekly.AllowUserToDeleteRows = False
        Me.dgvWeekly.AllowUserToResizeRows = False
        Me.dgvWeekly.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Enable})
        Me.dgvWeekly.Location = New System.Drawing.Point(190, 76)
        Me.dgvWeekly.Name = "dgvWeekly"
        Me.dgvWeekly.RowHeadersVisible = False
        Me.dgvWeekly.Size = New System.Drawing.Size(230, 210)
        Me.dgvWeekly.TabIndex = 2
        '
        'Column1
        '
        Me.Column1.HeaderText = "Day"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 110
        '
        'Enable
        '
        Me.Enable.HeaderText = "Enable"
        Me.Enable.Items.AddRange(New Object() {"ON", "OFF"})
        Me.Enable.Name = "Enable"
        Me.Enable.Width = 100
        '
        'tpgInternal
        '
        Me.tpgInternal.Controls.Add(Me.GroupBox1)
        Me.tpgInternal.Controls.Add(Me.btnMail)
        Me.tpgInternal.Controls.Add(Me.btnNetTime)
        Me.tpgInternal.Controls.Add(Me.btnLanTrans)
        Me.tpgInternal.Name = "tpgInternal"
        Me.tpgInternal.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgInternal.TabIndex = 2
        Me.tpgInternal.Text = "Network"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label33)
        Me.GroupBox1.Controls.Add(Me.rdoON)
        Me.GroupBox1.Controls.Add(Me.rdoOff)
        Me.GroupBox1.Controls.Add(Me.lblIP)
        Me.GroupBox1.Controls.Add(Me.txtIP)
        Me.GroupBox1.Controls.Add(Me.lblSubnet)
        Me.GroupBox1.Controls.Add(Me.txtSubnet)
        Me.GroupBox1.Controls.Add(Me.lblGateway)
        Me.GroupBox1.Controls.Add(Me.txtDGateway)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(520, 170)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Network"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(14, 30)
        Me.Label33.Name = "Label33"
        Me.Label33.Text = "DHCP"
        '
        'rdoON
        '
        Me.rdoON.Location = New System.Drawing.Point(190, 26)
        Me.rdoON.Name = "rdoON"
        Me.rdoON.Size = New System.Drawing.Size(70, 24)
        Me.rdoON.TabIndex = 0
        Me.rdoON.Text = "ON"
        '
        'rdoOff
        '
        Me.rdoOff.Location = New System.Drawing.Point(270, 26)
        Me.rdoOff.Name = "rdoOff"
        Me.rdoOff.Size = New System.Drawing.Size(70, 24)
        Me.rdoOff.TabIndex = 1
        Me.rdoOff.Text = "OFF"
        '
        'lblIP
        '
        Me.lblIP.AutoSize = True
        Me.lblIP.Location = New System.Drawing.Point(14, 66)
        Me.lblIP.Name = "lblIP"
        Me.lblIP.Text = "IP address"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(190, 62)
        Me.txtIP.MaxLength = 15
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(150, 23)
        Me.txtIP.TabIndex = 2
        '
        'lblSubnet
        '
        Me.lblSubnet.AutoSize = True
        Me.lblSubnet.Location = New System.Drawing.Point(14, 100)
        Me.lblSubnet.Name = "lblSubnet"
        Me.lblSubnet.Text = "Subnet mask"
        '
        'txtSubnet
        '
        Me.txtSubnet.Location = New System.Drawing.Point(190, 96)
        Me.txtSubnet.MaxLength = 15
        Me.txtSubnet.Name = "txtSubnet"
        Me.txtSubnet.Size = New System.Drawing.Size(150, 23)
        Me.txtSubnet.TabIndex = 3
        '
        'lblGateway
        '
        Me.lblGateway.AutoSize = True
        Me.lblGateway.Location = New System.Drawing.Point(14, 134)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Text = "Default gateway"
        '
        'txtDGateway
        '
        Me.txtDGateway.Location = New System.Drawing.Point(190, 130)
        Me.txtDGateway.MaxLength = 15
        Me.txtDGateway.Name = "txtDGateway"
        Me.txtDGateway.Size = New System.Drawing.Size(150, 23)
        Me.txtDGateway.TabIndex = 4
        '
        'btnMail
        '
        Me.btnMail.Location = New System.Drawing.Point(8, 192)
        Me.btnMail.Name = "btnMail"
        Me.btnMail.Size = New System.Drawing.Size(160, 30)
        Me.btnMail.TabIndex = 1
        Me.btnMail.Text = "Mail..."
        '
        'btnNetTime
        '
        Me.btnNetTime.Location = New System.Drawing.Point(188, 192)
        Me.btnNetTime.Name = "btnNetTime"
        Me.btnNetTime.Size = New System.Drawing.Size(160, 30)
        Me.btnNetTime.TabIndex = 2
        Me.btnNetTime.Text = "Network time..."
        '
        'btnLanTrans
        '
        Me.btnLanTrans.Location = New System.Drawing.Point(368, 192)
        Me.btnLanTrans.Name = "btnLanTrans"
        Me.btnLanTrans.Size = New System.Drawing.Size(160, 30)
        Me.btnLanTrans.TabIndex = 3
        Me.btnLanTrans.Text = "LAN transfer..."
        '
        'tpgEtc
        '
        Me.tpgEtc.Controls.Add(Me.GroupBox8)
        Me.tpgEtc.Name = "tpgEtc"
        Me.tpgEtc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgEtc.TabIndex = 3
        Me.tpgEtc.Text = "Password"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chkPassword)
        Me.GroupBox8.Controls.Add(Me.txtPassword)
        Me.GroupBox8.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(520, 70)
        Me.GroupBox8.TabIndex = 0
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Station password"
        '
        'chkPassword
        '
        Me.chkPassword.AutoSize = True
        Me.chkPassword.Location = New System.Drawing.Point(14, 30)
        Me.chkPassword.Name = "chkPassword"
        Me.chkPassword.TabIndex = 0
        Me.chkPassword.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(190, 28)
        Me.txtPassword.MaxLength = 4
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(80, 23)
        Me.txtPassword.TabIndex = 1
        '
        'frmSDMConfig
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(560, 400)
        Me.Controls.Add(Me.tabSetting)
        Me.MaximizeBox = False
        Me.Name = "frmSDMConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SDM-3R settings"
        CType(Me.nudBumpGas2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpGas3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalGas2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalGas3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCycle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvWeekly, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlCalOpenTime.ResumeLayout(False)
        Me.pnlCalOpenTime.PerformLayout()
        Me.pnlDownloadInterval.ResumeLayout(False)
        Me.pnlDownloadInterval.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.tpgBumpCal.ResumeLayout(False)
        Me.tpgBumpCal.PerformLayout()
        Me.tpgAutomatic.ResumeLayout(False)
        Me.tpgAutomatic.PerformLayout()
        Me.tpgInternal.ResumeLayout(False)
        Me.tpgEtc.ResumeLayout(False)
        Me.tabSetting.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
