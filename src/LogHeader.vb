' A user control that shows the header of one log record: date and time, serial number, station
' ID, user ID, a sensor list view and a memo, with buttons to print. Callers fill its state
' through the properties: sequence numbers, per-sensor alarm and warning texts, model, judgement
' strings, dates and the log type. The Print button asks for confirmation and writes the on-screen
' header and sensor rows into a tab-separated in-memory stream. It then wraps that stream in a
' reader held in a field and prints it through a PrintDocument.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports DockingE2.General

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Assigned in btnPrint_Click just before PrintDocument.Print is called, so the PrintPage
    ''' handler attached there can read the prepared text from it.
    ''' </summary>
    Private m_SRforPrint As System.IO.StreamReader '印刷を行うためにStreamReaderを宣言（DPの印刷時）

    Private m_LogType As Integer

    Private m_frmCertificate As frmCertificate


    Dim m_lvwSensor As New ListView
    Private m_SEQNO As Integer
    ''' <summary>
    ''' Not sized here, so it must be allocated (for example with ReDim) before the default SEQNOS
    ''' property is read or written, or indexing it fails.
    ''' </summary>
    Dim m_SEQNOS() As Integer '複数項目
    Dim m_SEQNOS_CNT As Integer
    Private m_RELNO As Integer
    ''' <summary>
    ''' Each of these three arrays has seven slots, indexes 0 to 6. The Alarm, AlarmH and Warning
    ''' properties index them directly, so idx 7 or -1 throws IndexOutOfRangeException.
    ''' </summary>
    Dim m_alarm(6) As String '各センサのアラーム
    Dim m_alarmH(6) As String '各センサのアラーム
    Dim m_warning(6) As String '各センサのワーニング

    Private m_Model As String '型式
    Private m_CalDate As Date '有効期限
    Private m_CalDatePC As Date '校正日時
    Private m_GeneralJudge As String '総合判定
    Private m_AlarmJudge As String
    Private m_BuzzerJudge As String
    Private m_SdmUsb As Boolean '0:CD,1:USB

    'フォント名を保持する
    Private m_strCertificateFontName As String
    '-----------------------------------------------------------------------------
    '   コンストラクタ
    '-----------------------------------------------------------------------------
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the designer's component container is released here; the child controls are
        ' disposed by the base UserControl.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

