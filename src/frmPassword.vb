''' <summary>
''' Shows a modal password prompt and decides from the entered text whether the caller may go on,
''' and at what access level. The constructor that is used sets m_PasswordType, and the OK click
''' routes on it: enumNone goes to sysOKCheck, which tests two fixed strings and then the
''' administrator password stored in the system database. Any other type goes to gx3rOKCheck, which
''' tests fixed strings, the passwords in g_Setting, or the password passed in. Success is signalled
''' only by setting DialogResult, and a wrong entry leaves the dialog open. The caller then reads
''' PasswordType to learn which level matched.
''' </summary>
Public Class frmPassword

    ''' =====================================================================================================
    '''  CONSTANTS
    ''' =====================================================================================================
    ''' <summary>
    '''   工場機能呼び出し用パスワード
    ''' </summary>
    Private Const FACTORY_PASSWORD As String = "<FACTORY_PASSWORD>"

    ''' <summary>
    '''   ガス選択機能用パスワード
    ''' </summary>
    Private Const GASSELECT_PASSWORD As String = "<GASSELECT_PASSWORD>"

    ''' <summary>
    '''   ユーザ設定呼び出し用ワイルドカード
    ''' </summary>
    Private Const USERWILDCARD_PASSWORD As String = "<USERWILDCARD_PASSWORD>"

    ''' <summary>
    '''   メンテナンス設定呼び出し用ワイルドカード
    ''' </summary>
    Private Const MAINTEWILDCARD_PASSWORD As String = "<MAINTEWILDCARD_PASSWORD>"

    ''' <summary>
    '''   データベース初期化（ソフトウェア障害リセット）
    ''' </summary>
    Private Const SDM_PASSWORD As String = "<SDM_PASSWORD>"


    ''' =====================================================================================================
    '''  VARIABLES
    ''' =====================================================================================================
    ''' <summary>
    '''   パスワード確認状態（enumNone=System Tool起動時のパスワード確認・それ以外）
    ''' </summary>
    Dim m_PasswordType As enumPasswordTypes

    ''' <summary>
    ''' <para>SDM資源エディタ起動時のパスワード</para>
    ''' </summary>
    Private m_Password As String = ""

    ''' =====================================================================================================
    '''  CONSTRUCTOR
    ''' =====================================================================================================
    ''' <summary>
    '''   コンストラクタ（System Tool起動時）
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' enumNone is what makes btnOK_Click send this dialog to the database-backed check in
        ' sysOKCheck.
        m_PasswordType = enumPasswordTypes.enumNone
    End Sub
    ''' <summary>
    ''' <para>コンストラクタ</para>
    ''' </summary>
    ''' <param name="Password">パスワード</param>
    Public Sub New(ByVal Password As String)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        m_Password = Password
        ' Any type other than enumNone routes OK to gx3rOKCheck, which takes its second branch
        ' only when m_Password is non-empty. For example, New("") still runs the first branch, and
        ' a match there overwrites enumSDM with the matched level.
        m_PasswordType = enumPasswordTypes.enumSDM
        InitializeComponent()
    End Sub

    ''' =====================================================================================================
    '''   PROPERTIES
    ''' =====================================================================================================
    ''' <summary>
    '''   パスワード確認状態（読込・書込）
    ''' </summary>
    Friend Property PasswordType() As enumPasswordTypes
        Set(ByVal Value As enumPasswordTypes)
            ' The caller can change the type before showing the form, which changes which check
            ' btnOK_Click runs.
            m_PasswordType = Value
        End Set
        Get
            ' After the dialog closes, this reports the level gx3rOKCheck matched. Matches in the
            ' m_Password branch and in sysOKCheck leave the value unchanged.
            PasswordType = m_PasswordType
        End Get
    End Property


#Region " フォームロード "

    ''' <summary>
    ''' The font set on the form is inherited by child controls that do not set their own, so every
    ''' control picks up g_Setting.Font.
    ''' </summary>
    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Nothing in this handler restores the cursor explicitly.
        Cursor.Current = Cursors.WaitCursor

        '//--------------------------------------------------------------------
        '// 全てのコントロールにフォント適用
        '//--------------------------------------------------------------------
        Me.Font = g_Setting.Font

        '//--------------------------------------------------------------------
        '// タイトルバー
        '//--------------------------------------------------------------------
        Me.Text = Application.ProductName
    End Sub

#End Region


#Region " OKボタン・キャンセルボタン "

    Private Sub sysOKCheck()
        Dim MsgStr As String
        Dim sql As String
        Dim Pass As String
        Dim oleDb As DockingE2.General.OleDbCon = Nothing

        Try
            ' The connection is opened before the fixed-string tests, so even those early exits
            ' pass through Finally and disconnect.
            oleDb = New DockingE2.General.OleDbCon(g_SysDataLocation, _
                                                   "<DB_PASSWORD>", _
                                                   1000, _
                                                   10)

            ' This is the only match that returns Yes rather than OK, so the caller can tell it
            ' apart by DialogResult alone.
            If (txtPassword.Text = "<SYSTEM_FACTORY_PASSWORD>") Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                ' Exit Sub inside Try still runs the Finally block, so the connection is closed.
                Exit Sub
            End If
            If (txtPassword.Text = "<SYSTEM_MASTER_PASSWORD>") Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Exit Sub
            End If

            ' The expected administrator password is read fresh from M_RIGHTUSE on each click,
            ' taken from the row whose OBJECT is 'Password'.
            sql = "SELECT MR.ADMIN"
            sql = sql & " FROM M_RIGHTUSE AS MR"
            sql = sql & " WHERE OBJECT = 'Password'"

            Pass = CType(oleDb.SelectSqlScalar(sql), String)
            ' The comparison is case-sensitive and exact, with no trimming of the entered text.
            If (Pass <> txtPassword.Text) Then
                '//失敗
                MsgStr = g_ClsAppMessage.GetMessage("Message009")
                MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' DialogResult is not set here, so the form stays open. The text is selected so
                ' that the next typing replaces it.
                txtPassword.SelectAll()
            Else
                '//成功
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        Catch exp As Exception
            ' Any failure, such as a connection or query error, is logged and reported, and the
            ' dialog stays open because DialogResult is untouched.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            MsgStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' oleDb stays Nothing if the constructor itself threw, and the guard skips Disconnect
            ' in that case.
            If (oleDb IsNot Nothing) Then oleDb.Disconnect()
        End Try
    End Sub

    Private Sub gx3rOKCheck()
        Dim MsgStr As String

        Try
            ' An empty m_Password means the form was not opened with a password to verify, so the
            ' levels are found by matching the entry instead.
            If (m_Password = "") Then
                '//--------------------------------------------------------------------
                '// 無指定
                '//--------------------------------------------------------------------
                If (txtPassword.Text = FACTORY_PASSWORD) Then
                    '//工場用パスワード一致
                    m_PasswordType = enumPasswordTypes.enumFactory
                    ' Setting DialogResult closes the form when it was shown with ShowDialog. The
                    ' tests are tried in order and the first match wins.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = GASSELECT_PASSWORD) Then
                    '//ガスセレクト用パスワード一致
                    m_PasswordType = enumPasswordTypes.enumGasSelect
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = USERWILDCARD_PASSWORD) Then
                    '//USER用ワイルドカード
                    m_PasswordType = enumPasswordTypes.enumUser
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = g_Setting.UserPassword) Then
                    '//USER用パスワード一致
                    m_PasswordType = enumPasswordTypes.enumUser
                    ' Because the user test comes first, a g_Setting.UserPassword equal to
                    ' MaintenancePassword always yields enumUser.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = MAINTEWILDCARD_PASSWORD) Then
                    '//管理者用ワイルドカード
                    m_PasswordType = enumPasswordTypes.enumMainte
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = g_Setting.MaintenancePassword) Then
                    '//管理者用パスワード一致
                    m_PasswordType = enumPasswordTypes.enumMainte
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                Else
                    '//パスワードミス
                    MsgStr = g_ClsAppMessage.GetMessage("Message009")
                    MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' m_PasswordType keeps its previous value on a miss.
                    txtPassword.SelectAll()
                End If

            Else
                '//--------------------------------------------------------------------
                '// 指定あり
                '//--------------------------------------------------------------------
                If (txtPassword.Text = SDM_PASSWORD) Then
                    '//SDM 一致
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf (txtPassword.Text = m_Password) Then
                    '//指定パスワード一致
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK

                Else
                    '//パスワードミス
                    MsgStr = g_ClsAppMessage.GetMessage("Message009")
                    MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtPassword.SelectAll()
                End If

            End If

        Catch exp As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            MsgStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    '''   OKボタンクリック
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The type decides which check runs. For example, after New() it is enumNone and the
        ' database check is used, while after New("x") it is enumSDM and gx3rOKCheck compares the
        ' entry with SDM_PASSWORD and "x".
        If (m_PasswordType = enumPasswordTypes.enumNone) Then
            sysOKCheck()

        Else
            gx3rOKCheck()
        End If
    End Sub

    ''' <summary>
    '''   キャンセルボタンクリック
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel closes the form without touching m_PasswordType.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

End Class
