' Declares the instance state and the event-bound controls of a Windows Forms dialog built as a
' partial class. Private fields hold the record being edited, grid cell positions, values kept
' from before an edit, and read flags, while the Friend WithEvents fields expose its tab pages,
' panels, grids, inputs and buttons. Because the class is partial, every field here is shared with
' all other declarations of frmDevice3R in the same assembly, and WithEvents lets their handlers
' be bound with Handles clauses. Option Strict On forbids late binding and implicit narrowing, so
' Object and Decimal values stored here need explicit conversion.
Option Explicit On
Option Strict On

Imports System
Imports System.Data.OleDb
'20140314
Imports System.Management

Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts as Nothing; VB's = operator treats Nothing as an empty string, but calling a String
    ''' method on it before assignment throws NullReferenceException.
    ''' </summary>
    Private m_LangFlag As String

    ''' <summary>
    ''' Defaults to 0 until assigned, so an unset value cannot be told apart from a record whose UID
    ''' is 0.
    ''' </summary>
    Private m_ID As Integer                         ' 編集するレコードの管理番号 (ARecordManager.DefTableDev UID)

    Private m_OrgMemo As String

    ''' <summary>
    ''' Defaults to 0, which is also the first valid index of any list, so it carries no "not
    ''' chosen" meaning on its own.
    ''' </summary>
    Private m_HcIndex As Integer

    Private m_GasTsv As String

    ''' <summary>
    ''' Nothing until a frmWaiting instance is created and assigned; code that closes or disposes it
    ''' must check for Nothing first.
    ''' </summary>
    Private m_fmWaiting As frmWaiting               ' Waitingフォームのインスタンス(20100813)

    Private m_dgdRow As Integer
    ''' <summary>
    ''' Typed as Object, so under Option Strict it must be converted with CStr or CType before being
    ''' compared with a cell's new value.
    ''' </summary>
    Private m_dgvSensorOrgStr As Object                'DataGridView変更前データ保持用(20140707)
    ''' <summary>
    ''' Column and row start at 0, a real cell position, so before the first assignment they point
    ''' at the top-left cell rather than at no cell.
    ''' </summary>
    Private mCol As Integer 'データグリッドビューのカラムNo.
    Private mRow As Integer 'データグリッドビューの行
    Private m_PasswordType As Integer
    '20160613 Isobutane仮
    Private m_IsobutaneNO As String

    ''' <summary>
    ''' Stored as Single while NumericUpDown.Value is Decimal, so each transfer needs CSng or CDec
    ''' under Option Strict; Single keeps only about seven significant digits.
    ''' </summary>
    Private m_nudBeepTime As Single     '20141113

    ''' <summary>
    ''' These read flags start False for each new form instance, so nothing read in an earlier
    ''' opening of the dialog carries over.
    ''' </summary>
    Private m_UserIDRead As Boolean     '20160823
    Private m_StationIDRead As Boolean  '20160823
    Private m_LIRead As Boolean         '20170103
    '20170626 ガス名変更

    Friend WithEvents chkIRAir As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Assigning a different control to any WithEvents field detaches the Handles-bound handlers
    ''' from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents pnlRadio As System.Windows.Forms.Panel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents cmbBTAdvertise As System.Windows.Forms.ComboBox
    Friend WithEvents btnReadUser As System.Windows.Forms.Button
    Friend WithEvents btnReadStation As System.Windows.Forms.Button
    Friend WithEvents btnResetAlarm As System.Windows.Forms.Button
    Friend WithEvents cmbSensorOnOff As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCalGrp As System.Windows.Forms.ComboBox
    Friend WithEvents chkNCI As System.Windows.Forms.CheckBox
    Friend WithEvents chkLongLifeDisp As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Grid column fields are reachable by name, so code can address them directly instead of by a
    ''' column index that shifts if columns are reordered.
    ''' </summary>
    Friend WithEvents No As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Station As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkCalInitialGo As System.Windows.Forms.CheckBox
    Friend WithEvents chkBumpInitialGo As System.Windows.Forms.CheckBox
    Friend WithEvents chkBLEsuspendON As System.Windows.Forms.CheckBox
    Friend WithEvents txtGasVer As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtGasSUM As System.Windows.Forms.TextBox
    Friend WithEvents chkXA As System.Windows.Forms.CheckBox
    Friend WithEvents cmbInvertSelect As System.Windows.Forms.ComboBox
    Friend WithEvents lblInvertSelect As System.Windows.Forms.Label

    ''' <summary>
    ''' Starts as Nothing; any disposal through it must check for Nothing before calling Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabInstrument As System.Windows.Forms.TabControl
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblCalInterval As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tpgSensorSetting As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtRomNo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents nudSamInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCalInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents tpgParameterSetting As System.Windows.Forms.TabPage
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents txtHeaderUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderModel As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderStationID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderLoadDate As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtHeaderSNO As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler may update controls
    ''' directly, and it does not tick until Enabled is True or Start is called.
    ''' </summary>
    Friend WithEvents tmrSave As System.Windows.Forms.Timer
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents pnlParameterSetting2 As System.Windows.Forms.Panel
    Friend WithEvents pnlParameterSetting1 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlROM As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCradleRomNo As System.Windows.Forms.TextBox
    Friend WithEvents txtSUM As System.Windows.Forms.TextBox
    Friend WithEvents txtCradleSUM As System.Windows.Forms.TextBox
    Friend WithEvents lblSpaceCount As System.Windows.Forms.Label
    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    Friend WithEvents User2 As System.Windows.Forms.TabPage
    Friend WithEvents pnlUserMode2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents rdoBumpLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents nudCalAfterBump As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkCalAfterBump As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents nudBumpTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents chkBumpRemainder As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents User1 As System.Windows.Forms.TabPage
    Friend WithEvents tpgStationUser As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Like the user grid, this DataGridView raises its events on the UI thread, and the cell
    ''' indices it reports are the kind stored in mCol and mRow.
    ''' </summary>
    Friend WithEvents dgvStation As System.Windows.Forms.DataGridView
    Friend WithEvents btnUserImport As System.Windows.Forms.Button
    Friend WithEvents btnStationImport As System.Windows.Forms.Button
    Friend WithEvents btnUserExport As System.Windows.Forms.Button
    Friend WithEvents btnStationExport As System.Windows.Forms.Button
    Friend WithEvents dgvUser As System.Windows.Forms.DataGridView
    Friend WithEvents cmbUserID As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStationID As System.Windows.Forms.ComboBox
    Friend WithEvents Mainte As System.Windows.Forms.TabPage
    Friend WithEvents Factory As System.Windows.Forms.TabPage
    Friend WithEvents DispMode As System.Windows.Forms.TabPage
    Friend WithEvents cmbBmpChk As System.Windows.Forms.ComboBox
    Friend WithEvents lblBmpChk As System.Windows.Forms.Label
    Friend WithEvents pnlUserMode As System.Windows.Forms.Panel
    Friend WithEvents pnlMaintenanceMode As System.Windows.Forms.Panel
    Friend WithEvents pnlFactoryMode As System.Windows.Forms.Panel
    Friend WithEvents pnlDispMode As System.Windows.Forms.Panel
End Class
