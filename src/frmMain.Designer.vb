<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rdoLargeIcon As System.Windows.Forms.RadioButton
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuLog As System.Windows.Forms.ContextMenu
    Friend WithEvents imlLarge As System.Windows.Forms.ImageList
    Friend WithEvents imlSmall As System.Windows.Forms.ImageList
    Friend WithEvents chdIcon As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDateTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdOxyAlarm As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBeepMode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAlarmPattern As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdIDDisp As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalReminder As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalPastDue As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLunchBreak As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAlarmSilence As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdOverwrite As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDataLogClear As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdContrast As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBacklight As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLanguage As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAutoZero As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSpanFactor As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdPassword As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLBMode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBarHoleTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdConversion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdConfirmBeep As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBattery As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDateFormat As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLoadDate As System.Windows.Forms.ColumnHeader

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.rdoLargeIcon = New System.Windows.Forms.RadioButton()
        Me.rdoDetails = New System.Windows.Forms.RadioButton()
        Me.chkConnectedDevice = New System.Windows.Forms.CheckBox()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClipBoard = New System.Windows.Forms.Button()
        Me.btnConfig = New System.Windows.Forms.Button()
        Me.lvwDevice = New System.Windows.Forms.ListView()
        Me.chdIcon = New System.Windows.Forms.ColumnHeader()
        Me.chdAddress = New System.Windows.Forms.ColumnHeader()
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader()
        Me.chdCOMM = New System.Windows.Forms.ColumnHeader()
        Me.chdModel = New System.Windows.Forms.ColumnHeader()
        Me.chdStatus = New System.Windows.Forms.ColumnHeader()
        Me.chdStationID = New System.Windows.Forms.ColumnHeader()
        Me.chdUserID = New System.Windows.Forms.ColumnHeader()
        Me.chdDateTime = New System.Windows.Forms.ColumnHeader()
        Me.chdNextTestDate = New System.Windows.Forms.ColumnHeader()
        Me.chdNextCalDate = New System.Windows.Forms.ColumnHeader()
        Me.chdOxyAlarm = New System.Windows.Forms.ColumnHeader()
        Me.chdBeepMode = New System.Windows.Forms.ColumnHeader()
        Me.chdAlarmPattern = New System.Windows.Forms.ColumnHeader()
        Me.chdCalInterval = New System.Windows.Forms.ColumnHeader()
        Me.chdSamInterval = New System.Windows.Forms.ColumnHeader()
        Me.chdIDDisp = New System.Windows.Forms.ColumnHeader()
        Me.chdCalReminder = New System.Windows.Forms.ColumnHeader()
        Me.chdCalPastDue = New System.Windows.Forms.ColumnHeader()
        Me.chdLunchBreak = New System.Windows.Forms.ColumnHeader()
        Me.chdAlarmSilence = New System.Windows.Forms.ColumnHeader()
        Me.chdOverwrite = New System.Windows.Forms.ColumnHeader()
        Me.chdDataLogClear = New System.Windows.Forms.ColumnHeader()
        Me.chdContrast = New System.Windows.Forms.ColumnHeader()
        Me.chdBacklight = New System.Windows.Forms.ColumnHeader()
        Me.chdLanguage = New System.Windows.Forms.ColumnHeader()
        Me.chdAutoZero = New System.Windows.Forms.ColumnHeader()
        Me.chdSpanFactor = New System.Windows.Forms.ColumnHeader()
        Me.chdPassword = New System.Windows.Forms.ColumnHeader()
        Me.chdLBMode = New System.Windows.Forms.ColumnHeader()
        Me.chdBarHoleTime = New System.Windows.Forms.ColumnHeader()
        Me.chdConversion = New System.Windows.Forms.ColumnHeader()
        Me.chdConfirmBeep = New System.Windows.Forms.ColumnHeader()
        Me.chdBattery = New System.Windows.Forms.ColumnHeader()
        Me.chdDateFormat = New System.Windows.Forms.ColumnHeader()
        Me.chdLoadDate = New System.Windows.Forms.ColumnHeader()
        Me.mnuMain = New System.Windows.Forms.ContextMenu()
        Me.mniOpen = New System.Windows.Forms.MenuItem()
        Me.mniEdit = New System.Windows.Forms.MenuItem()
        Me.mniSDMOpen = New System.Windows.Forms.MenuItem()
        Me.mniDownload = New System.Windows.Forms.MenuItem()
        Me.mniClearLogs = New System.Windows.Forms.MenuItem()
        Me.mniReload = New System.Windows.Forms.MenuItem()
        Me.mniPowerOff = New System.Windows.Forms.MenuItem()
        Me.imlLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.imlSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.mnuLog = New System.Windows.Forms.ContextMenu()
        Me.mniAutoScroll = New System.Windows.Forms.MenuItem()
        Me.pnlCommand = New System.Windows.Forms.Panel()
        Me.btnCalibration = New System.Windows.Forms.Button()
        Me.btnBump = New System.Windows.Forms.Button()
        Me.btnAlarmCheck = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.sigPort = New DockingE2.Signal()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pnlSolenoidSignal = New System.Windows.Forms.Panel()
        Me.sigSolenoid1 = New DockingE2.Signal()
        Me.sigSolenoid2 = New DockingE2.Signal()
        Me.sigSolenoid3 = New DockingE2.Signal()
        Me.sigSolenoid4 = New DockingE2.Signal()
        Me.pnlCommand.SuspendLayout()
        Me.pnlSolenoidSignal.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoLargeIcon
        '
        Me.rdoLargeIcon.Location = New System.Drawing.Point(12, 10)
        Me.rdoLargeIcon.Name = "rdoLargeIcon"
        Me.rdoLargeIcon.Size = New System.Drawing.Size(100, 24)
        Me.rdoLargeIcon.TabIndex = 0
        Me.rdoLargeIcon.Text = "Large Icons"
        '
        'rdoDetails
        '
        Me.rdoDetails.Location = New System.Drawing.Point(118, 10)
        Me.rdoDetails.Name = "rdoDetails"
        Me.rdoDetails.Size = New System.Drawing.Size(90, 24)
        Me.rdoDetails.TabIndex = 1
        Me.rdoDetails.Text = "Details"
        '
        'chkConnectedDevice
        '
        Me.chkConnectedDevice.Location = New System.Drawing.Point(220, 10)
        Me.chkConnectedDevice.Name = "chkConnectedDevice"
        Me.chkConnectedDevice.Size = New System.Drawing.Size(220, 24)
        Me.chkConnectedDevice.TabIndex = 2
        Me.chkConnectedDevice.Text = "Connected devices only"
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.Location = New System.Drawing.Point(602, 8)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(92, 28)
        Me.btnPrint.TabIndex = 3
        Me.btnPrint.Text = "Print"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(700, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(92, 28)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Save CSV"
        '
        'btnClipBoard
        '
        Me.btnClipBoard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClipBoard.Location = New System.Drawing.Point(798, 8)
        Me.btnClipBoard.Name = "btnClipBoard"
        Me.btnClipBoard.Size = New System.Drawing.Size(92, 28)
        Me.btnClipBoard.TabIndex = 5
        Me.btnClipBoard.Text = "Copy"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.Location = New System.Drawing.Point(896, 8)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(92, 28)
        Me.btnConfig.TabIndex = 6
        Me.btnConfig.Text = "Settings"
        '
        'lvwDevice
        '
        Me.lvwDevice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' 36 columns in the order RefreshDeviceList_ adds the subitems; the record ID follows
        ' them as one more subitem with no column.
        Me.lvwDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdIcon, Me.chdAddress, Me.chdSerialNo, Me.chdCOMM, Me.chdModel, Me.chdStatus, Me.chdStationID, Me.chdUserID, Me.chdDateTime, Me.chdNextTestDate, Me.chdNextCalDate, Me.chdOxyAlarm, Me.chdBeepMode, Me.chdAlarmPattern, Me.chdCalInterval, Me.chdSamInterval, Me.chdIDDisp, Me.chdCalReminder, Me.chdCalPastDue, Me.chdLunchBreak, Me.chdAlarmSilence, Me.chdOverwrite, Me.chdDataLogClear, Me.chdContrast, Me.chdBacklight, Me.chdLanguage, Me.chdAutoZero, Me.chdSpanFactor, Me.chdPassword, Me.chdLBMode, Me.chdBarHoleTime, Me.chdConversion, Me.chdConfirmBeep, Me.chdBattery, Me.chdDateFormat, Me.chdLoadDate})
        Me.lvwDevice.ContextMenu = Me.mnuMain
        Me.lvwDevice.FullRowSelect = True
        Me.lvwDevice.HideSelection = False
        Me.lvwDevice.LargeImageList = Me.imlLarge
        Me.lvwDevice.Location = New System.Drawing.Point(12, 42)
        Me.lvwDevice.Name = "lvwDevice"
        Me.lvwDevice.Size = New System.Drawing.Size(976, 398)
        Me.lvwDevice.SmallImageList = Me.imlSmall
        Me.lvwDevice.TabIndex = 7
        Me.lvwDevice.View = System.Windows.Forms.View.Details
        '
        'chdIcon .. chdLoadDate
        '
        Me.chdIcon.Text = ""
        Me.chdAddress.Text = "Address"
        Me.chdSerialNo.Text = "Serial No."
        Me.chdCOMM.Text = "COM"
        Me.chdModel.Text = "Model"
        Me.chdStatus.Text = "Status"
        Me.chdStationID.Text = "Station ID"
        Me.chdUserID.Text = "User ID"
        Me.chdDateTime.Text = "Date/Time"
        Me.chdNextTestDate.Text = "Next Bump Test"
        Me.chdNextCalDate.Text = "Next Calibration"
        Me.chdOxyAlarm.Text = "O2 Alarm Type"
        Me.chdBeepMode.Text = "Beep Mode"
        Me.chdAlarmPattern.Text = "Alarm Pattern"
        Me.chdCalInterval.Text = "Cal. Interval"
        Me.chdSamInterval.Text = "Sampling Interval"
        Me.chdIDDisp.Text = "ID Display"
        Me.chdCalReminder.Text = "Cal. Reminder"
        Me.chdCalPastDue.Text = "Cal. Past Due"
        Me.chdLunchBreak.Text = "Lunch Break"
        Me.chdAlarmSilence.Text = "Alarm Silence"
        Me.chdOverwrite.Text = "Overwrite"
        Me.chdDataLogClear.Text = "Data Log Clear"
        Me.chdContrast.Text = "Contrast"
        Me.chdBacklight.Text = "Backlight"
        Me.chdLanguage.Text = "Language"
        Me.chdAutoZero.Text = "Auto Zero"
        Me.chdSpanFactor.Text = "Span Factor"
        Me.chdPassword.Text = "Password"
        Me.chdLBMode.Text = "LB Mode"
        Me.chdBarHoleTime.Text = "Bar-hole Time"
        Me.chdConversion.Text = "Conversion"
        Me.chdConfirmBeep.Text = "Confirmation Beep"
        Me.chdBattery.Text = "Battery"
        Me.chdDateFormat.Text = "Date Format"
        Me.chdLoadDate.Text = "Load Date"
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniOpen, Me.mniEdit, Me.mniSDMOpen, Me.mniDownload, Me.mniClearLogs, Me.mniReload, Me.mniPowerOff})
        Me.mniOpen.Index = 0
        Me.mniOpen.Text = "&Open"
        Me.mniEdit.Index = 1
        Me.mniEdit.Text = "&Edit"
        Me.mniSDMOpen.Index = 2
        Me.mniSDMOpen.Text = "Cradle Settings"
        Me.mniDownload.Index = 3
        Me.mniDownload.Text = "&Download Logs"
        Me.mniClearLogs.Index = 4
        Me.mniClearLogs.Text = "&Clear Logs"
        Me.mniReload.Index = 5
        Me.mniReload.Text = "Reload"
        Me.mniPowerOff.Index = 6
        Me.mniPowerOff.Text = "&Power Off"
        '
        'imlLarge, imlSmall: the device pictures are not in the project; blank images stand in
        'for the 51 entries of EnumDeviceImage so the indexes stay valid.
        '
        Me.imlLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlLarge.ImageSize = New System.Drawing.Size(32, 32)
        Me.imlSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlSmall.ImageSize = New System.Drawing.Size(16, 16)
        For i As Integer = 0 To [Enum].GetValues(GetType(EnumDeviceImage)).Length - 1
            Me.imlLarge.Images.Add(New System.Drawing.Bitmap(32, 32))
            Me.imlSmall.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        '
        'lstLog
        '
        Me.lstLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLog.ContextMenu = Me.mnuLog
        Me.lstLog.HorizontalScrollbar = True
        Me.lstLog.IntegralHeight = False
        Me.lstLog.Location = New System.Drawing.Point(12, 448)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(640, 164)
        Me.lstLog.TabIndex = 8
        '
        'mnuLog
        '
        Me.mnuLog.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniAutoScroll})
        Me.mniAutoScroll.Checked = True
        Me.mniAutoScroll.Index = 0
        Me.mniAutoScroll.Text = "Auto Scroll"
        '
        'pnlCommand
        '
        Me.pnlCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCommand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCommand.Controls.Add(Me.btnCancel)
        Me.pnlCommand.Controls.Add(Me.btnCalibration)
        Me.pnlCommand.Controls.Add(Me.btnBump)
        Me.pnlCommand.Controls.Add(Me.btnAlarmCheck)
        Me.pnlCommand.Location = New System.Drawing.Point(660, 448)
        Me.pnlCommand.Name = "pnlCommand"
        Me.pnlCommand.Size = New System.Drawing.Size(328, 115)
        Me.pnlCommand.TabIndex = 9
        '
        'btnCalibration
        '
        Me.btnCalibration.Location = New System.Drawing.Point(8, 8)
        Me.btnCalibration.Name = "btnCalibration"
        Me.btnCalibration.Size = New System.Drawing.Size(150, 44)
        Me.btnCalibration.TabIndex = 0
        Me.btnCalibration.Text = "Calibration"
        '
        'btnBump
        '
        Me.btnBump.Location = New System.Drawing.Point(166, 8)
        Me.btnBump.Name = "btnBump"
        Me.btnBump.Size = New System.Drawing.Size(150, 44)
        Me.btnBump.TabIndex = 1
        Me.btnBump.Text = "Bump Test"
        '
        'btnAlarmCheck
        '
        Me.btnAlarmCheck.Location = New System.Drawing.Point(8, 60)
        Me.btnAlarmCheck.Name = "btnAlarmCheck"
        Me.btnAlarmCheck.Size = New System.Drawing.Size(150, 44)
        Me.btnAlarmCheck.TabIndex = 2
        Me.btnAlarmCheck.Text = "Alarm Check"
        '
        'btnCancel: shown in place of btnCalibration while a process runs
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(150, 44)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Visible = False
        '
        'sigPort
        '
        Me.sigPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.sigPort.Location = New System.Drawing.Point(12, 622)
        Me.sigPort.Name = "sigPort"
        Me.sigPort.Size = New System.Drawing.Size(24, 24)
        Me.sigPort.TabIndex = 10
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Location = New System.Drawing.Point(44, 626)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(500, 20)
        Me.lblStatus.TabIndex = 11
        '
        'pnlSolenoidSignal: the four gas-line lamps, found by name
        '
        Me.pnlSolenoidSignal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid1)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid2)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid3)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid4)
        Me.pnlSolenoidSignal.Location = New System.Drawing.Point(860, 618)
        Me.pnlSolenoidSignal.Name = "pnlSolenoidSignal"
        Me.pnlSolenoidSignal.Size = New System.Drawing.Size(128, 30)
        Me.pnlSolenoidSignal.TabIndex = 12
        '
        'sigSolenoid1 .. sigSolenoid4
        '
        Me.sigSolenoid1.Location = New System.Drawing.Point(2, 3)
        Me.sigSolenoid1.Name = "sigSolenoid1"
        Me.sigSolenoid1.Size = New System.Drawing.Size(24, 24)
        Me.sigSolenoid2.Location = New System.Drawing.Point(34, 3)
        Me.sigSolenoid2.Name = "sigSolenoid2"
        Me.sigSolenoid2.Size = New System.Drawing.Size(24, 24)
        Me.sigSolenoid3.Location = New System.Drawing.Point(66, 3)
        Me.sigSolenoid3.Name = "sigSolenoid3"
        Me.sigSolenoid3.Size = New System.Drawing.Size(24, 24)
        Me.sigSolenoid4.Location = New System.Drawing.Point(98, 3)
        Me.sigSolenoid4.Name = "sigSolenoid4"
        Me.sigSolenoid4.Size = New System.Drawing.Size(24, 24)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 656)
        Me.Controls.Add(Me.rdoLargeIcon)
        Me.Controls.Add(Me.rdoDetails)
        Me.Controls.Add(Me.chkConnectedDevice)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClipBoard)
        Me.Controls.Add(Me.btnConfig)
        Me.Controls.Add(Me.lvwDevice)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.pnlCommand)
        Me.Controls.Add(Me.sigPort)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pnlSolenoidSignal)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DockingE2"
        Me.pnlCommand.ResumeLayout(False)
        Me.pnlSolenoidSignal.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
