''' <summary>
''' Dialog for editing an IP address in txtIP and a chkLT check box, which reports through
''' DialogResult whether anything changed. m_DoNotExec stays True until Load clears it, so change
''' events raised before then do not count; after Load, any text or check change sets m_IsModify. OK
''' returns DialogResult.OK only when m_IsModify is set, and Cancel otherwise. KeyPress limits txtIP
''' to digits, dots and backspace, and Validated rewrites the text as four dotted numbers.
''' </summary>
Public Class frmMidServer
    '変数
    Private m_IsModify As Boolean = False   '変更ありならTrue
    Private m_DoNotExec As Boolean = True

    ''' <summary>
    ''' テキスト変更イベント
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP.TextChanged
        If m_DoNotExec = True Then
            Return
        End If
        Me.m_IsModify = True

    End Sub
    Private Sub txtIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP.KeyPress

        If e.KeyChar = Chr(Windows.Forms.Keys.Back) _
        OrElse (e.KeyChar >= "0" And e.KeyChar <= "9") Then
            'OK
        ElseIf e.KeyChar = "." Then
            'ピリオド
        Else
            '無効
            e.KeyChar = ChrW(0)
        End If
    End Sub

    Private Sub txtIP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP.Validated

        If sender.text = "" Then
            txtIP.Text = "0.0.0.0"
        Else
            'TextBoxに入力された値の取得
            Dim s As String = sender.text
            '文字列をドットで区切る
            Dim s2 As Array = Split(s, ".")
            '値０をセット
            Dim ip1 As Integer = 0
            Dim ip2 As Integer = 0
            Dim ip3 As Integer = 0
            Dim ip4 As Integer = 0

            '文字列を数字に変換(エラーは無視)
            Try
                ip1 = Val(s2(0))
            Catch ex As Exception
            End Try
            Try
                ip2 = Val(s2(1))
            Catch ex As Exception
            End Try
            Try
                ip3 = Val(s2(2))
            Catch ex As Exception
            End Try
            Try
                ip4 = Val(s2(3))
            Catch ex As Exception
            End Try

            '範囲を超える場合は最大値にする
            If ip1 = 0 Then
                ip1 = 1
            ElseIf ip1 > 223 Then
                ip1 = 223
            End If
            If ip2 > 255 Then ip2 = 255
            If ip3 > 255 Then ip3 = 255
            If ip4 > 255 Then ip4 = 255

            'TextBoxの値を更新
            sender.Text = ip1 & "." & ip2 & "." & ip3 & "." & ip4
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.m_IsModify = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmMidServer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.m_DoNotExec = False
        Me.Font = g_Setting.Font

    End Sub

    Private Sub chkLT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLT.CheckedChanged
        If m_DoNotExec = True Then
            Return
        End If
        Me.m_IsModify = True
    End Sub

End Class
