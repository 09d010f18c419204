Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabOption = New System.Windows.Forms.TabControl()
        Me.tpgProperty = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pgdParameter = New System.Windows.Forms.PropertyGrid()
        Me.mnuParameter = New System.Windows.Forms.ContextMenu()
        Me.mniReset = New System.Windows.Forms.MenuItem()
        Me.mniSep1 = New System.Windows.Forms.MenuItem()
        Me.mniDescription = New System.Windows.Forms.MenuItem()
        Me.tpgParameter = New System.Windows.Forms.TabPage()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.chkDispH2 = New System.Windows.Forms.CheckBox()
        Me.btnMail = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkInitOrder = New System.Windows.Forms.CheckBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.nudDownLoadInterval = New System.Windows.Forms.NumericUpDown()
        Me.chkClaerLog = New System.Windows.Forms.CheckBox()
        Me.chkDownLoad = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.nudPoffSuccess = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.nudAutoOffTime = New System.Windows.Forms.NumericUpDown()
        Me.chkChangePara = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.pnlCalOpenTime = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.lblSolenoid2 = New System.Windows.Forms.Label()
        Me.cmbCalTime3 = New System.Windows.Forms.ComboBox()
        Me.cmbCalTime1 = New System.Windows.Forms.ComboBox()
        Me.cmbCalTime2 = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.chkCal2AlarmCheck = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rdoCalAllgas = New System.Windows.Forms.RadioButton()
        Me.rdoCal4gas = New System.Windows.Forms.RadioButton()
        Me.chkEveryTime = New System.Windows.Forms.CheckBox()
        Me.chkAutoCal = New System.Windows.Forms.CheckBox()
        Me.chkManualCal = New System.Windows.Forms.CheckBox()
        Me.pnlCX2 = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.nudAutoCalInterval = New System.Windows.Forms.NumericUpDown()
        Me.nudWaitTime = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkBump2AlarmCheck = New System.Windows.Forms.CheckBox()
        Me.chkCalAfterFailBump = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.rdoBumpAllgas = New System.Windows.Forms.RadioButton()
        Me.rdoBump4gas = New System.Windows.Forms.RadioButton()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.nudThreshold = New System.Windows.Forms.NumericUpDown()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.nudAutoBumpInterval = New System.Windows.Forms.NumericUpDown()
        Me.chkFastBump = New System.Windows.Forms.CheckBox()
        Me.chkAutoBump = New System.Windows.Forms.CheckBox()
        Me.chkManualBump = New System.Windows.Forms.CheckBox()
        Me.pnlBumpOpenTime = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.cmbBumpTime3 = New System.Windows.Forms.ComboBox()
        Me.cmbBumpTime1 = New System.Windows.Forms.ComboBox()
        Me.cmbBumpTime2 = New System.Windows.Forms.ComboBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.nudExpireNotice = New System.Windows.Forms.NumericUpDown()
        Me.chkSetCylinder = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cmbBumpTime = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.tpgDatabase = New System.Windows.Forms.TabPage()
        Me.btnRef = New System.Windows.Forms.Button()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rboCSV = New System.Windows.Forms.RadioButton()
        Me.rboMDB = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.chkRemove = New System.Windows.Forms.CheckBox()
        Me.lvwDevice = New System.Windows.Forms.ListView()
        Me.chdSerialNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdModel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdStationID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdUserID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdLoadDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdMemo = New System.Windows.Forms.ColumnHeader()
        Me.tpgSensor = New System.Windows.Forms.TabPage()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlDefaultAlarmSetting = New System.Windows.Forms.Panel()
        Me.dgdDefaultAlarmSetting = New System.Windows.Forms.DataGrid()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlInitialAlarmRefference = New System.Windows.Forms.Panel()
        Me.dgdAlarmRefference = New System.Windows.Forms.DataGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tpgPassword = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtReNewUserPassword = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtNewUserPassword = New System.Windows.Forms.TextBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtReNewMaintePassword = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtNewMaintePassword = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtReNewPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNewPassword = New System.Windows.Forms.TextBox()
        Me.tpgImage = New System.Windows.Forms.TabPage()
        Me.chkMatchNo = New System.Windows.Forms.CheckBox()
        Me.cmbPrinter = New System.Windows.Forms.ComboBox()
        Me.btnLogoPath = New System.Windows.Forms.Button()
        Me.txtCertificateNumberPrefix = New System.Windows.Forms.TextBox()
        Me.txtLogoPath = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.tmrWait = New System.Windows.Forms.Timer(Me.components)
        Me.tabOption.SuspendLayout()
        Me.tpgProperty.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tpgParameter.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        CType(Me.nudPoffSuccess, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAutoOffTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.pnlCalOpenTime.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlCX2.SuspendLayout()
        CType(Me.nudAutoCalInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWaitTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.nudThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAutoBumpInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBumpOpenTime.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.nudExpireNotice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.tpgDatabase.SuspendLayout()
        Me.tpgSensor.SuspendLayout()
        Me.pnlDefaultAlarmSetting.SuspendLayout()
        CType(Me.dgdDefaultAlarmSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInitialAlarmRefference.SuspendLayout()
        CType(Me.dgdAlarmRefference, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgPassword.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.pnlPassword.SuspendLayout()
        Me.tpgImage.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.ImageKey = General_AppMessage.Setup16cmb
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageKey = General_AppMessage.Setup16cmb
        Me.btnCancel.Name = "btnCancel"
        '
        'tabOption
        '
        resources.ApplyResources(Me.tabOption, "tabOption")
        Me.tabOption.ImageList = New System.Windows.Forms.ImageList()
        Me.tabOption.Controls.Add(Me.tpgProperty)
        Me.tabOption.Controls.Add(Me.tpgParameter)
        Me.tabOption.Controls.Add(Me.tpgDatabase)
        Me.tabOption.Controls.Add(Me.tpgSensor)
        Me.tabOption.Controls.Add(Me.tpgPassword)
        Me.tabOption.Controls.Add(Me.tpgImage)
        Me.tabOption.Name = "tabOption"
        Me.tabOption.SelectedIndex = 0
        '
        'tpgProperty
        '
        resources.ApplyResources(Me.tpgProperty, "tpgProperty")
        Me.tpgProperty.Controls.Add(Me.Panel1)
        Me.tpgProperty.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgProperty.Name = "tpgProperty"
        Me.tpgProperty.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgProperty.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.pgdParameter)
        Me.Panel1.Name = "Panel1"
        '
        'pgdParameter
        '
        resources.ApplyResources(Me.pgdParameter, "pgdParameter")
        Me.pgdParameter.ContextMenu = Me.mnuParameter
        Me.pgdParameter.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.pgdParameter.Name = "pgdParameter"
        Me.pgdParameter.ToolbarVisible = False
        '
        'mnuParameter
        '
        Me.mnuParameter.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniReset, Me.mniSep1, Me.mniDescription})
        resources.ApplyResources(Me.mnuParameter, "mnuParameter")
        '
        'mniReset
        '
        resources.ApplyResources(Me.mniReset, "mniReset")
        Me.mniReset.Index = 0
        '
        'mniSep1
        '
        resources.ApplyResources(Me.mniSep1, "mniSep1")
        Me.mniSep1.Index = 1
        '
        'mniDescription
        '
        resources.ApplyResources(Me.mniDescription, "mniDescription")
        Me.mniDescription.Index = 2
        '
        'tpgParameter
        '
        resources.ApplyResources(Me.tpgParameter, "tpgParameter")
        Me.tpgParameter.Controls.Add(Me.GroupBox11)
        Me.tpgParameter.Controls.Add(Me.btnMail)
        Me.tpgParameter.Controls.Add(Me.GroupBox1)
        Me.tpgParameter.Controls.Add(Me.GroupBox5)
        Me.tpgParameter.Controls.Add(Me.GroupBox4)
        Me.tpgParameter.Controls.Add(Me.GroupBox6)
        Me.tpgParameter.Controls.Add(Me.GroupBox3)
        Me.tpgParameter.Controls.Add(Me.Panel3)
        Me.tpgParameter.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgParameter.Name = "tpgParameter"
        Me.tpgParameter.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgParameter.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        resources.ApplyResources(Me.GroupBox11, "GroupBox11")
        Me.GroupBox11.Controls.Add(Me.chkDispH2)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.TabStop = False
        '
        'chkDispH2
        '
        resources.ApplyResources(Me.chkDispH2, "chkDispH2")
        Me.chkDispH2.ImageKey = General_AppMessage.Setup16cmb
        Me.chkDispH2.Name = "chkDispH2"
        Me.chkDispH2.UseVisualStyleBackColor = True
        '
        'btnMail
        '
        resources.ApplyResources(Me.btnMail, "btnMail")
        Me.btnMail.ImageKey = General_AppMessage.Setup16cmb
        Me.btnMail.Name = "btnMail"
        Me.btnMail.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.chkInitOrder)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkInitOrder
        '
        resources.ApplyResources(Me.chkInitOrder, "chkInitOrder")
        Me.chkInitOrder.ImageKey = General_AppMessage.Setup16cmb
        Me.chkInitOrder.Name = "chkInitOrder"
        '
        'GroupBox5
        '
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.Label12)
        Me.GroupBox5.Controls.Add(Me.nudDownLoadInterval)
        Me.GroupBox5.Controls.Add(Me.chkClaerLog)
        Me.GroupBox5.Controls.Add(Me.chkDownLoad)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.ImageKey = General_AppMessage.Setup16cmb
        Me.Label13.Name = "Label13"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.ImageKey = General_AppMessage.Setup16cmb
        Me.Label12.Name = "Label12"
        '
        'nudDownLoadInterval
        '
        resources.ApplyResources(Me.nudDownLoadInterval, "nudDownLoadInterval")
        Me.nudDownLoadInterval.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudDownLoadInterval.Name = "nudDownLoadInterval"
        '
        'chkClaerLog
        '
        resources.ApplyResources(Me.chkClaerLog, "chkClaerLog")
        Me.chkClaerLog.ImageKey = General_AppMessage.Setup16cmb
        Me.chkClaerLog.Name = "chkClaerLog"
        '
        'chkDownLoad
        '
        resources.ApplyResources(Me.chkDownLoad, "chkDownLoad")
        Me.chkDownLoad.ImageKey = General_AppMessage.Setup16cmb
        Me.chkDownLoad.Name = "chkDownLoad"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.nudPoffSuccess)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.nudAutoOffTime)
        Me.GroupBox4.Controls.Add(Me.chkChangePara)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'nudPoffSuccess
        '
        resources.ApplyResources(Me.nudPoffSuccess, "nudPoffSuccess")
        Me.nudPoffSuccess.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudPoffSuccess.Name = "nudPoffSuccess"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.ImageKey = General_AppMessage.Setup16cmb
        Me.Label14.Name = "Label14"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.ImageKey = General_AppMessage.Setup16cmb
        Me.Label15.Name = "Label15"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.ImageKey = General_AppMessage.Setup16cmb
        Me.Label22.Name = "Label22"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.ImageKey = General_AppMessage.Setup16cmb
        Me.Label23.Name = "Label23"
        '
        'nudAutoOffTime
        '
        resources.ApplyResources(Me.nudAutoOffTime, "nudAutoOffTime")
        Me.nudAutoOffTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudAutoOffTime.Name = "nudAutoOffTime"
        '
        'chkChangePara
        '
        resources.ApplyResources(Me.chkChangePara, "chkChangePara")
        Me.chkChangePara.ImageKey = General_AppMessage.Setup16cmb
        Me.chkChangePara.Name = "chkChangePara"
        '
        'GroupBox6
        '
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.Label20)
        Me.GroupBox6.Controls.Add(Me.GroupBox8)
        Me.GroupBox6.Controls.Add(Me.nudWaitTime)
        Me.GroupBox6.Controls.Add(Me.GroupBox2)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.ImageKey = General_AppMessage.Setup16cmb
        Me.Label21.Name = "Label21"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.ImageKey = General_AppMessage.Setup16cmb
        Me.Label20.Name = "Label20"
        '
        'GroupBox8
        '
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Controls.Add(Me.pnlCalOpenTime)
        Me.GroupBox8.Controls.Add(Me.chkCal2AlarmCheck)
        Me.GroupBox8.Controls.Add(Me.Panel2)
        Me.GroupBox8.Controls.Add(Me.chkEveryTime)
        Me.GroupBox8.Controls.Add(Me.chkAutoCal)
        Me.GroupBox8.Controls.Add(Me.chkManualCal)
        Me.GroupBox8.Controls.Add(Me.pnlCX2)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'pnlCalOpenTime
        '
        resources.ApplyResources(Me.pnlCalOpenTime, "pnlCalOpenTime")
        Me.pnlCalOpenTime.Controls.Add(Me.Label38)
        Me.pnlCalOpenTime.Controls.Add(Me.Label35)
        Me.pnlCalOpenTime.Controls.Add(Me.lblSolenoid2)
        Me.pnlCalOpenTime.Controls.Add(Me.cmbCalTime3)
        Me.pnlCalOpenTime.Controls.Add(Me.cmbCalTime1)
        Me.pnlCalOpenTime.Controls.Add(Me.cmbCalTime2)
        Me.pnlCalOpenTime.Controls.Add(Me.Label34)
        Me.pnlCalOpenTime.Controls.Add(Me.Label37)
        Me.pnlCalOpenTime.Name = "pnlCalOpenTime"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.ImageKey = General_AppMessage.Setup16cmb
        Me.Label38.Name = "Label38"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.ImageKey = General_AppMessage.Setup16cmb
        Me.Label35.Name = "Label35"
        '
        'lblSolenoid2
        '
        resources.ApplyResources(Me.lblSolenoid2, "lblSolenoid2")
        Me.lblSolenoid2.ImageKey = General_AppMessage.Setup16cmb
        Me.lblSolenoid2.Name = "lblSolenoid2"
        '
        'cmbCalTime3
        '
        resources.ApplyResources(Me.cmbCalTime3, "cmbCalTime3")
        Me.cmbCalTime3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalTime3.FormattingEnabled = True
        Me.cmbCalTime3.Name = "cmbCalTime3"
        '
        'cmbCalTime1
        '
        resources.ApplyResources(Me.cmbCalTime1, "cmbCalTime1")
        Me.cmbCalTime1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalTime1.FormattingEnabled = True
        Me.cmbCalTime1.Name = "cmbCalTime1"
        '
        'cmbCalTime2
        '
        resources.ApplyResources(Me.cmbCalTime2, "cmbCalTime2")
        Me.cmbCalTime2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalTime2.FormattingEnabled = True
        Me.cmbCalTime2.Name = "cmbCalTime2"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.ImageKey = General_AppMessage.Setup16cmb
        Me.Label34.Name = "Label34"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.ImageKey = General_AppMessage.Setup16cmb
        Me.Label37.Name = "Label37"
        '
        'chkCal2AlarmCheck
        '
        resources.ApplyResources(Me.chkCal2AlarmCheck, "chkCal2AlarmCheck")
        Me.chkCal2AlarmCheck.ImageKey = General_AppMessage.Setup16cmb
        Me.chkCal2AlarmCheck.Name = "chkCal2AlarmCheck"
        Me.chkCal2AlarmCheck.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Controls.Add(Me.rdoCalAllgas)
        Me.Panel2.Controls.Add(Me.rdoCal4gas)
        Me.Panel2.Name = "Panel2"
        '
        'rdoCalAllgas
        '
        resources.ApplyResources(Me.rdoCalAllgas, "rdoCalAllgas")
        Me.rdoCalAllgas.ImageKey = General_AppMessage.Setup16cmb
        Me.rdoCalAllgas.Name = "rdoCalAllgas"
        Me.rdoCalAllgas.TabStop = True
        Me.rdoCalAllgas.UseVisualStyleBackColor = True
        '
        'rdoCal4gas
        '
        resources.ApplyResources(Me.rdoCal4gas, "rdoCal4gas")
        Me.rdoCal4gas.ImageKey = General_AppMessage.Setup16cmb
        Me.rdoCal4gas.Name = "rdoCal4gas"
        Me.rdoCal4gas.TabStop = True
        Me.rdoCal4gas.UseVisualStyleBackColor = True
        '
        'chkEveryTime
        '
        resources.ApplyResources(Me.chkEveryTime, "chkEveryTime")
        Me.chkEveryTime.ImageKey = General_AppMessage.Setup16cmb
        Me.chkEveryTime.Name = "chkEveryTime"
        '
        'chkAutoCal
        '
        resources.ApplyResources(Me.chkAutoCal, "chkAutoCal")
        Me.chkAutoCal.ImageKey = General_AppMessage.Setup16cmb
        Me.chkAutoCal.Name = "chkAutoCal"
        '
        'chkManualCal
        '
        resources.ApplyResources(Me.chkManualCal, "chkManualCal")
        Me.chkManualCal.ImageKey = General_AppMessage.Setup16cmb
        Me.chkManualCal.Name = "chkManualCal"
        '
        'pnlCX2
        '
        resources.ApplyResources(Me.pnlCX2, "pnlCX2")
        Me.pnlCX2.Controls.Add(Me.Label28)
        Me.pnlCX2.Controls.Add(Me.Label29)
        Me.pnlCX2.Controls.Add(Me.nudAutoCalInterval)
        Me.pnlCX2.Name = "pnlCX2"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.ImageKey = General_AppMessage.Setup16cmb
        Me.Label28.Name = "Label28"
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.ImageKey = General_AppMessage.Setup16cmb
        Me.Label29.Name = "Label29"
        '
        'nudAutoCalInterval
        '
        resources.ApplyResources(Me.nudAutoCalInterval, "nudAutoCalInterval")
        Me.nudAutoCalInterval.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.nudAutoCalInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAutoCalInterval.Name = "nudAutoCalInterval"
        Me.nudAutoCalInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nudWaitTime
        '
        resources.ApplyResources(Me.nudWaitTime, "nudWaitTime")
        Me.nudWaitTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudWaitTime.Name = "nudWaitTime"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.chkBump2AlarmCheck)
        Me.GroupBox2.Controls.Add(Me.chkCalAfterFailBump)
        Me.GroupBox2.Controls.Add(Me.Panel4)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.nudThreshold)
        Me.GroupBox2.Controls.Add(Me.Label36)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.nudAutoBumpInterval)
        Me.GroupBox2.Controls.Add(Me.chkFastBump)
        Me.GroupBox2.Controls.Add(Me.chkAutoBump)
        Me.GroupBox2.Controls.Add(Me.chkManualBump)
        Me.GroupBox2.Controls.Add(Me.pnlBumpOpenTime)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'chkBump2AlarmCheck
        '
        resources.ApplyResources(Me.chkBump2AlarmCheck, "chkBump2AlarmCheck")
        Me.chkBump2AlarmCheck.ImageKey = General_AppMessage.Setup16cmb
        Me.chkBump2AlarmCheck.Name = "chkBump2AlarmCheck"
        Me.chkBump2AlarmCheck.UseVisualStyleBackColor = True
        '
        'chkCalAfterFailBump
        '
        resources.ApplyResources(Me.chkCalAfterFailBump, "chkCalAfterFailBump")
        Me.chkCalAfterFailBump.ImageKey = General_AppMessage.Setup16cmb
        Me.chkCalAfterFailBump.Name = "chkCalAfterFailBump"
        Me.chkCalAfterFailBump.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Controls.Add(Me.rdoBumpAllgas)
        Me.Panel4.Controls.Add(Me.rdoBump4gas)
        Me.Panel4.Name = "Panel4"
        '
        'rdoBumpAllgas
        '
        resources.ApplyResources(Me.rdoBumpAllgas, "rdoBumpAllgas")
        Me.rdoBumpAllgas.ImageKey = General_AppMessage.Setup16cmb
        Me.rdoBumpAllgas.Name = "rdoBumpAllgas"
        Me.rdoBumpAllgas.TabStop = True
        Me.rdoBumpAllgas.UseVisualStyleBackColor = True
        '
        'rdoBump4gas
        '
        resources.ApplyResources(Me.rdoBump4gas, "rdoBump4gas")
        Me.rdoBump4gas.ImageKey = General_AppMessage.Setup16cmb
        Me.rdoBump4gas.Name = "rdoBump4gas"
        Me.rdoBump4gas.TabStop = True
        Me.rdoBump4gas.UseVisualStyleBackColor = True
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.ImageKey = General_AppMessage.Setup16cmb
        Me.Label19.Name = "Label19"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.ImageKey = General_AppMessage.Setup16cmb
        Me.Label18.Name = "Label18"
        '
        'nudThreshold
        '
        resources.ApplyResources(Me.nudThreshold, "nudThreshold")
        Me.nudThreshold.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudThreshold.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudThreshold.Name = "nudThreshold"
        Me.nudThreshold.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.ImageKey = General_AppMessage.Setup16cmb
        Me.Label36.Name = "Label36"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ImageKey = General_AppMessage.Setup16cmb
        Me.Label9.Name = "Label9"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.ImageKey = General_AppMessage.Setup16cmb
        Me.Label11.Name = "Label11"
        '
        'nudAutoBumpInterval
        '
        resources.ApplyResources(Me.nudAutoBumpInterval, "nudAutoBumpInterval")
        Me.nudAutoBumpInterval.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudAutoBumpInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAutoBumpInterval.Name = "nudAutoBumpInterval"
        Me.nudAutoBumpInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkFastBump
        '
        resources.ApplyResources(Me.chkFastBump, "chkFastBump")
        Me.chkFastBump.ImageKey = General_AppMessage.Setup16cmb
        Me.chkFastBump.Name = "chkFastBump"
        '
        'chkAutoBump
        '
        resources.ApplyResources(Me.chkAutoBump, "chkAutoBump")
        Me.chkAutoBump.ImageKey = General_AppMessage.Setup16cmb
        Me.chkAutoBump.Name = "chkAutoBump"
        '
        'chkManualBump
        '
        resources.ApplyResources(Me.chkManualBump, "chkManualBump")
        Me.chkManualBump.ImageKey = General_AppMessage.Setup16cmb
        Me.chkManualBump.Name = "chkManualBump"
        '
        'pnlBumpOpenTime
        '
        resources.ApplyResources(Me.pnlBumpOpenTime, "pnlBumpOpenTime")
        Me.pnlBumpOpenTime.Controls.Add(Me.Label39)
        Me.pnlBumpOpenTime.Controls.Add(Me.Label40)
        Me.pnlBumpOpenTime.Controls.Add(Me.Label41)
        Me.pnlBumpOpenTime.Controls.Add(Me.cmbBumpTime3)
        Me.pnlBumpOpenTime.Controls.Add(Me.cmbBumpTime1)
        Me.pnlBumpOpenTime.Controls.Add(Me.cmbBumpTime2)
        Me.pnlBumpOpenTime.Controls.Add(Me.Label42)
        Me.pnlBumpOpenTime.Controls.Add(Me.Label43)
        Me.pnlBumpOpenTime.Name = "pnlBumpOpenTime"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.ImageKey = General_AppMessage.Setup16cmb
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.ImageKey = General_AppMessage.Setup16cmb
        Me.Label40.Name = "Label40"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.ImageKey = General_AppMessage.Setup16cmb
        Me.Label41.Name = "Label41"
        '
        'cmbBumpTime3
        '
        resources.ApplyResources(Me.cmbBumpTime3, "cmbBumpTime3")
        Me.cmbBumpTime3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBumpTime3.FormattingEnabled = True
        Me.cmbBumpTime3.Name = "cmbBumpTime3"
        '
        'cmbBumpTime1
        '
        resources.ApplyResources(Me.cmbBumpTime1, "cmbBumpTime1")
        Me.cmbBumpTime1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBumpTime1.FormattingEnabled = True
        Me.cmbBumpTime1.Name = "cmbBumpTime1"
        '
        'cmbBumpTime2
        '
        resources.ApplyResources(Me.cmbBumpTime2, "cmbBumpTime2")
        Me.cmbBumpTime2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBumpTime2.FormattingEnabled = True
        Me.cmbBumpTime2.Name = "cmbBumpTime2"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.ImageKey = General_AppMessage.Setup16cmb
        Me.Label42.Name = "Label42"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.ImageKey = General_AppMessage.Setup16cmb
        Me.Label43.Name = "Label43"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.nudExpireNotice)
        Me.GroupBox3.Controls.Add(Me.chkSetCylinder)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.ImageKey = General_AppMessage.Setup16cmb
        Me.Label16.Name = "Label16"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.ImageKey = General_AppMessage.Setup16cmb
        Me.Label17.Name = "Label17"
        '
        'nudExpireNotice
        '
        resources.ApplyResources(Me.nudExpireNotice, "nudExpireNotice")
        Me.nudExpireNotice.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.nudExpireNotice.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudExpireNotice.Name = "nudExpireNotice"
        Me.nudExpireNotice.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkSetCylinder
        '
        resources.ApplyResources(Me.chkSetCylinder, "chkSetCylinder")
        Me.chkSetCylinder.ImageKey = General_AppMessage.Setup16cmb
        Me.chkSetCylinder.Name = "chkSetCylinder"
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Controls.Add(Me.cmbBumpTime)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.Label30)
        Me.Panel3.Name = "Panel3"
        '
        'cmbBumpTime
        '
        resources.ApplyResources(Me.cmbBumpTime, "cmbBumpTime")
        Me.cmbBumpTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBumpTime.FormattingEnabled = True
        Me.cmbBumpTime.Name = "cmbBumpTime"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.ImageKey = General_AppMessage.Setup16cmb
        Me.Label10.Name = "Label10"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.ImageKey = General_AppMessage.Setup16cmb
        Me.Label30.Name = "Label30"
        '
        'tpgDatabase
        '
        resources.ApplyResources(Me.tpgDatabase, "tpgDatabase")
        Me.tpgDatabase.Controls.Add(Me.btnRef)
        Me.tpgDatabase.Controls.Add(Me.txtLocation)
        Me.tpgDatabase.Controls.Add(Me.Label8)
        Me.tpgDatabase.Controls.Add(Me.rboCSV)
        Me.tpgDatabase.Controls.Add(Me.rboMDB)
        Me.tpgDatabase.Controls.Add(Me.Label7)
        Me.tpgDatabase.Controls.Add(Me.Label6)
        Me.tpgDatabase.Controls.Add(Me.Label5)
        Me.tpgDatabase.Controls.Add(Me.btnCreate)
        Me.tpgDatabase.Controls.Add(Me.btnImport)
        Me.tpgDatabase.Controls.Add(Me.btnExport)
        Me.tpgDatabase.Controls.Add(Me.chkRemove)
        Me.tpgDatabase.Controls.Add(Me.lvwDevice)
        Me.tpgDatabase.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgDatabase.Name = "tpgDatabase"
        Me.tpgDatabase.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgDatabase.UseVisualStyleBackColor = True
        '
        'btnRef
        '
        resources.ApplyResources(Me.btnRef, "btnRef")
        Me.btnRef.ImageKey = General_AppMessage.Setup16cmb
        Me.btnRef.Name = "btnRef"
        '
        'txtLocation
        '
        resources.ApplyResources(Me.txtLocation, "txtLocation")
        Me.txtLocation.Name = "txtLocation"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.ImageKey = General_AppMessage.Setup16cmb
        Me.Label8.Name = "Label8"
        '
        'rboCSV
        '
        resources.ApplyResources(Me.rboCSV, "rboCSV")
        Me.rboCSV.ImageKey = General_AppMessage.Setup16cmb
        Me.rboCSV.Name = "rboCSV"
        '
        'rboMDB
        '
        resources.ApplyResources(Me.rboMDB, "rboMDB")
        Me.rboMDB.Checked = True
        Me.rboMDB.ImageKey = General_AppMessage.Setup16cmb
        Me.rboMDB.Name = "rboMDB"
        Me.rboMDB.TabStop = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ImageKey = General_AppMessage.Setup16cmb
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ImageKey = General_AppMessage.Setup16cmb
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ImageKey = General_AppMessage.Setup16cmb
        Me.Label5.Name = "Label5"
        '
        'btnCreate
        '
        resources.ApplyResources(Me.btnCreate, "btnCreate")
        Me.btnCreate.ImageKey = General_AppMessage.Setup16cmb
        Me.btnCreate.Name = "btnCreate"
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.ImageKey = General_AppMessage.Setup16cmb
        Me.btnImport.Name = "btnImport"
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.ImageKey = General_AppMessage.Setup16cmb
        Me.btnExport.Name = "btnExport"
        '
        'chkRemove
        '
        resources.ApplyResources(Me.chkRemove, "chkRemove")
        Me.chkRemove.ImageKey = General_AppMessage.Setup16cmb
        Me.chkRemove.Name = "chkRemove"
        '
        'lvwDevice
        '
        resources.ApplyResources(Me.lvwDevice, "lvwDevice")
        Me.lvwDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdSerialNo, Me.chdModel, Me.chdStationID, Me.chdUserID, Me.chdLoadDate, Me.chdMemo})
        Me.lvwDevice.FullRowSelect = True
        Me.lvwDevice.GridLines = True
        Me.lvwDevice.HideSelection = False
        Me.lvwDevice.Name = "lvwDevice"
        Me.lvwDevice.UseCompatibleStateImageBehavior = False
        Me.lvwDevice.View = System.Windows.Forms.View.Details
        '
        'chdSerialNo
        '
        resources.ApplyResources(Me.chdSerialNo, "chdSerialNo")
        '
        'chdModel
        '
        resources.ApplyResources(Me.chdModel, "chdModel")
        '
        'chdStationID
        '
        resources.ApplyResources(Me.chdStationID, "chdStationID")
        '
        'chdUserID
        '
        resources.ApplyResources(Me.chdUserID, "chdUserID")
        '
        'chdLoadDate
        '
        resources.ApplyResources(Me.chdLoadDate, "chdLoadDate")
        '
        'chdMemo
        '
        resources.ApplyResources(Me.chdMemo, "chdMemo")
        '
        'tpgSensor
        '
        resources.ApplyResources(Me.tpgSensor, "tpgSensor")
        Me.tpgSensor.Controls.Add(Me.Splitter1)
        Me.tpgSensor.Controls.Add(Me.pnlDefaultAlarmSetting)
        Me.tpgSensor.Controls.Add(Me.pnlInitialAlarmRefference)
        Me.tpgSensor.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgSensor.Name = "tpgSensor"
        Me.tpgSensor.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgSensor.UseVisualStyleBackColor = True
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'pnlDefaultAlarmSetting
        '
        resources.ApplyResources(Me.pnlDefaultAlarmSetting, "pnlDefaultAlarmSetting")
        Me.pnlDefaultAlarmSetting.Controls.Add(Me.dgdDefaultAlarmSetting)
        Me.pnlDefaultAlarmSetting.Controls.Add(Me.Label4)
        Me.pnlDefaultAlarmSetting.Name = "pnlDefaultAlarmSetting"
        '
        'dgdDefaultAlarmSetting
        '
        resources.ApplyResources(Me.dgdDefaultAlarmSetting, "dgdDefaultAlarmSetting")
        Me.dgdDefaultAlarmSetting.AllowSorting = False
        Me.dgdDefaultAlarmSetting.CaptionText = General_AppMessage.Setup16cmb
        Me.dgdDefaultAlarmSetting.CaptionVisible = False
        Me.dgdDefaultAlarmSetting.DataMember = General_AppMessage.Setup16cmb
        Me.dgdDefaultAlarmSetting.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgdDefaultAlarmSetting.Name = "dgdDefaultAlarmSetting"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ImageKey = General_AppMessage.Setup16cmb
        Me.Label4.Name = "Label4"
        '
        'pnlInitialAlarmRefference
        '
        resources.ApplyResources(Me.pnlInitialAlarmRefference, "pnlInitialAlarmRefference")
        Me.pnlInitialAlarmRefference.Controls.Add(Me.dgdAlarmRefference)
        Me.pnlInitialAlarmRefference.Controls.Add(Me.Label3)
        Me.pnlInitialAlarmRefference.Name = "pnlInitialAlarmRefference"
        '
        'dgdAlarmRefference
        '
        resources.ApplyResources(Me.dgdAlarmRefference, "dgdAlarmRefference")
        Me.dgdAlarmRefference.AllowSorting = False
        Me.dgdAlarmRefference.CaptionText = General_AppMessage.Setup16cmb
        Me.dgdAlarmRefference.CaptionVisible = False
        Me.dgdAlarmRefference.DataMember = General_AppMessage.Setup16cmb
        Me.dgdAlarmRefference.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgdAlarmRefference.Name = "dgdAlarmRefference"
        Me.dgdAlarmRefference.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ImageKey = General_AppMessage.Setup16cmb
        Me.Label3.Name = "Label3"
        '
        'tpgPassword
        '
        resources.ApplyResources(Me.tpgPassword, "tpgPassword")
        Me.tpgPassword.Controls.Add(Me.GroupBox10)
        Me.tpgPassword.Controls.Add(Me.GroupBox9)
        Me.tpgPassword.Controls.Add(Me.GroupBox7)
        Me.tpgPassword.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgPassword.Name = "tpgPassword"
        Me.tpgPassword.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgPassword.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Controls.Add(Me.Panel6)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'Panel6
        '
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Controls.Add(Me.Label26)
        Me.Panel6.Controls.Add(Me.txtReNewUserPassword)
        Me.Panel6.Controls.Add(Me.Label27)
        Me.Panel6.Controls.Add(Me.txtNewUserPassword)
        Me.Panel6.Name = "Panel6"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.ImageKey = General_AppMessage.Setup16cmb
        Me.Label26.Name = "Label26"
        '
        'txtReNewUserPassword
        '
        resources.ApplyResources(Me.txtReNewUserPassword, "txtReNewUserPassword")
        Me.txtReNewUserPassword.Name = "txtReNewUserPassword"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.ImageKey = General_AppMessage.Setup16cmb
        Me.Label27.Name = "Label27"
        '
        'txtNewUserPassword
        '
        resources.ApplyResources(Me.txtNewUserPassword, "txtNewUserPassword")
        Me.txtNewUserPassword.Name = "txtNewUserPassword"
        '
        'GroupBox9
        '
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Controls.Add(Me.Panel5)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'Panel5
        '
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Controls.Add(Me.Label24)
        Me.Panel5.Controls.Add(Me.txtReNewMaintePassword)
        Me.Panel5.Controls.Add(Me.Label25)
        Me.Panel5.Controls.Add(Me.txtNewMaintePassword)
        Me.Panel5.Name = "Panel5"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.ImageKey = General_AppMessage.Setup16cmb
        Me.Label24.Name = "Label24"
        '
        'txtReNewMaintePassword
        '
        resources.ApplyResources(Me.txtReNewMaintePassword, "txtReNewMaintePassword")
        Me.txtReNewMaintePassword.Name = "txtReNewMaintePassword"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.ImageKey = General_AppMessage.Setup16cmb
        Me.Label25.Name = "Label25"
        '
        'txtNewMaintePassword
        '
        resources.ApplyResources(Me.txtNewMaintePassword, "txtNewMaintePassword")
        Me.txtNewMaintePassword.Name = "txtNewMaintePassword"
        '
        'GroupBox7
        '
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Controls.Add(Me.pnlPassword)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'pnlPassword
        '
        resources.ApplyResources(Me.pnlPassword, "pnlPassword")
        Me.pnlPassword.Controls.Add(Me.Label1)
        Me.pnlPassword.Controls.Add(Me.txtReNewPassword)
        Me.pnlPassword.Controls.Add(Me.Label2)
        Me.pnlPassword.Controls.Add(Me.txtNewPassword)
        Me.pnlPassword.Name = "pnlPassword"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ImageKey = General_AppMessage.Setup16cmb
        Me.Label1.Name = "Label1"
        '
        'txtReNewPassword
        '
        resources.ApplyResources(Me.txtReNewPassword, "txtReNewPassword")
        Me.txtReNewPassword.Name = "txtReNewPassword"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ImageKey = General_AppMessage.Setup16cmb
        Me.Label2.Name = "Label2"
        '
        'txtNewPassword
        '
        resources.ApplyResources(Me.txtNewPassword, "txtNewPassword")
        Me.txtNewPassword.Name = "txtNewPassword"
        '
        'tpgImage
        '
        resources.ApplyResources(Me.tpgImage, "tpgImage")
        Me.tpgImage.Controls.Add(Me.chkMatchNo)
        Me.tpgImage.Controls.Add(Me.cmbPrinter)
        Me.tpgImage.Controls.Add(Me.btnLogoPath)
        Me.tpgImage.Controls.Add(Me.txtCertificateNumberPrefix)
        Me.tpgImage.Controls.Add(Me.txtLogoPath)
        Me.tpgImage.Controls.Add(Me.Label32)
        Me.tpgImage.Controls.Add(Me.Label33)
        Me.tpgImage.Controls.Add(Me.Label31)
        Me.tpgImage.ImageKey = General_AppMessage.Setup16cmb
        Me.tpgImage.Name = "tpgImage"
        Me.tpgImage.ToolTipText = General_AppMessage.Setup16cmb
        Me.tpgImage.UseVisualStyleBackColor = True
        '
        'chkMatchNo
        '
        resources.ApplyResources(Me.chkMatchNo, "chkMatchNo")
        Me.chkMatchNo.ImageKey = General_AppMessage.Setup16cmb
        Me.chkMatchNo.Name = "chkMatchNo"
        Me.chkMatchNo.UseVisualStyleBackColor = True
        '
        'cmbPrinter
        '
        resources.ApplyResources(Me.cmbPrinter, "cmbPrinter")
        Me.cmbPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrinter.FormattingEnabled = True
        Me.cmbPrinter.Name = "cmbPrinter"
        '
        'btnLogoPath
        '
        resources.ApplyResources(Me.btnLogoPath, "btnLogoPath")
        Me.btnLogoPath.ImageKey = General_AppMessage.Setup16cmb
        Me.btnLogoPath.Name = "btnLogoPath"
        '
        'txtCertificateNumberPrefix
        '
        resources.ApplyResources(Me.txtCertificateNumberPrefix, "txtCertificateNumberPrefix")
        Me.txtCertificateNumberPrefix.Name = "txtCertificateNumberPrefix"
        '
        'txtLogoPath
        '
        resources.ApplyResources(Me.txtLogoPath, "txtLogoPath")
        Me.txtLogoPath.Name = "txtLogoPath"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.ImageKey = General_AppMessage.Setup16cmb
        Me.Label32.Name = "Label32"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.ImageKey = General_AppMessage.Setup16cmb
        Me.Label33.Name = "Label33"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.ImageKey = General_AppMessage.Setup16cmb
        Me.Label31.Name = "Label31"
        '
        'tmrWait
        '
        '
        'frmConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tabOption)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "frmConfig"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.tabOption.ResumeLayout(False)
        Me.tpgProperty.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.tpgParameter.ResumeLayout(False)
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.nudPoffSuccess, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAutoOffTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.pnlCalOpenTime.ResumeLayout(False)
        Me.pnlCalOpenTime.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlCX2.ResumeLayout(False)
        Me.pnlCX2.PerformLayout()
        CType(Me.nudAutoCalInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWaitTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.nudThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAutoBumpInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBumpOpenTime.ResumeLayout(False)
        Me.pnlBumpOpenTime.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.nudExpireNotice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.tpgDatabase.ResumeLayout(False)
        Me.tpgDatabase.PerformLayout()
        Me.tpgSensor.ResumeLayout(False)
        Me.pnlDefaultAlarmSetting.ResumeLayout(False)
        CType(Me.dgdDefaultAlarmSetting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInitialAlarmRefference.ResumeLayout(False)
        CType(Me.dgdAlarmRefference, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgPassword.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlPassword.PerformLayout()
        Me.tpgImage.ResumeLayout(False)
        Me.tpgImage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
