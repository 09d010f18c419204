' Partial Windows Forms class for a log history window that records which screen opened it and,
' optionally, a serial number passed in. It declares the window's controls: check boxes, a tree
' and list views, panels with splitters, buttons, group boxes, context menus and column headers.
' It also holds the form-level state they share: printing page counters and header text, fonts,
' the click and selection trackers used by tree and list events, fixed column indexes into the
' history list, and a comparer for header sorting. Each new instance gets its own copies of this
' state.
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "軸モジュール"

    ''' <summary>
    ''' Kind of log being shown, held for the life of the form; starts as Nothing because it has no
    ''' initializer.
    ''' </summary>
    Dim m_LogType As String             'Log種類情報取得


#End Region

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' InitializeComponent runs before the caller's values are stored, so the controls exist by the
    ''' time these fields are set. Leaving serialNo out stores "", the same value the field starts
    ''' with.
    ''' </summary>
    Public Sub New(ByVal whereFrom As enumWhereFrom, Optional ByVal serialNo As String = "")
        MyBase.New()

        InitializeComponent()

        m_whereFrom = whereFrom
        m_SerialNo = serialNo
    End Sub

    ''' <summary>
    ''' The field initializers still apply here, so a form built this way has m_whereFrom = MAIN and
    ''' m_SerialNo = "".
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The components container is disposed only when disposing is True, meaning an explicit
    ''' Dispose call. The base form is always disposed last, whether or not components was created.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "フォーム変数"
    Private components As System.ComponentModel.IContainer
    Friend WithEvents chkSerialNo As System.Windows.Forms.CheckBox
    Friend WithEvents chkStationID As System.Windows.Forms.CheckBox
    Friend WithEvents chkUserID As System.Windows.Forms.CheckBox
    Friend WithEvents tvwHistory As System.Windows.Forms.TreeView
    Friend WithEvents ilsHistory As System.Windows.Forms.ImageList
    Friend WithEvents lvwHistory As System.Windows.Forms.ListView
    Friend WithEvents pnlCondition As System.Windows.Forms.Panel
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlDetail As System.Windows.Forms.Panel
    Friend WithEvents lhdHeader As LogHeader
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents pnlButton As System.Windows.Forms.Panel
    Friend WithEvents splListDetail As System.Windows.Forms.Splitter
    Friend WithEvents splLeftRight As System.Windows.Forms.Splitter
    Friend WithEvents lvwPrint As System.Windows.Forms.ListView
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdJudge As System.Windows.Forms.ColumnHeader
    Friend WithEvents rdbDate As System.Windows.Forms.RadioButton
    Friend WithEvents grpBase As System.Windows.Forms.GroupBox
    Friend WithEvents rdbType As System.Windows.Forms.RadioButton
    Friend WithEvents btnReport As System.Windows.Forms.Button
    Friend WithEvents lvwPrintTest As System.Windows.Forms.ListView
    Friend WithEvents chdSno As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStn As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUser As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdMdl As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDt As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdJdg As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuTree As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mniDeleteList As System.Windows.Forms.MenuItem
    Friend WithEvents chdBumpItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuHeader As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents grpSDM6000 As System.Windows.Forms.GroupBox
    Friend WithEvents btnNetwork As System.Windows.Forms.Button
    Friend WithEvents btnImport2 As System.Windows.Forms.Button
    Friend WithEvents mniDeleteTree As System.Windows.Forms.MenuItem

#End Region

#Region "エニュメレーション"
    ''' <summary>
    ''' Caller context; defaults to MAIN so it is set even when the parameterless constructor is
    ''' used.
    ''' </summary>
    Private m_whereFrom As enumWhereFrom = enumWhereFrom.MAIN
    Private m_SerialNo As String = ""
    Private m_DefaultID As Integer          '設定ファイルの端末ID
    Private m_DefaultSendNo As Integer      '設定ファイルの送信者No.
    ''' <summary>
    ''' Kept at form level rather than as a local, so its read position stays in place between the
    ''' calls that use it while printing.
    ''' </summary>
    Private m_SRforPrint As IO.StreamReader 'ファイルストリームリーダクラス（Print User用）
    ''' <summary>
    ''' Used together with m_TotalPage to track progress through a multi-page print job.
    ''' </summary>
    Private m_CountPage As Integer          '現在のページ
    Private m_TotalPage As Integer          '総ページ
    Private m_HeaderTitle As String = ""    '印字用タイトルデータ
    Private m_HeaderDateTime As String = "" '作業時刻データ
    Private m_LogColName As String = ""     'カラム文字列
    Private m_LogColNameTest As String = "" 'カラム文字列
    ''' <summary>
    ''' Declared without a size, so it stays Nothing until an array is assigned.
    ''' </summary>
    Private m_PrintAttr() As PrintAttr      '印刷用項目カラムの設定
    ''' <summary>
    ''' One 7-point regular font object is created per form instance when the form is built.
    ''' </summary>
    Private m_fntCalTest As New System.Drawing.Font("MS UI Gothic", 7, FontStyle.Regular)          '標準フォントとサイズ
    ''' <summary>
    ''' Holds only a point size, not a Font, so any font built from it is made where it is needed.
    ''' </summary>
    Private m_fntNormalSize As Single = 9                   '標準フォントとサイズ


    ''' <summary>
    ''' Starts as True, so the guard is already on during construction and control setup, before any
    ''' selection handler could act on it.
    ''' </summary>
    Private m_DoNotExec As Boolean = True                                   'Trueの場合、処理を実施しない(Selectイベント内のExec防止)
    Private m_lastSelectedIndex As Short                                    '最後にクリックされたインデックス
    ''' <summary>
    ''' Kept separately from the MouseDown item below, so a drag can still refer to the row that was
    ''' selected even when the pointer has since moved to another row.
    ''' </summary>
    Private m_lastSelectedListItem As System.Windows.Forms.ListViewItem     'ドラッグイベントで使用する最後にクリックされた行オブジェクト
    Private m_lastClickListItem As System.Windows.Forms.ListViewItem        'MouseDownイベント時に取得したクリック位置の行オブジェクト
    ''' <summary>
    ''' The selected node and the node under the pointer are kept apart, so a context menu can act
    ''' on the clicked node without changing the selection.
    ''' </summary>
    Private m_lastSelectedTree As System.Windows.Forms.TreeNode             '最後にクリックされたTreeNodeオブジェクト
    Private m_lastClickTreeNode As System.Windows.Forms.TreeNode            'クリック位置のTreeNodeオブジェクト

    'パンメント1
    Private Const LVM_HISTORY_NO_COL As Integer = 0       'No.
    Private Const LVM_HISTORY_SERIAL_NO_COL As Integer = 1       'Serial No.
    Private Const LVM_HISTORY_STATION_COL As Integer = 2       'Station ID
    Private Const LVM_HISTORY_USER_COL As Integer = 3       'User ID
    Private Const LVM_HISTORY_MODEL_COL As Integer = 4       'Model
    Private Const LVM_HISTORY_LOGDATE_COL As Integer = 5       'Date
    Private Const LVM_HISTORY_EVENT_COL As Integer = 8       'Judge
    Private Const LVM_HISTORY_ID_COL As Integer = 11         'Log Detail File Name
    Private Const LVM_HISTORY_LOGNO_COL As Integer = 12      'Log No
#End Region

#Region "クラスインスタンス"
    ''' <summary>
    ''' One comparer is kept per form, so each header sort reuses the same instance.
    ''' </summary>
    Private m_Comp As New DockingE2.General.Comparer()           'ヘッダータイトルソート用


#End Region

End Class
