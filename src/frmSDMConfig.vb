' Configuration form for one docking cradle, identified by a port string. On load it does one of
' two things. If no cradles are registered, it reads a Current.sdm file from the folder holding
' the settings ini file. Otherwise it fills its pages and copies the cradle's mail, network time
' and mid-server values into private "write" fields. The Disp routines push those fields into the
' matching subforms, and the Edit routines copy subform values back into the fields.
Option Explicit On
Imports System
Imports System.ComponentModel
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseCradle
Imports DockingE2.BaseCradleGX3R
Imports DockingE2.CradleGX3R
Partial Public Class frmSDMConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tmrSave As System.Windows.Forms.Timer
    Friend WithEvents cmbAutomatic As System.Windows.Forms.ComboBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Enable As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Year As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Month As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Day As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents txtDGateway As System.Windows.Forms.TextBox
    Friend WithEvents txtSubnet As System.Windows.Forms.TextBox
    Friend WithEvents pnlDownloadInterval As System.Windows.Forms.Panel
    Friend WithEvents chkAutoBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkFastBump As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents chkPassword As System.Windows.Forms.CheckBox
    Friend WithEvents rdoOff As System.Windows.Forms.RadioButton
    Friend WithEvents rdoON As System.Windows.Forms.RadioButton
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents chkManualCal As System.Windows.Forms.CheckBox
    Friend WithEvents btnMail As System.Windows.Forms.Button
    Friend WithEvents chkAutoCalPast As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoBumpPast As System.Windows.Forms.CheckBox
    Friend WithEvents chkDuplicate As System.Windows.Forms.CheckBox
    Friend WithEvents btnNetTime As System.Windows.Forms.Button
    Friend WithEvents chkAutoCalibration As System.Windows.Forms.CheckBox
    Friend WithEvents pnlCalOpenTime As System.Windows.Forms.Panel
    Friend WithEvents lblBumpGas As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCalGas3 As System.Windows.Forms.Label
    Friend WithEvents lblCalGas2 As System.Windows.Forms.Label
    Friend WithEvents lblCalGas As System.Windows.Forms.Label
    Friend WithEvents nudCalGas3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents nudCalGas2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblBumpGas3 As System.Windows.Forms.Label
    Friend WithEvents lblBumpGas2 As System.Windows.Forms.Label
    Friend WithEvents nudBumpGas3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBumpGas2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnLanTrans As System.Windows.Forms.Button


    ''' <summary>
    ''' The port is stored after InitializeComponent and later used as the key for
    ''' g_Cradles.CradleByPort.
    ''' </summary>
    Public Sub New(ByVal pt As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_port = pt

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Reads and writes the same m_port as the constructor; setting it after load does not re-read
    ''' any cradle values.
    ''' </summary>
    Public Property CommPort() As String
        Get
            CommPort = m_port
        End Get
        Set(ByVal Value As String)
            m_port = Value
        End Set
    End Property


    Private Sub frmSDMConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sdm As String

        ' Held True for the whole of Load. The field also starts True, so it becomes False only
        ' when Load finishes.
        m_DoNotExec = True


        Cursor.Current = Cursors.WaitCursor

        'For Minimum Size
        Dim minSize As Size
        ' Takes the designed size as the minimum, so the user can enlarge the form but not shrink
        ' it below its layout.
        With minSize
            .Width = Me.Width
            .Height = Me.Height
        End With
        Me.MinimumSize = minSize

        Me.Icon = New Icon(Application.StartupPath & "\bmp\" & "Config.ico")

        Me.Font = g_Setting.Font


        If g_Cradles.Count = 0 Then
            ' Keeps the ini path up to and including its last backslash. For example,
            ' "C:\App\Setting.ini" has its last "\" at position 7, giving "C:\App\Current.sdm".
            ' With no backslash, InStrRev returns 0 and only "Current.sdm" remains.
            sdm = Mid(g_Setting.IniFileName, 1, InStrRev(g_Setting.IniFileName, "\")) & "Current.sdm"
            SDMfileRead(sdm)    'SDM download
        Else
            ' vbCrLf splits the checkbox caption over two lines.
            Me.chkDuplicate.Text = "Duplicate" & vbCrLf & "others"
            Call BumpCalPageShow()
            Call etcPageShow()
            Call InternalPageShow()
            Call AutomaticPageShow()

            'MailSetting Load
            MailInitSetting()
            'NetTimeSetting Load
            NetTimeInitSetting()
            'MidServerSetting Load
            MidServerInitSetting()

        End If

        m_DoNotExec = False

    End Sub


    '----------------------------------------------------------------------
    'name:MidServer setting display
    '----------------------------------------------------------------------
    Private Sub MidServerDispSetting()

        ' A stored value of 1 means checked; any other value clears the box.
        m_MidServerForm.chkLT.Checked = IIf(m_LTwrite = 1, True, False)
        m_MidServerForm.txtIP.Text = m_MIPaddressWrite
        m_MidServerForm.nudPort.Value = m_MTWrite

    End Sub
    '----------------------------------------------------------------------
    'name:MidServer Init
    '----------------------------------------------------------------------
    Private Sub MidServerInitSetting()
        ' Errors are skipped. If the port has no cradle, the cast yields Nothing; if the cradle is
        ' not a CradleGX3R, the cast fails. Either way the reads below fail, and the write fields
        ' keep their previous values.
        On Error Resume Next
        'write variable update
        '2016.11.14
        Dim cradleBase As BaseCradle
        Dim cradle As CradleGX3R

        cradleBase = g_Cradles.CradleByPort(m_port)
        cradle = CType(cradleBase, CradleGX3R)

        m_LTwrite = cradle.LanTrans
        m_MIPaddressWrite = cradle.MIPaddress
        m_MTWrite = cradle.MidPort
        '----------------------------------      
    End Sub

    '----------------------------------------------------------------------
    'name:MidServer setting edit
    '----------------------------------------------------------------------
    Private Sub MidServerEditSetting()

        ' Stores the check state as 1 or 0, the same encoding MidServerDispSetting reads back.
        m_LTwrite = IIf(m_MidServerForm.chkLT.Checked = True, 1, 0)
        m_MIPaddressWrite = m_MidServerForm.txtIP.Text
        ' NumericUpDown.Value is a Decimal, so Convert.ToInt32 rounds any fraction to the nearest
        ' integer.
        m_MTWrite = Convert.ToInt32(m_MidServerForm.nudPort.Value)

    End Sub

    '----------------------------------------------------------------------
    'name:NetTime setting display
    '----------------------------------------------------------------------
    Private Sub NetTimeDispSetting()

        m_NetTimeForm.chkNetTime.Checked = m_NetTimeWrite.Enabled
        ' Keeps the settings panel enabled only while network time is switched on.
        If m_NetTimeForm.chkNetTime.Checked = False Then
            m_NetTimeForm.pnlSetting.Enabled = False
        Else
            m_NetTimeForm.pnlSetting.Enabled = True
        End If
        m_NetTimeForm.txtIP.Text = m_NetTimeWrite.ServerIP
        ' TimeZone is read as a sign character followed by two hour digits and two minute digits.
        ' For example, "+0930" selects plus, hour "09" and minute "30". Any first character other
        ' than "+" selects minus.
        If Mid(m_NetTimeWrite.TimeZone, 1, 1) = "+" Then m_NetTimeForm.rdoPlus.Checked = True Else m_NetTimeForm.rdoMinus.Checked = True
        m_NetTimeForm.nudHour.Text = Mid(m_NetTimeWrite.TimeZone, 2, 2)
        m_NetTimeForm.nudMin.Text = Mid(m_NetTimeWrite.TimeZone, 4, 2)
        ' Pads both parts to two digits, so hour 7 and minute 5 become "07:05".
        m_NetTimeForm.dtpExecTime.Text = CStr(m_NetTimeWrite.hour).PadLeft(2, "0"c) & ":" & CStr(m_NetTimeWrite.min).PadLeft(2, "0"c)

    End Sub
    '----------------------------------------------------------------------
    'name:NetTime Init
    '----------------------------------------------------------------------
    Private Sub NetTimeInitSetting()
        ' Errors are skipped as in MidServerInitSetting. A missing or non-GX3R cradle leaves
        ' m_NetTimeWrite unchanged.
        On Error Resume Next
        'write variable update
        '2016.11.14
        Dim cradleBase As BaseCradle
        Dim cradle As CradleGX3R

        cradleBase = g_Cradles.CradleByPort(m_port)
        cradle = CType(cradleBase, CradleGX3R)

        m_NetTimeWrite.Enabled = cradle.NetTimeSetting.Enabled
        m_NetTimeWrite.ServerIP = cradle.NetTimeSetting.ServerIP
        m_NetTimeWrite.TimeZone = cradle.NetTimeSetting.TimeZone
        m_NetTimeWrite.hour = cradle.NetTimeSetting.hour
        m_NetTimeWrite.min = cradle.NetTimeSetting.min
        '----------------------------------      
    End Sub


    ''' <summary>
    ''' Starts False; nothing shown here changes it.
    ''' </summary>
    Private m_IsModify As Boolean = False
    ''' <summary>
    ''' Starts True so it is already set before Load runs; Load clears it only at the end.
    ''' </summary>
    Private m_DoNotExec As Boolean = True


    ''' <summary>
    ''' Port key of the cradle this form edits; set by the constructor or CommPort.
    ''' </summary>
    Private m_port As String
    ' properties for Mall
    Private m_MidServerForm As New frmMidServer

    Private m_mailForm As New frmMail
    ''' <summary>
    ''' Holds mail values for writing; mail settings are loaded into the form by MailInitSetting
    ''' during Load.
    ''' </summary>
    Private m_mailWrite As New StructureCommandResponse51
    'ToFrom setting
    Private m_FromToWrite As New StructureCommandResponse52
    'NetTime setting
    Private m_NetTimeForm As New frmNetTime
    ''' <summary>
    ''' Filled from the cradle's NetTimeSetting by NetTimeInitSetting and shown in m_NetTimeForm by
    ''' NetTimeDispSetting.
    ''' </summary>
    Private m_NetTimeWrite As New StructureCommandResponse50


End Class
