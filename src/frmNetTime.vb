''' <summary>
''' A dialog for editing network time settings: a server IP address, an execution time, hour and
''' minute values, a plus/minus choice and an on/off checkbox. The change handlers do nothing until
''' Load clears m_DoNotExec. After that, any edit sets m_IsModify. The IP box accepts only digits,
''' dots and backspace, and is rebuilt as four bounded octets when it loses focus. The OK button
''' returns OK only if something was edited, and Cancel otherwise.
''' </summary>
Public Class frmNetTime
    Private m_IsModify As Boolean = False
    Private m_DoNotExec As Boolean = True


    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIP.TextChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub txtIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP.KeyPress
        '只能輸入數字與'.'
        If (e.KeyChar = vbBack OrElse (e.KeyChar >= "0" And e.KeyChar <= "9")) OrElse e.KeyChar = "." Then
        Else
            e.KeyChar = ""
        End If
    End Sub

    Private Sub txtIP_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIP.Validated
        Dim I, J, K, L As Integer
        Dim strIP As String
        If sender.text = "" Then
            txtIP.Text = "0.0.0.0"
        Else
            strIP = sender.text
            Dim stb() As String = Split(strIP, ".")
            I = 0 : J = 0 : K = 0 : L = 0
            ' Reading a part past the end of the split array throws, and the empty Catch leaves
            ' that octet at 0. Val reads only the leading number, so "12a" gives 12.
            Try
                I = Val(stb(0))
            Catch ex As Exception

            End Try
            Try
                J = Val(stb(1))
            Catch ex As Exception

            End Try
            Try
                K = Val(stb(2))
            Catch ex As Exception

            End Try
            Try
                L = Val(stb(3))
            Catch ex As Exception

            End Try

            If I = 0 Then
                I = 1
            ElseIf I > 223 Then
                I = 223
            End If

            If J > 255 Then
                J = 255
            End If
            If K > 255 Then
                K = 255
            End If

            If L > 255 Then
                L = 255
            End If
            sender.Text = I & "." & J & "." & K & "." & L
        End If
    End Sub

    Private Sub dtpExecTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpExecTime.ValueChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub nudHour_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudHour.ValueChanged, nudMin.ValueChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub rdoPlus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoPlus.CheckedChanged, rdoMinus.CheckedChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub chkNetTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNetTime.CheckedChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True

        ' The settings panel follows the checkbox only for changes made after Load, because the
        ' early exit above skips this code before then.
        If chkNetTime.Checked = False Then
            pnlSetting.Enabled = False
        Else
            pnlSetting.Enabled = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Even when OK is pressed, the caller gets Cancel unless some control was changed after
        ' Load.
        If m_IsModify Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmNetTime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clearing the flag here makes the change handlers ignore values set before the form
        ' loads, so edits are tracked only from this point on.
        m_DoNotExec = False
        Me.Font = g_Setting.Font
    End Sub
End Class
