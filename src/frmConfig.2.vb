Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' The flag is set only after InitializeComponent returns, so any handler that runs while the
    ''' controls are being built still sees m_IsAltevio as False.
    ''' </summary>
    Public Sub New(ByVal isAltevio As Boolean)
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
        m_IsAltevio = isAltevio
    End Sub

    ''' <summary>
    ''' With this constructor, m_IsAltevio keeps its initializer value of False.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose call, not when the finalizer runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed on both paths, whether or not components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更してください。
    'コード エディタを使って変更しないで下さい。
#End Region

#Region " Field "

    ''' <summary>
    ''' Field initializers run when frmConfig is constructed, so each settings dialog creates its
    ''' own frmMail instance at that point.
    ''' </summary>
    Private m_mailForm As New frmMail
    Private m_IsAltevio As Boolean = False
    ''' <summary>
    ''' Both views exist from construction on, so they are never Nothing before a table is assigned
    ''' to them.
    ''' </summary>
    Private m_DvwDefaultAlarmSetting As DataView = New DataView
    Private m_DvwAlarmRefference As DataView = New DataView
    ''' <summary>
    ''' Starts False on every new dialog.
    ''' </summary>
    Private m_IsModify As Boolean = False
    Private m_DoNotExec As Boolean = False

    '20080226
    Private m_DoNotExec2 As Boolean = True 'AutoCal, AutoBump用

#End Region

End Class
