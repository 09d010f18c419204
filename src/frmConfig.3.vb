' Lets the user edit the application settings in a dialog, working on a clone of g_Setting so that
' nothing reaches the global setting until a confirmed OK. Load binds that clone to the property
' grid and to two alarm grids, and fills the password, data location, logo and printer fields.
' Edits to the text boxes and events raised by the clone set m_IsModify, which the OK and Closing
' handlers check. On OK, the three password pairs are validated and the user confirms.
' ApplySetting then makes the clone the global setting, writes it and updates the main form.
' Alarm-grid edits are clamped or cleared in DefaultAlarmSettingModify_ValueChanged, and
' m_DoNotExec stops that handler from reacting to its own writes.
Partial Public Class frmConfig
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Editable copy of g_Setting. Its ValueChanged and DefaultAlarmSettingValueChanged events mark
    ''' the form as modified. After a confirmed OK, ApplySetting assigns this same object to
    ''' g_Setting.
    ''' </summary>
    Private WithEvents m_SettingForInput As Setting

#Region " Windows フォーム デザイナで生成されたコード "

    Private Sub frmOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim msSet As System.Drawing.Size
        Cursor.Current = Cursors.WaitCursor

        ' The size the form opens at becomes its minimum size, so the user can enlarge the window
        ' but never shrink it below the designed layout.
        msSet.Width = Me.Width
        msSet.Height = Me.Height
        Me.MinimumSize = msSet
        ' The icon is read from the bmp folder under the startup path. If that file is missing,
        ' the constructor throws out of Load.
        Me.Icon = New System.Drawing.Icon(Application.StartupPath + "\bmp\Config.ico")

        '途中で好きなフォントに変更された場合でもOK
        Me.Font = g_Setting.Font

        ' The pages are cleared and re-added in a fixed order: property at index 0, parameter at
        ' 1, then database, password and image. The RemoveAt calls at the end of Load rely on
        ' these indexes.
        Me.tabOption.TabPages.Clear()
        Me.tabOption.TabPages.Add(Me.tpgProperty)
        Me.tabOption.TabPages.Add(Me.tpgParameter)
        Me.tabOption.TabPages.Add(Me.tpgDatabase)
        Me.tabOption.TabPages.Add(Me.tpgPassword)
        Me.tabOption.TabPages.Add(Me.tpgImage)

        Me.pgdParameter.ToolbarVisible = True
        Me.pgdParameter.HelpVisible = True
        Me.mniDescription.Checked = True

        ' The grids and the property grid edit the clone, so Cancel leaves g_Setting untouched.
        ' IsModify is cleared so the state at load counts as unchanged.
        m_SettingForInput = g_Setting.Clone
        m_SettingForInput.IsModify = False
        Me.pgdParameter.SelectedObject = m_SettingForInput
        ' Each password goes into both its new and re-enter boxes, so the pairs match and pass
        ' validation unless the user edits them.
        Me.txtNewPassword.Text = g_Setting.Password
        Me.txtReNewPassword.Text = g_Setting.Password
        Me.txtNewMaintePassword.Text = g_Setting.MaintenancePassword
        Me.txtReNewMaintePassword.Text = g_Setting.MaintenancePassword
        Me.txtNewUserPassword.Text = g_Setting.UserPassword
        Me.txtReNewUserPassword.Text = g_Setting.UserPassword

        ' AllowNew is off so the grid cannot append blank rows to the default alarm table.
        m_DvwDefaultAlarmSetting.AllowNew = False
        Me.dgdDefaultAlarmSetting.SetDataBinding(m_DvwDefaultAlarmSetting, "")
        ' In the default grid, Sensor, FullScale, Digit and Unit are read-only. The alarm and
        ' Concentration columns are editable and show "---" for null.
        Dim oTb As New DataGridTableStyle
        Dim oStyle As General.xDataGridTextBoxColumn
        oTb.RowHeadersVisible = False
        oTb.AllowSorting = False
        Dim nX As Integer

        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Sensor"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String001")
        oStyle.Width = 1
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "FullScale"
        oStyle.HeaderText = "FullScale"
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Digit"
        oStyle.HeaderText = "Digit"
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Unit"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String008")
        oStyle.Width = 1
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "1stAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String003")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "2ndAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String004")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "TWAAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String005")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "STELAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String006")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Concentration"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String007")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        ' ZeroChase is a check box column with AllowNull off, so it has only checked and unchecked
        ' states.
        Dim oStyleC As DataGridBoolColumn
        oStyleC = New DataGridBoolColumn
        oStyleC.MappingName = "ZeroChase"
        oStyleC.HeaderText = g_ClsAppMessage.GetMessage("String052")
        oStyleC.Alignment = HorizontalAlignment.Center
        oStyleC.Width = 100
        oStyleC.AllowNull = False
        oTb.GridColumnStyles.Add(oStyleC)
        If m_IsAltevio Then
            oStyle = New General.xDataGridTextBoxColumn
            oStyle.MappingName = "Threshold"
            oStyle.HeaderText = g_ClsAppMessage.GetMessage("String224")
            oStyle.Width = 1
            oStyle.NullText = "---"
            oStyle.Alignment = HorizontalAlignment.Right
            oTb.GridColumnStyles.Add(oStyle)
        Else
            oStyle = New General.xDataGridTextBoxColumn
            oStyle.MappingName = "Threshold"
            ' Without m_IsAltevio, the Threshold column is still added but hidden by zero width.
            oStyle.Width = 0
            oStyle.NullText = "---"
            oStyle.Alignment = HorizontalAlignment.Right
            oTb.GridColumnStyles.Add(oStyle)
        End If
        ' The DataGrid applies a table style only when its MappingName equals the bound table's
        ' name, so the style takes the clone's table name.
        nX = Me.dgdDefaultAlarmSetting.TableStyles.Add(oTb)
        Me.dgdDefaultAlarmSetting.TableStyles(nX).MappingName = m_SettingForInput.DefaultAlarmSetting.TableName


        ' The reference grid uses much the same columns, except that Sensor and Unit stay
        ' editable, Concentration has no "---" null text and there is no Threshold column.
        Me.dgdAlarmRefference.SetDataBinding(m_DvwAlarmRefference, "")
        oTb = New DataGridTableStyle
        oTb.RowHeadersVisible = False
        oTb.AllowSorting = False

        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Sensor"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String001")
        oStyle.Width = 1
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "FullScale"
        oStyle.HeaderText = "FullScale"
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Digit"
        oStyle.HeaderText = "Digit"
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oStyle.ReadOnly = True
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Unit"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String008")
        oStyle.Width = 1
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "1stAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String003")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "2ndAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String004")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "TWAAlarm"
        oStyle.NullText = "---"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String005")
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "STELAlarm"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String006")
        oStyle.Width = 1
        oStyle.NullText = "---"
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyle = New General.xDataGridTextBoxColumn
        oStyle.MappingName = "Concentration"
        oStyle.HeaderText = g_ClsAppMessage.GetMessage("String007")
        oStyle.Width = 1
        oStyle.Alignment = HorizontalAlignment.Right
        oTb.GridColumnStyles.Add(oStyle)
        oStyleC = New DataGridBoolColumn
        oStyleC.MappingName = "ZeroChase"
        oStyleC.HeaderText = g_ClsAppMessage.GetMessage("String052")
        oStyleC.Alignment = HorizontalAlignment.Center
        oStyleC.Width = 100
        oStyleC.AllowNull = False
        oTb.GridColumnStyles.Add(oStyleC)

        nX = Me.dgdAlarmRefference.TableStyles.Add(oTb)
        Me.dgdAlarmRefference.TableStyles(nX).MappingName = m_SettingForInput.AlarmRefference.TableName

        Call RefreshDeviceListForExport()


        Me.txtLocation.Text = m_SettingForInput.DataLocation
        ' The certificate prefix box starts at g_CertificateGUID. btnOK_Click compares the box
        ' against it to decide whether to call changeCertificateGUID.
        Me.txtCertificateNumberPrefix.Text = g_CertificateGUID


        Me.txtLogoPath.Text = m_SettingForInput.UserLogoPath


        ' A leading empty entry offers "no printer" ahead of the installed printers. The combo
        ' text is then set to the saved printer name.
        Me.cmbPrinter.Items.Clear()
        Me.cmbPrinter.Items.Add("")
        For nX = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            Me.cmbPrinter.Items.Add(System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(nX))
        Next
        Me.cmbPrinter.Text = m_SettingForInput.Printer


        ' When m_IsAltevio is set, tpgParameter (index 1) is removed. Otherwise tpgProperty (index
        ' 0) is removed. Both depend on the order set above.
        If m_IsAltevio Then
            Me.tabOption.TabPages.RemoveAt(1)

            Me.chkMatchNo.Visible = True
        Else
            Me.tabOption.TabPages.RemoveAt(0)
            Me.tabOption.SelectedTab.Show()
            Call PrepareParam()

            Me.chkMatchNo.Visible = False
        End If

        ' This is cleared last because filling the password boxes above raised TextChanged, which
        ' set m_IsModify. Without it, closing an untouched dialog would ask for confirmation.
        m_IsModify = False
    End Sub
    Private Sub frmConfig_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' With unsaved changes the user is asked to confirm. Cancel keeps the dialog open, and OK
        ' lets it close and drops the edits. btnOK_Click clears m_IsModify before closing, so a
        ' save never triggers this prompt.
        If m_IsModify Then
            Dim strMsg As String

            strMsg = g_ClsAppMessage.GetMessage("Message056")

            Dim rRslt As DialogResult
            rRslt = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If rRslt = DialogResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub tabOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabOption.SelectedIndexChanged
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strMsg As String
        Dim bData As Boolean
        Dim bLogo As Boolean
        Dim strOldDataLocation As String
        Dim rRslt As DialogResult
        Dim nRet As Integer

        Try

            ' With no changes, the dialog closes with no validation and no save.
            If m_IsModify = False Then
                Me.Close()
                Exit Sub

            End If


            ' The checks run in order: main, maintenance, then user password. Each password must
            ' be 4 to 12 characters and equal its re-entry. At the first failure the matching
            ' message is shown, the offending box is selected and the handler stops. For example,
            ' "abc" has length 3 and fails with Message095, and an empty box has length 0 and
            ' fails the same way.
            If Len(Me.txtNewPassword.Text) < 4 Or Len(Me.txtNewPassword.Text) > 12 Then
                strMsg = g_ClsAppMessage.GetMessage("Message095")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtNewPassword.Select()
                Me.txtNewPassword.SelectAll()
                Exit Sub
            ElseIf Me.txtNewPassword.Text <> Me.txtReNewPassword.Text Then
                strMsg = g_ClsAppMessage.GetMessage("Message011")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtReNewPassword.Select()
                Me.txtReNewPassword.SelectAll()
                Exit Sub

            ElseIf Len(Me.txtNewMaintePassword.Text) < 4 Or Len(Me.txtNewMaintePassword.Text) > 12 Then
                strMsg = g_ClsAppMessage.GetMessage("Message095")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtNewMaintePassword.Select()
                Me.txtNewMaintePassword.SelectAll()
                Exit Sub
            ElseIf Me.txtNewMaintePassword.Text <> Me.txtReNewMaintePassword.Text Then
                strMsg = g_ClsAppMessage.GetMessage("Message011")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtReNewMaintePassword.Select()
                Me.txtReNewMaintePassword.SelectAll()
                Exit Sub

            ElseIf Len(Me.txtNewUserPassword.Text) < 4 Or Len(Me.txtNewUserPassword.Text) > 12 Then
                strMsg = g_ClsAppMessage.GetMessage("Message095")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtNewUserPassword.Select()
                Me.txtNewUserPassword.SelectAll()
                Exit Sub
            ElseIf Me.txtNewUserPassword.Text <> Me.txtReNewUserPassword.Text Then
                strMsg = g_ClsAppMessage.GetMessage("Message011")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtReNewUserPassword.Select()
                Me.txtReNewUserPassword.SelectAll()
                Exit Sub

            End If


            ' Yes goes on to save. No clears m_IsModify so Closing will not prompt again, then
            ' closes without saving. Cancel returns to the dialog.
            strMsg = g_ClsAppMessage.GetMessage("Message005")
            rRslt = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If rRslt = DialogResult.Cancel Then
                Exit Sub
            ElseIf rRslt = DialogResult.No Then
                m_IsModify = False
                Me.Close()
                Exit Sub

            End If

            bData = False
            bLogo = False
            ' The old location is captured now because ApplySetting replaces g_Setting with the
            ' clone, which holds the new location.
            strOldDataLocation = g_Setting.DataLocation

            If g_Setting.DataLocation <> m_SettingForInput.DataLocation Then
                bData = True

            End If
            ' Records whether a display-order reset was requested. That decides which information
            ' message is shown after saving.
            If m_SettingForInput.InitializeDisplayOrder Then
                bLogo = True

            End If

            ' Returns 0 on success or -1 when writing the setting fails.
            nRet = ApplySetting()

            ' Both certificate steps run before nRet is checked, so they happen even when the
            ' write failed.
            If g_CertificateGUID <> Me.txtCertificateNumberPrefix.Text Then
                changeCertificateGUID()
            End If
            If Me.chkMatchNo.Checked = True Then
                growCertificateCount()
            End If

            ' g_Setting and m_SettingForInput are now the same object, so this puts the old path
            ' back into the setting in use. The path passed to WriteSetting inside ApplySetting
            ' was the new one.
            g_Setting.DataLocation = strOldDataLocation

            If nRet <> 0 Then

                ' Only -1 has a message mapped here.
                Select Case nRet
                    Case -1
                        strMsg = g_ClsAppMessage.GetMessage("Message012")
                End Select
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            ElseIf bLogo Then
                strMsg = g_ClsAppMessage.GetMessage("Message638")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ElseIf bData Then
                strMsg = g_ClsAppMessage.GetMessage("Message030")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If


            m_IsModify = False
            ' m_IsModify is cleared first so the Closing prompt is skipped. Setting DialogResult
            ' then closes the dialog when it was shown modally.
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ' Any exception is logged with its stack trace and a generic message is shown. The
            ' dialog stays open.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' When the dialog was shown modally this closes it, and frmConfig_Closing still asks for
        ' confirmation if there are unsaved edits.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Function ApplySetting() As Integer

        ' The passwords are copied into the clone, and the clone itself then becomes g_Setting, so
        ' both names refer to one object from here on.
        m_SettingForInput.Password = Me.txtNewPassword.Text
        m_SettingForInput.UserPassword = Me.txtNewUserPassword.Text
        m_SettingForInput.MaintenancePassword = Me.txtNewMaintePassword.Text
        g_Setting = m_SettingForInput

        ' On a write failure the result is -1, but g_Setting has already been replaced by the
        ' clone and the main form is not updated.
        If g_Setting.WriteSetting <> 0 Then
            ApplySetting = -1
            Exit Function
        End If

        ' After a successful write, the main form takes the new font and enables the bump test and
        ' calibration buttons to match the new flags.
        g_MainForm.Font = g_Setting.Font

        g_MainForm.btnBump.Enabled = g_Setting.CanBumpTest
        g_MainForm.btnCalibration.Enabled = g_Setting.CanCalibration

        ' When a display-order reset is requested, every row of M_CRADLE in the system database is
        ' deleted. Any exception from this is caught without effect on the result, the connection
        ' is closed in Finally, and the function still returns 0.
        If m_SettingForInput.InitializeDisplayOrder Then
            Dim oCon As General.OleDbCon = Nothing
            Dim strSQL As String
            Try
                oCon = New General.OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)

                strSQL = "DELETE"
                strSQL = strSQL & " FROM M_CRADLE"
                oCon.ExecuteSql(strSQL)


            Catch oExcept As Exception

            Finally
                If Not oCon Is Nothing Then oCon.Disconnect()

            End Try
        End If

        ApplySetting = 0
    End Function


    Private Sub TextBoxModify_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNewPassword.TextChanged, txtNewMaintePassword.TextChanged, txtNewUserPassword.TextChanged, txtReNewMaintePassword.TextChanged, txtReNewPassword.TextChanged, txtReNewUserPassword.TextChanged
        ' Typing in any of the six password boxes marks the dialog as modified.
        m_IsModify = True
    End Sub
    Private Sub DefaultAlarmSettingModify_ValueChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles m_SettingForInput.DefaultAlarmSettingValueChanged
        Dim iChecker As New ConvertUnit
        Dim strSensor As String
        Dim strUnit As String

        ' The form is marked modified before the guard, so the handler's own corrective writes
        ' also count as changes.
        m_IsModify = True

        ' m_DoNotExec is set around each write this handler makes to the row. When the event
        ' arrives with it set, the change came from here, so the flag is cleared and nothing more
        ' is done.
        If m_DoNotExec Then
            m_DoNotExec = False
            Exit Sub
        End If

        ' Detached rows are ignored and keep the value as entered.
        If e.Row.RowState <> DataRowState.Detached Then
            strSensor = e.Row("Sensor")
            strUnit = e.Row("Unit")

            ' Applies to every column whose name contains "Alarm" (1stAlarm, 2ndAlarm, TWAAlarm,
            ' STELAlarm) and to Concentration.
            If InStr(e.Column.ColumnName, "Alarm") > 0 Or e.Column.ColumnName = "Concentration" Then
                If IsNumeric(e.Row(e.Column.ColumnName)) Then
                    m_DoNotExec = True
                    ' A negative entry becomes its absolute value and is formatted to the row's
                    ' Digit, then capped at FullScale. For example, -150 with a FullScale of 100
                    ' becomes 150, which exceeds 100, so FullScale 100 is written in the row's
                    ' Digit format.
                    e.Row(e.Column.ColumnName) = g_ClsOther.DigitToFormat(Math.Abs(CType(e.Row(e.Column.ColumnName), Single)), e.Row("Digit"), False)
                    m_DoNotExec = False
                    If CSng(e.Row(e.Column.ColumnName)) > e.Row("FullScale") Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = g_ClsOther.DigitToFormat(e.Row.Item("FullScale"), e.Row("Digit"), False)
                        m_DoNotExec = False

                    End If

                    ' CH4 and i-C4H10 rows measured in VOL% (the unit is upper-cased, so case does
                    ' not matter) take no alarm values, and any alarm entry is cleared to null.
                    ' Concentration is kept.
                    If (StrComp(strSensor, "CH4") = 0 Or StrComp(strSensor, "i-C4H10") = 0) And StrComp(UCase(strUnit), "VOL%") = 0 And InStr(e.Column.ColumnName, "Alarm") > 0 Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = DBNull.Value
                        m_DoNotExec = False

                    End If

                    ' TWA and STEL alarms are kept only when the unit is exactly "ppm". For any
                    ' other unit they are cleared.
                    If StrComp(strUnit, "ppm") <> 0 And (StrComp(e.Column.ColumnName, "STELAlarm") = 0 Or StrComp(e.Column.ColumnName, "TWAAlarm") = 0) Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = DBNull.Value
                        m_DoNotExec = False

                    End If

                Else
                    ' A non-numeric entry in these columns becomes null and shows as "---".
                    m_DoNotExec = True
                    e.Row(e.Column.ColumnName) = DBNull.Value
                    m_DoNotExec = False

                End If

            ElseIf InStr(e.Column.ColumnName, "Threshold") Then
                ' A numeric threshold is clamped to the range 20 to 50, and values in between are
                ' rounded to a whole number by CInt. For example, 12 becomes 20, 77 becomes 50 and
                ' 33.6 becomes 34. Non-numeric input is left as entered.
                If IsNumeric(e.Row(e.Column.ColumnName)) Then
                    m_DoNotExec = True
                    If e.Row(e.Column.ColumnName) < 20 Then
                        e.Row(e.Column.ColumnName) = 20
                    ElseIf e.Row(e.Column.ColumnName) > 50 Then
                        e.Row(e.Column.ColumnName) = 50
                    Else
                        e.Row(e.Column.ColumnName) = CInt(Math.Abs(e.Row(e.Column.ColumnName)))
                    End If
                    m_DoNotExec = False
                End If

            ElseIf e.Column.ColumnName = "ZeroChase" Then
                ' OXY rows cannot use zero chase, so a tick there is reset to False.
                If StrComp(strSensor, "OXY") = 0 Then
                    m_DoNotExec = True
                    e.Row(e.Column.ColumnName) = False
                    m_DoNotExec = False

                End If

            End If

        End If

    End Sub

    Private Sub mniReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mniReset.Click
        ' Returns the property selected in the property grid to its default value.
        Me.pgdParameter.ResetSelectedProperty()

    End Sub
    Private Sub mniDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mniDescription.Click
        ' The menu tick and the description pane of the property grid are toggled together, so
        ' they always agree.
        Me.mniDescription.Checked = Not Me.mniDescription.Checked
        Me.pgdParameter.HelpVisible = Me.mniDescription.Checked
    End Sub

    Private Sub SettingForInputModify_ValueChanged() Handles m_SettingForInput.ValueChanged
        ' Any change the clone reports through ValueChanged marks the dialog as modified.
        m_IsModify = True
    End Sub

    Private Sub btnRef_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRef.Click
        Dim objDialog As OpenFileDialog
        objDialog = New OpenFileDialog()

        With objDialog
            ' The file picker starts at the startup directory and lists only .mdb files.
            .InitialDirectory = StartupDirectory
            .Filter = "access files (*.mdb)|*.mdb"
            .FilterIndex = 1
            .RestoreDirectory = True
        End With


        If objDialog.ShowDialog() = DialogResult.OK Then
            ' The chosen path goes into both the clone and the text box. Focus moves to the text
            ' box so that leaving it later runs txtLocation_Validated on that path.
            m_SettingForInput.DataLocation = objDialog.FileName
            Me.txtLocation.Text = m_SettingForInput.DataLocation
            Me.txtLocation.Focus()
        End If
    End Sub


    Private Sub txtLocation_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLocation.Validated
        Dim oCon As General.OleDbCon = Nothing
        Dim strSQL As String
        Dim strMsg As String = ""
        Try
            ' The message is fetched before connecting so it is ready for the Catch block.
            strMsg = g_ClsAppMessage.GetMessage("Message090")
            ' The new path is accepted only if a connection opens and a count query on IDS runs.
            ' The count itself is not used.
            oCon = New General.OleDbCon(Me.txtLocation.Text, "<db-password>", 1000, 10)

            Dim vRslt As Object
            strSQL = "SELECT COUNT(*) AS CNT"
            strSQL = strSQL & " FROM IDS"
            vRslt = oCon.SelectSqlScalar(strSQL)


            ' This line is reached only when the test query succeeded, so the clone's location
            ' changes only for a database that answers.
            m_SettingForInput.DataLocation = Me.txtLocation.Text


        Catch oExcept As Exception
            ' On any failure the text box reverts to the data location of the setting in use, and
            ' the clone keeps its previous location.
            Me.txtLocation.Text = g_Setting.DataLocation
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)


        Finally
            If oCon Is Nothing = False Then oCon.Disconnect()

        End Try

    End Sub

#End Region

End Class
