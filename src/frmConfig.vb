' Declares the fields of a Windows Forms form: four private values held between handlers, a
' component container, and the controls it lays out (tab pages, a property grid, data grids, combo
' boxes, spinners, check boxes, radio buttons, a list view and a context menu). Every control is
' declared Friend WithEvents, so code in the same assembly can reach it and methods of the class
' can take its events through Handles clauses. The System.IO.Ports and System.Management imports
' bring serial port and WMI types into scope.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO.Ports
Imports System.Management



Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "フォームローカル 変数定義部"

    ''' <summary>
    ''' A String field that starts as Nothing, not an empty string, so any comparison against it
    ''' must allow for Nothing.
    ''' </summary>
    Private last_txtCertificateNumberPrefix As String

    ''' <summary>
    ''' Stays Nothing until a frmWaiting instance is assigned, so any use must follow that
    ''' assignment.
    ''' </summary>
    Private m_fmWaiting As frmWaiting
    Private m_fileName As String
    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Private m_import As Boolean

#End Region

    ''' <summary>
    ''' This IContainer stays Nothing until something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these are WithEvents fields, assigning a new control to one moves its Handles-clause
    ''' hookups to the new instance, so replacing a control at runtime keeps its handlers attached.
    ''' </summary>
    Friend WithEvents pnlCalOpenTime As System.Windows.Forms.Panel
    Friend WithEvents cmbCalTime3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCalTime1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCalTime2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid2 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    ''' <summary>
    ''' This panel has three combo boxes, as pnlCalOpenTime does, so a change to one set usually
    ''' needs the same change in the other.
    ''' </summary>
    Friend WithEvents pnlBumpOpenTime As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents cmbBumpTime3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBumpTime1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBumpTime2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    ''' <summary>
    ''' DataGrid is the older Windows Forms grid, not DataGridView, and it binds through its
    ''' DataSource and DataMember properties.
    ''' </summary>
    Friend WithEvents dgdDefaultAlarmSetting As System.Windows.Forms.DataGrid
    Friend WithEvents tpgPassword As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtReNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlInitialAlarmRefference As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    ''' <summary>
    ''' A PropertyGrid shows and edits the public properties of whatever object is assigned to its
    ''' SelectedObject.
    ''' </summary>
    Friend WithEvents pgdParameter As System.Windows.Forms.PropertyGrid
    Friend WithEvents pnlDefaultAlarmSetting As System.Windows.Forms.Panel
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents dgdAlarmRefference As System.Windows.Forms.DataGrid
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents chkRemove As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Columns show in the order they are added to the Columns collection, not the order of these
    ''' field declarations.
    ''' </summary>
    Friend WithEvents lvwDevice As System.Windows.Forms.ListView
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLoadDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' Radio buttons in the same container are mutually exclusive, so checking rboMDB clears rboCSV
    ''' and the reverse, as long as both share a parent.
    ''' </summary>
    Friend WithEvents rboMDB As System.Windows.Forms.RadioButton
    Friend WithEvents rboCSV As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' ContextMenu and MenuItem are the older menu classes, not ContextMenuStrip. mniSep1 is
    ''' declared as an ordinary MenuItem.
    ''' </summary>
    Friend WithEvents mnuParameter As System.Windows.Forms.ContextMenu
    Friend WithEvents mniReset As System.Windows.Forms.MenuItem
    Friend WithEvents mniSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mniDescription As System.Windows.Forms.MenuItem
    Friend WithEvents chdMemo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents tpgParameter As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnRef As System.Windows.Forms.Button
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal kept between Minimum and Maximum. Setting a value outside
    ''' that range throws ArgumentOutOfRangeException, and reading it as an integer needs a
    ''' conversion.
    ''' </summary>
    Friend WithEvents nudAutoBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkAutoBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkManualBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoCal As System.Windows.Forms.CheckBox
    Friend WithEvents chkManualCal As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Same Decimal Value rules as nudAutoBumpInterval: keep Minimum and Maximum consistent before
    ''' assigning Value.
    ''' </summary>
    Friend WithEvents nudDownLoadInterval As System.Windows.Forms.NumericUpDown

End Class