#Region "Windows フォーム デザイナーで生成されたコード "

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogHeader))
        Me.pnlHistoryDetailTrend = New System.Windows.Forms.Panel
        Me.lblSampleCount = New System.Windows.Forms.Label
        Me.txtSampleInterval = New System.Windows.Forms.TextBox
        Me.txtSampleCount = New System.Windows.Forms.TextBox
        Me.lblSampleInterval = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lvwSensor = New System.Windows.Forms.ListView
        Me.lblUserID = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtStationID = New System.Windows.Forms.TextBox
        Me.txtSerialNo = New System.Windows.Forms.TextBox
        Me.lblStationID = New System.Windows.Forms.Label
        Me.lblSerialNo = New System.Windows.Forms.Label
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.txtDateTime = New System.Windows.Forms.TextBox
        Me.pnlOperator = New System.Windows.Forms.Panel
        Me.txtOperator = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlPrint = New System.Windows.Forms.Panel
        Me.btnPrintDetail = New System.Windows.Forms.Button
        Me.btnCertificate = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.txtMemo = New System.Windows.Forms.TextBox
        Me.pnlHistoryDetailTrend.SuspendLayout()
        Me.pnlOperator.SuspendLayout()
        Me.pnlPrint.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHistoryDetailTrend
        '
        resources.ApplyResources(Me.pnlHistoryDetailTrend, "pnlHistoryDetailTrend")
        Me.pnlHistoryDetailTrend.Controls.Add(Me.lblSampleCount)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.txtSampleInterval)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.txtSampleCount)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.lblSampleInterval)
        Me.pnlHistoryDetailTrend.Controls.Add(Me.TextBox1)
        Me.pnlHistoryDetailTrend.Name = "pnlHistoryDetailTrend"
        '
        'lblSampleCount
        '
        resources.ApplyResources(Me.lblSampleCount, "lblSampleCount")
        Me.lblSampleCount.Name = "lblSampleCount"
        '
        'txtSampleInterval
        '
        resources.ApplyResources(Me.txtSampleInterval, "txtSampleInterval")
        Me.txtSampleInterval.Name = "txtSampleInterval"
        Me.txtSampleInterval.ReadOnly = True
        Me.txtSampleInterval.TabStop = False
        '
        'txtSampleCount
        '
        resources.ApplyResources(Me.txtSampleCount, "txtSampleCount")
        Me.txtSampleCount.Name = "txtSampleCount"
        Me.txtSampleCount.ReadOnly = True
        Me.txtSampleCount.TabStop = False
        '
        'lblSampleInterval
        '
        resources.ApplyResources(Me.lblSampleInterval, "lblSampleInterval")
        Me.lblSampleInterval.Name = "lblSampleInterval"
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        '
        'lvwSensor
        '
        resources.ApplyResources(Me.lvwSensor, "lvwSensor")
        Me.lvwSensor.GridLines = True
        Me.lvwSensor.MultiSelect = False
        Me.lvwSensor.Name = "lvwSensor"
        Me.lvwSensor.TabStop = False
        Me.lvwSensor.UseCompatibleStateImageBehavior = False
        Me.lvwSensor.View = System.Windows.Forms.View.Details
        '
        'lblUserID
        '
        resources.ApplyResources(Me.lblUserID, "lblUserID")
        Me.lblUserID.Name = "lblUserID"
        '
        'txtUserID
        '
        resources.ApplyResources(Me.txtUserID, "txtUserID")
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.ReadOnly = True
        Me.txtUserID.TabStop = False
        '
        'txtStationID
        '
        resources.ApplyResources(Me.txtStationID, "txtStationID")
        Me.txtStationID.Name = "txtStationID"
        Me.txtStationID.ReadOnly = True
        Me.txtStationID.TabStop = False
        '
        'txtSerialNo
        '
        resources.ApplyResources(Me.txtSerialNo, "txtSerialNo")
        Me.txtSerialNo.Name = "txtSerialNo"
        Me.txtSerialNo.ReadOnly = True
        Me.txtSerialNo.TabStop = False
        '
        'lblStationID
        '
        resources.ApplyResources(Me.lblStationID, "lblStationID")
        Me.lblStationID.Name = "lblStationID"
        '
        'lblSerialNo
        '
        resources.ApplyResources(Me.lblSerialNo, "lblSerialNo")
        Me.lblSerialNo.Name = "lblSerialNo"
        '
        'lblDateTime
        '
        resources.ApplyResources(Me.lblDateTime, "lblDateTime")
        Me.lblDateTime.Name = "lblDateTime"
        '
        'txtDateTime
        '
        resources.ApplyResources(Me.txtDateTime, "txtDateTime")
        Me.txtDateTime.Name = "txtDateTime"
        Me.txtDateTime.ReadOnly = True
        Me.txtDateTime.TabStop = False
        '
        'pnlOperator
        '
        resources.ApplyResources(Me.pnlOperator, "pnlOperator")
        Me.pnlOperator.Controls.Add(Me.txtOperator)
        Me.pnlOperator.Controls.Add(Me.Label1)
        Me.pnlOperator.Name = "pnlOperator"
        '
        'txtOperator
        '
        resources.ApplyResources(Me.txtOperator, "txtOperator")
        Me.txtOperator.Name = "txtOperator"
        Me.txtOperator.ReadOnly = True
        Me.txtOperator.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'pnlPrint
        '
        resources.ApplyResources(Me.pnlPrint, "pnlPrint")
        Me.pnlPrint.Controls.Add(Me.btnPrintDetail)
        Me.pnlPrint.Controls.Add(Me.btnCertificate)
        Me.pnlPrint.Controls.Add(Me.btnPrint)
        Me.pnlPrint.Name = "pnlPrint"
        '
        'btnPrintDetail
        '
        resources.ApplyResources(Me.btnPrintDetail, "btnPrintDetail")
        Me.btnPrintDetail.Name = "btnPrintDetail"
        '
        'btnCertificate
        '
        resources.ApplyResources(Me.btnCertificate, "btnCertificate")
        Me.btnCertificate.Name = "btnCertificate"
        Me.btnCertificate.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        '
        'txtMemo
        '
        resources.ApplyResources(Me.txtMemo, "txtMemo")
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.ReadOnly = True
        '
        'LogHeader
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.txtMemo)
        Me.Controls.Add(Me.lvwSensor)
        Me.Controls.Add(Me.pnlHistoryDetailTrend)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.txtStationID)
        Me.Controls.Add(Me.txtSerialNo)
        Me.Controls.Add(Me.lblStationID)
        Me.Controls.Add(Me.lblSerialNo)
        Me.Controls.Add(Me.lblDateTime)
        Me.Controls.Add(Me.txtDateTime)
        Me.Controls.Add(Me.pnlOperator)
        Me.Controls.Add(Me.pnlPrint)
        Me.Name = "LogHeader"
        Me.pnlHistoryDetailTrend.ResumeLayout(False)
        Me.pnlHistoryDetailTrend.PerformLayout()
        Me.pnlOperator.ResumeLayout(False)
        Me.pnlOperator.PerformLayout()
        Me.pnlPrint.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on btnPrint_Click bind to btnPrint.Click.
    ''' </summary>
    Friend WithEvents pnlHistoryDetailTrend As System.Windows.Forms.Panel
    Friend WithEvents txtSampleInterval As System.Windows.Forms.TextBox
    Friend WithEvents txtSampleCount As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents lvwSensor As System.Windows.Forms.ListView
    Friend WithEvents lblSampleInterval As System.Windows.Forms.Label
    Friend WithEvents lblSampleCount As System.Windows.Forms.Label
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents lblStationID As System.Windows.Forms.Label
    Friend WithEvents lblSerialNo As System.Windows.Forms.Label
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents pnlOperator As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents pnlPrint As System.Windows.Forms.Panel
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnCertificate As System.Windows.Forms.Button
    Friend WithEvents btnPrintDetail As System.Windows.Forms.Button
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox

#End Region

    '----------------------------------------------------------------------------------------------------
    ' インスタンス変数へのアクセサ
    '----------------------------------------------------------------------------------------------------
    Public Property LogType() As Integer
        Get
            Return m_LogType
        End Get
        Set(ByVal Value As Integer)
            m_LogType = Value
        End Set
    End Property

    Public Property SEQNO() As Integer
        Get
            Return m_SEQNO
        End Get
        Set(ByVal Value As Integer)
            m_SEQNO = Value
        End Set
    End Property
    '----------------------------------------------------------------------------------------------------
    ' 複数インスタンス変数へのアクセサ
    '----------------------------------------------------------------------------------------------------
    'SEQNO
    '----------------------------------------------------------------------------------------------------
    ' インデックスプロパティの設定
    '----------------------------------------------------------------------------------------------------
    Default Public Property SEQNOS(ByVal Index As Integer) As Integer
        Get
            ' Default property, so an instance can be indexed directly, e.g. header(2) reads
            ' m_SEQNOS(2).
            Return m_SEQNOS(Index)
        End Get
        Set(ByVal Value As Integer)
            m_SEQNOS(Index) = Value
        End Set
    End Property

    Public Property RELNO() As Integer
        Get
            Return m_RELNO
        End Get
        Set(ByVal Value As Integer)
            m_RELNO = Value
        End Set
    End Property
    '各センサのワーニング
    '----------------------------------------------------------------------------------------------------
    ' インデックスプロパティの設定
    '----------------------------------------------------------------------------------------------------
    Public Property Warning(ByVal idx As Integer) As String
        Get
            Return m_warning(idx)
        End Get
        Set(ByVal Value As String)
            m_warning(idx) = Value
        End Set
    End Property


    '各センサのアラーム
    '----------------------------------------------------------------------------------------------------
    ' インデックスプロパティの設定
    '----------------------------------------------------------------------------------------------------
    Public Property Alarm(ByVal idx As Integer) As String
        Get
            Return m_alarm(idx)
        End Get
        Set(ByVal Value As String)
            m_alarm(idx) = Value
        End Set
    End Property
    '各センサのアラーム
    '----------------------------------------------------------------------------------------------------
    ' インデックスプロパティの設定
    '----------------------------------------------------------------------------------------------------
    Public Property AlarmH(ByVal idx As Integer) As String
        Get
            Return m_alarmH(idx)
        End Get
        Set(ByVal Value As String)
            m_alarmH(idx) = Value
        End Set
    End Property


    '型式
    Public Property Model() As String
        Get
            Return m_Model
        End Get
        Set(ByVal Value As String)
            m_Model = Value
        End Set
    End Property

    '総合判定
    Public Property GeneralJudge() As String
        Get
            Return m_GeneralJudge
        End Get
        Set(ByVal Value As String)
            m_GeneralJudge = Value
        End Set
    End Property

    '校正日時
    Public Property CalDatePC() As Date
        Get
            Return m_CalDatePC
        End Get
        Set(ByVal Value As Date)
            m_CalDatePC = Value
        End Set
    End Property

    '有効期限
    Public Property CalDate() As Date
        Get
            Return m_CalDate
        End Get
        Set(ByVal Value As Date)
            m_CalDate = Value
        End Set
    End Property

    Public Property AlarmJudge() As String
        Get
            Return m_AlarmJudge
        End Get
        Set(ByVal Value As String)
            m_AlarmJudge = Value
        End Set
    End Property

    Public Property BuzzerJudge() As String
        Get
            Return m_BuzzerJudge
        End Get
        Set(ByVal Value As String)
            m_BuzzerJudge = Value
        End Set
    End Property

    ''' <summary>
    ''' Under Option Strict Off the Integer value is converted to the Boolean field: 0 stores False
    ''' and any nonzero value stores True. Reading it back converts True to -1, so setting 1 returns
    ''' -1.
    ''' </summary>
    Public Property SdmUsb() As Integer
        Get
            Return m_SdmUsb
        End Get
        Set(ByVal Value As Integer)
            m_SdmUsb = Value
        End Set
    End Property


    '------------------------------------------------------------------------------------------------------------------
    ' 印刷イベント
    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            Dim msg As String
            ' If the user picks Cancel in the confirmation box, nothing is built or printed.
            msg = g_ClsAppMessage.GetMessage("Message037")

            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            Dim pr_d As PrintDocument
            ' The configured printer is used only if ExistPrinter finds it. Otherwise the name
            ' stays empty and the PrinterName is left unset, so the PrintDocument's default
            ' printer is used.
            Dim strPrinterName As String

            'ローカルプリンタが存在する場合
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                strPrinterName = g_Setting.Printer
            Else
                strPrinterName = ""
            End If
            ' The separator passed is a single tab character; the stream comes back already
            ' rewound to position 0.
            Dim ms As System.IO.MemoryStream = MakeLogStream("" & vbTab)

            ' The reader is kept in the field rather than a local, so the page handler can reach
            ' it after this method hands control to Print.
            m_SRforPrint = New System.IO.StreamReader(ms)

            pr_d = New PrintDocument
            If strPrinterName <> "" Then
                pr_d.PrinterSettings.PrinterName = strPrinterName
            End If
            ' PrintDocument margins are in hundredths of an inch, so left 10 is 0.1 inch and
            ' bottom 80 is 0.8 inch.
            pr_d.DefaultPageSettings.Margins.Left = 10
            pr_d.DefaultPageSettings.Margins.Right = 40
            pr_d.DefaultPageSettings.Margins.Top = 40
            pr_d.DefaultPageSettings.Margins.Bottom = 80

            ' Only log type 2 prints in landscape; every other value prints in portrait.
            If m_LogType = 2 Then
                pr_d.DefaultPageSettings.Landscape = True
            Else
                pr_d.DefaultPageSettings.Landscape = False
            End If

            pr_d.DocumentName = Application.ProductName
            ' Print raises PrintPage once per page through pdcList_Print until that handler stops
            ' requesting more pages.
            AddHandler pr_d.PrintPage, AddressOf pdcList_Print
            Try
                pr_d.Print()

            Catch e5 As System.ComponentModel.Win32Exception
                ' A Win32Exception from Print, such as a printer error, is only written to debug
                ' output; the user sees no message.
                System.Diagnostics.Debug.WriteLine(e5.ErrorCode)

            End Try


        Catch ex As Exception
            ' Any other failure, including one while building the stream, is logged with its stack
            ' trace and reported with the general error message.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim msg As String
            msg = g_ClsAppMessage.GetMessage("Message000")
            Windows.Forms.MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the header as text lines joined by sep and returns the stream rewound to the start.
    ''' The lines are a title, a label line, then date and time, serial number, station ID and user
    ''' ID, each as label, sep and value. They are followed by the sensor column headers, one line
    ''' per list view row and a closing blank line.
    ''' </summary>
    Private Function MakeLogStream_SM(ByVal sep As String) As System.IO.MemoryStream

        Dim ms As New System.IO.MemoryStream
        Dim sw As New System.IO.StreamWriter(ms)

        Dim str As String
        ' Log type 0 selects the String512 title; any other value selects String511.
        If m_LogType = 0 Then
            str = g_ClsAppMessage.GetMessage("String512")
        Else
            str = g_ClsAppMessage.GetMessage("String511")
        End If

        sw.Write(str)
        sw.Write(vbCrLf)

        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        sw.Write(sep)
        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(vbCrLf)
        sw.Write(Me.lblDateTime.Text)
        sw.Write(sep)
        sw.Write(Me.txtDateTime.Text)
        sw.Write(vbCrLf)
        sw.Write(Me.lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(Me.txtSerialNo.Text)
        sw.Write(vbCrLf)

        sw.Write(lblStationID.Text)
        sw.Write(sep)
        sw.Write(txtStationID.Text)
        sw.Write(vbCrLf)

        sw.Write(lblUserID.Text)
        sw.Write(sep)
        sw.Write(txtUserID.Text)
        sw.Write(vbCrLf)

        ''''ヘッダーの部分

        str = ""

        Dim clmn As ColumnHeader
        ' str starts empty and becomes sep after the first column, so separators fall only between
        ' values: columns A, B, C with a tab give "A<tab>B<tab>C".
        For Each clmn In lvwSensor.Columns
            sw.Write(str)
            sw.Write(clmn.Text)
            str = sep
        Next
        sw.Write(vbCrLf)


        Dim itm As System.Windows.Forms.ListViewItem

        For Each itm In Me.lvwSensor.Items
            str = ""
            Dim ii As Integer
            ' Each row is written with as many cells as there are columns, so every item needs at
            ' least that many subitems or SubItems(ii) throws.
            For ii = 0 To lvwSensor.Columns.Count - 1
                sw.Write(str)
                sw.Write(itm.SubItems(ii).Text)
                str = sep
            Next ii
            sw.Write(vbCrLf)
        Next
        ' Adds an empty line after the last row, so the text always ends with two line breaks.
        sw.Write(vbCrLf)

        ' StreamWriter buffers its output. Without Flush the MemoryStream could be empty or cut
        ' short, and without the Seek a reader would start at the end and read nothing.
        sw.Flush()
        ms.Seek(0, System.IO.SeekOrigin.Begin)

        ' The writer is not disposed, because disposing it would also close the MemoryStream
        ' returned to the caller.
        Return ms

    End Function


End Class
