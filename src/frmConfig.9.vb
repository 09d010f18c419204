' Keeps the configuration dialog's edits in m_SettingForInput and stores certificate numbering in
' the M_RIGHTUSE table of the system database. The certificate numbering has two entries:
' CERTIFICATE_GUID holds the prefix typed in txtCertificateNumberPrefix, and CERTIFICATE_COUNT is
' raised to match the highest C_NUMBER in the log database's T_CERTIFICATE. Most handlers copy one
' control's value into m_SettingForInput. The checkbox and gas-time handlers do nothing while
' m_DoNotExec2 is set. Database failures are written to g_AppLog and are not shown to the user.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>The certificate number prefix becomes the one typed here; kept in M_RIGHTUSE as CERTIFICATE_GUID.</summary>
    Private Sub changeCertificateGUID()
        Dim cn As OleDbCon = Nothing
        Try
            cn = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' ExecuteSql's result is compared with 0 as a count of changed rows. When the UPDATE
            ' finds no CERTIFICATE_GUID row, the INSERT creates it, so the entry exists after
            ' either path.
            If cn.ExecuteSql("UPDATE M_RIGHTUSE SET ADMIN = @p0 WHERE [OBJECT] = 'CERTIFICATE_GUID'", Me.txtCertificateNumberPrefix.Text) = 0 Then
                cn.ExecuteSql("INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CERTIFICATE_GUID', @p0)", Me.txtCertificateNumberPrefix.Text)
            End If
            ' The global prefix changes only after the database write succeeds; an exception
            ' leaves g_CertificateGUID as it was.
            g_CertificateGUID = Me.txtCertificateNumberPrefix.Text
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If cn IsNot Nothing Then cn.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Brings the certificate counter (M_RIGHTUSE CERTIFICATE_COUNT) up to the highest certificate
    ''' number in the log database, so the next printed number follows the stored ones.
    ''' </summary>
    Private Sub growCertificateCount()
        Dim cnLog As OleDbCon = Nothing
        Dim cnSys As OleDbCon = Nothing
        Try
            cnLog = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            Dim maxNo As Object = cnLog.SelectSqlScalar("SELECT MAX(C_NUMBER) FROM T_CERTIFICATE")
            ' An empty T_CERTIFICATE makes MAX return DBNull, so nothing changes; leaving from
            ' inside the Try still runs Finally, which disconnects cnLog.
            If maxNo Is Nothing OrElse IsDBNull(maxNo) Then Exit Sub
            cnSys = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            Dim count As Object = cnSys.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_COUNT'")
            ' The counter is only ever raised. For example, MAX(C_NUMBER) 120 with a stored "95"
            ' gives Val 95 < 120, so "120" is written; a stored "130" is kept.
            If count Is Nothing OrElse IsDBNull(count) OrElse Val(count) < CLng(maxNo) Then
                ' The number is stored as text, since ADMIN is read back with Val.
                cnSys.ExecuteSql("UPDATE M_RIGHTUSE SET ADMIN = @p0 WHERE [OBJECT] = 'CERTIFICATE_COUNT'", CStr(CLng(maxNo)))
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Each connection is disconnected only if it was opened, so an early exit before cnSys
            ' exists is handled.
            If cnLog IsNot Nothing Then cnLog.Disconnect()
            If cnSys IsNot Nothing Then cnSys.Disconnect()
        End Try
    End Sub

    Private Sub btnLogoPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogoPath.Click
        Dim objDialog As New OpenFileDialog()
        objDialog.Filter = "Image files (*.png;*.bmp;*.jpg;*.gif)|*.png;*.bmp;*.jpg;*.gif|All files (*.*)|*.*"
        objDialog.RestoreDirectory = True
        If objDialog.ShowDialog() = DialogResult.OK Then
            Me.txtLogoPath.Text = objDialog.FileName
            ' The box and the setting are set together, so the later Validating check finds them
            ' equal and leaves them alone.
            m_SettingForInput.UserLogoPath = objDialog.FileName
        End If
    End Sub

    ''' <summary>A typed logo path is kept only when empty or an existing file; otherwise the box goes back to the stored one.</summary>
    Private Sub txtLogoPath_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLogoPath.Validating
        ' An empty path is accepted, which clears the logo.
        If Me.txtLogoPath.Text = "" OrElse IO.File.Exists(Me.txtLogoPath.Text) Then
            If m_SettingForInput.UserLogoPath <> Me.txtLogoPath.Text Then m_SettingForInput.UserLogoPath = Me.txtLogoPath.Text
        Else
            ' A path to a missing file is undone in the box only; e.Cancel is not set, so focus
            ' still moves on.
            Me.txtLogoPath.Text = m_SettingForInput.UserLogoPath
        End If
    End Sub

    Private Sub cmbPrinter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPrinter.SelectedIndexChanged
        ' Only a real change is written to the setting.
        If m_SettingForInput.Printer <> Me.cmbPrinter.Text Then m_SettingForInput.Printer = Me.cmbPrinter.Text
    End Sub

    Private Sub txtCertificateNumberPrefix_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCertificateNumberPrefix.GotFocus
        ' Selects all the text on entry, so typing replaces the whole prefix.
        Me.txtCertificateNumberPrefix.SelectAll()
    End Sub

    Private Sub txtCertificateNumberPrefix_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCertificateNumberPrefix.LostFocus
        ' Trimming changes Text, which fires TextChanged and marks the dialog modified.
        Me.txtCertificateNumberPrefix.Text = Trim(Me.txtCertificateNumberPrefix.Text)
    End Sub

    ''' <summary>The prefix and chkMatchNo are applied by OK, so a change marks the dialog modified.</summary>
    Private Sub txtCertificateNumberPrefix_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCertificateNumberPrefix.TextChanged, chkMatchNo.CheckedChanged
        ' Both the prefix box and chkMatchNo raise this handler.
        m_IsModify = True
    End Sub

    Private Sub chkBump2AlarmCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBump2AlarmCheck.CheckedChanged
        ' sender.Checked is read late-bound, which Option Strict Off allows.
        If Not m_DoNotExec2 Then m_SettingForInput.AlarmCheckAfterBump = sender.Checked
    End Sub

    Private Sub chkCal2AlarmCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCal2AlarmCheck.CheckedChanged
        If Not m_DoNotExec2 Then m_SettingForInput.AlarmCheckAfterCalibration = sender.Checked
    End Sub

    Private Sub chkCalAfterFailBump_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCalAfterFailBump.CheckedChanged
        If Not m_DoNotExec2 Then m_SettingForInput.CalibrationAfterTestFailure = sender.Checked
    End Sub

    Private Sub chkDispH2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDispH2.CheckedChanged
        If Not m_DoNotExec2 Then m_SettingForInput.DispH2_COminusH2 = sender.Checked
    End Sub

    ''' <summary>Valve open time per gas inlet, for bump tests (cmbBumpTime1-3) and calibration (cmbCalTime1-3).</summary>
    Private Sub cmbGasTime_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBumpTime1.SelectedIndexChanged, _
            cmbBumpTime2.SelectedIndexChanged, cmbBumpTime3.SelectedIndexChanged, cmbCalTime1.SelectedIndexChanged, cmbCalTime2.SelectedIndexChanged, cmbCalTime3.SelectedIndexChanged
        If m_DoNotExec2 Then Exit Sub
        ' The bump-test times are picked when the sender is one of the cmbBumpTime boxes; the
        ' calibration times are picked otherwise.
        Dim times As ValveOpenTime = IIf(sender Is cmbBumpTime1 Or sender Is cmbBumpTime2 Or sender Is cmbBumpTime3, _
                                         m_SettingForInput.ValveOpenTimeBumpTest, m_SettingForInput.ValveOpenTimeCalibration)
        ' The box's number decides the inlet: 1 sets GAS1, 2 sets GAS2, and cmbBumpTime3 or
        ' cmbCalTime3 fall through to GAS3.
        If sender Is cmbBumpTime1 Or sender Is cmbCalTime1 Then
            times.GAS1 = sender.Text
        ElseIf sender Is cmbBumpTime2 Or sender Is cmbCalTime2 Then
            times.GAS2 = sender.Text
        Else
            times.GAS3 = sender.Text
        End If
    End Sub

End Class
