''' <summary>
''' Mail settings, for the PC (frmConfig) or a station (frmSDMConfig): the owner fills the
''' controls, shows the dialog and reads them back when it returns OK.
''' </summary>
Public Class frmMail
    Private m_IsModify As Boolean = False
    ''' <summary>
    ''' Starts True so that values the owner sets before Load do not count as edits.
    ''' </summary>
    Private m_DoNotExec As Boolean = True

    ''' <summary> The time zone as the settings hold it, e.g. "+0900". </summary>
    Public Property TimeZone() As String
        Get
            Return IIf(rdoPlus.Checked, "+", "-") & CInt(nudHour.Value).ToString("00") & CInt(nudMin.Value).ToString("00")
        End Get
        Set(ByVal value As String)
            If Mid(value, 1, 1) = "+" Then rdoPlus.Checked = True Else rdoMinus.Checked = True
            nudHour.Value = Val(Mid(value, 2, 2))
            nudMin.Value = Val(Mid(value, 4, 2))
        End Set
    End Property

    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIP.TextChanged, txtDomain.TextChanged, txtFrom.TextChanged, txtTo.TextChanged, nudHour.ValueChanged, nudMin.ValueChanged, rdoPlus.CheckedChanged, chkOnlyFail.CheckedChanged
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub chkSendMail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSendMail.CheckedChanged
        pnlSetting.Enabled = chkSendMail.Checked
        If m_DoNotExec Then
            Exit Sub
        End If

        m_IsModify = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' As in frmNetTime, OK with nothing edited returns Cancel.
        If m_IsModify Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmMail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Font = g_Setting.Font
    End Sub

    Private Sub frmMail_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The owner keeps one instance and fills it before each showing; edits count while it shows.
        pnlSetting.Enabled = chkSendMail.Checked
        m_IsModify = False
        m_DoNotExec = Not Me.Visible
    End Sub
End Class
