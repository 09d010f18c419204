Partial Public Class frmConfig

    ''' <summary>
    ''' Shows the PC's mail settings in frmMail and keeps what the user changed in the settings
    ''' being edited; OK of this window saves them with the rest.
    ''' </summary>
    Private Sub btnMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMail.Click
        With m_mailForm
            .chkSendMail.Checked = m_SettingForInput.SendEmail
            .chkOnlyFail.Checked = m_SettingForInput.SendOnlyFail
            .txtIP.Text = m_SettingForInput.EmailServerIP
            .txtDomain.Text = m_SettingForInput.EmailSeverDomain
            .txtFrom.Text = m_SettingForInput.SendFrom
            .txtTo.Text = m_SettingForInput.SendTo
            .TimeZone = m_SettingForInput.TimeZone
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                m_SettingForInput.SendEmail = .chkSendMail.Checked
                m_SettingForInput.SendOnlyFail = .chkOnlyFail.Checked
                m_SettingForInput.EmailServerIP = .txtIP.Text
                m_SettingForInput.EmailSeverDomain = .txtDomain.Text
                m_SettingForInput.SendFrom = .txtFrom.Text
                m_SettingForInput.SendTo = .txtTo.Text
                m_SettingForInput.TimeZone = .TimeZone
            End If
        End With
    End Sub

End Class
