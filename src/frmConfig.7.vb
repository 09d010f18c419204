' Loads the settings held in m_SettingForInput into the form's controls and writes user edits back
' into that same object. PrepareParam copies each setting into its checkbox, radio button, numeric
' box or combo box. It builds the valve-open-time choices from which device markers occur in
' ACCEPTDEVICE, and clears m_DoNotExec2 as its last step. Each change handler writes to
' m_SettingForInput only while m_DoNotExec2 is False, so that flag decides whether a control
' change counts as a user edit. The numeric handlers first check the typed text and clamp it to
' the control's Minimum and Maximum, and two of the handlers also raise m_IsModify.
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    'Setting時：新增 20110803. Begin
    '******************************************************************************
    'FUNCTION      : Prepare(準備參數)
    '
    'Modify_Date   : 2010/07/08  Modify_Name : 
    '******************************************************************************
    Private Sub PrepareParam()

        '設定機種權限
        'E格式顯示(H2)
        Me.chkDispH2.Checked = m_SettingForInput.DispH2_COminusH2
        '可改變設定
        If m_SettingForInput.CanDeviceParameterSetting Or m_SettingForInput.CanDeviceSensorSetting Then
            ' One checkbox stands for both the parameter and the sensor permission, and it is
            ' ticked if either one is allowed. chkChangePara_CheckedChanged writes its state into
            ' both, so a mixed pair (one True, one False) becomes equal once the user toggles it.
            Me.chkChangePara.Checked = True
        Else
            Me.chkChangePara.Checked = False
        End If
        '自動關機時間
        Me.nudAutoOffTime.Value = m_SettingForInput.WaitingTimeForAutoPowerOff
        '自動下載記錄
        Me.chkDownLoad.Checked = m_SettingForInput.MustReadLogs
        '清除記錄
        Me.chkClaerLog.Checked = m_SettingForInput.ClearLogAfterStored
        '下載間隔
        Me.nudDownLoadInterval.Value = m_SettingForInput.DownLoadInterval
        '半自動比校
        Me.chkManualBump.Checked = m_SettingForInput.CanBumpTest
        '自動比校
        Me.chkAutoBump.Checked = m_SettingForInput.AutoBumpTest
        '快速比校
        Me.chkFastBump.Checked = m_SettingForInput.FastBump
        '比校方式
        If m_SettingForInput.AutoBumpAllGas Then
            ' Only one radio button of the pair is set here. The stored AutoBumpAllGas value is
            ' later kept in step through rdoBump4gas_CheckedChanged alone.
            Me.rdoBumpAllgas.Checked = True
        Else
            Me.rdoBump4gas.Checked = True
        End If
        '自動比校間隔
        Me.nudAutoBumpInterval.Value = m_SettingForInput.BumpTestInterval
        '比校判定Level
        Me.nudThreshold.Value = m_SettingForInput.BumpTestThreshold
        '比校閥門開啟時間
        '閥門開啟時間
        Me.cmbBumpTime.Items.Clear()
        ' InStr returns the match position, or 0 if there is none, and Or acts bitwise on the two
        ' positions. The result is therefore non-zero when either the GX marker or the 3R marker
        ' is present. For example, GX at position 1 and no 3R gives 1 Or 0 = 1, so "20" is added.
        If (InStr(ACCEPTDEVICE, ACCEPTDEVICE_GX) Or InStr(ACCEPTDEVICE, ACCEPTDEVICE_3R)) <> 0 Then Me.cmbBumpTime.Items.Add("20")
        ' "25" is offered only for 3R. A 3R device gets 20, 25, 30, 45, 60, 90, 120, Auto, and a
        ' device with neither marker gets 30 through 120 plus Auto.
        If Not InStr(ACCEPTDEVICE, ACCEPTDEVICE_3R) = 0 Then Me.cmbBumpTime.Items.Add("25")
        Me.cmbBumpTime.Items.Add("30")
        Me.cmbBumpTime.Items.Add("45")
        Me.cmbBumpTime.Items.Add("60")
        Me.cmbBumpTime.Items.Add("90")
        Me.cmbBumpTime.Items.Add("120")
        Me.cmbBumpTime.Items.Add("Auto")
        ' This selects the entry equal to the stored string. It raises
        ' cmbBumpTime_SelectedIndexChanged, which sets m_IsModify whatever the state of
        ' m_DoNotExec2.
        Me.cmbBumpTime.SelectedItem = m_SettingForInput.uniValveOpenTimeBumpTest

        ' The items just built are snapshotted into a string array so that the per-gas combos
        ' share the same choices.
        Dim infos(Me.cmbBumpTime.Items.Count - 1) As String
        cmbBumpTime.Items.CopyTo(infos, 0)
        If InStr(ACCEPTDEVICE, ACCEPTDEVICE_E2) = 0 Then
            ' Without the E2 marker, the last element, which is always "Auto", is dropped. For
            ' example, 6 items (30 to 120 and Auto) are cut to 5. Per-gas valve times then offer
            ' "Auto" only on E2 devices, while cmbBumpTime always offers it.
            ReDim Preserve infos(infos.Length - 2)
        End If

        ' AddRange appends to whatever the combo already holds; only cmbBumpTime is cleared above.
        Me.cmbBumpTime1.Items.AddRange(infos)
        Me.cmbBumpTime2.Items.AddRange(infos)
        Me.cmbBumpTime3.Items.AddRange(infos)

        ' Each gas slot selects its own stored bump valve time from the shared list.
        Me.cmbBumpTime1.SelectedItem = m_SettingForInput.ValveOpenTimeBumpTest.GAS1
        Me.cmbBumpTime2.SelectedItem = m_SettingForInput.ValveOpenTimeBumpTest.GAS2
        Me.cmbBumpTime3.SelectedItem = m_SettingForInput.ValveOpenTimeBumpTest.GAS3
        '比校失敗自動校正
        Me.chkCalAfterFailBump.Checked = m_SettingForInput.CalibrationAfterTestFailure
        '半自動校正
        Me.chkManualCal.Checked = m_SettingForInput.CanCalibration
        '自動校正
        Me.chkAutoCal.Checked = m_SettingForInput.AutoCalibration
        '校正方式
        If m_SettingForInput.AutoCalAllGas Then
            Me.rdoCalAllgas.Checked = True
        Else
            Me.rdoCal4gas.Checked = True
        End If
        '自動校正間隔
        Me.nudAutoCalInterval.Value = m_SettingForInput.CalibrationInterval
        '校正閥門開啟時間
        Me.cmbCalTime1.Items.AddRange(infos)
        Me.cmbCalTime2.Items.AddRange(infos)
        Me.cmbCalTime3.Items.AddRange(infos)

        Me.cmbCalTime1.SelectedItem = m_SettingForInput.ValveOpenTimeCalibration.GAS1
        Me.cmbCalTime2.SelectedItem = m_SettingForInput.ValveOpenTimeCalibration.GAS2
        Me.cmbCalTime3.SelectedItem = m_SettingForInput.ValveOpenTimeCalibration.GAS3
        '比校後自動比對警報
        Me.chkBump2AlarmCheck.Checked = m_SettingForInput.AlarmCheckAfterBump
        '校正後警報確認
        Me.chkCal2AlarmCheck.Checked = m_SettingForInput.AlarmCheckAfterCalibration
        '程序間等待時間
        Me.nudWaitTime.Value = m_SettingForInput.WaitingTimeForAutoProcess
        '每次均作校正
        Me.chkEveryTime.Checked = m_SettingForInput.AutoCalibrationEveryTime
        '校正成功後自動關機時間
        Me.nudPoffSuccess.Value = m_SettingForInput.WaitingTimeForAutoPowerOffAfterSuccess
        '其他項目
        If InStr(ACCEPTDEVICE, ACCEPTDEVICE_GX) = 0 Then
            ' The panel is only ever hidden here, for devices without the GX marker; nothing in
            ' this method makes it visible.
            pnlCX2.Visible = False
        End If
        'Setting時：新增 20110803. End
        m_DoNotExec2 = False
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only for controls attached with AddHandler. Mid
    ''' from position 5 takes the rest of the control name as the row ID; for example, "nudA12"
    ''' gives "12", which becomes 12. CShort throws if that text is not numeric.
    ''' </summary>
    Private Sub nudA_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Setting時：新增 20110803. Begin
        Dim index As Int16 = CShort(Mid(sender.Name, 5))
        Dim row As DataRow

        For Each row In m_SettingForInput.DefaultAlarmSetting.Rows
            ' The loop exits only after a row is actually changed. If a matching row already holds
            ' the value, the search goes on to any later row with the same ID.
            If index = row.Item("ID") Then
                If row.Item("Threshold") <> sender.Value Then
                    row.Item("Threshold") = sender.Value
                    Exit For
                End If
            End If
        Next

    End Sub

    Private Sub nudB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Setting時：新增 20110803. Begin
        Dim index As Int16 = CShort(Mid(sender.Name, 5))
        Dim row As DataRow

        For Each row In m_SettingForInput.DefaultAlarmSetting.Rows
            If index = row.Item("ID") Then
            End If
        Next
    End Sub

    Private Sub chkSetCylinder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetCylinder.CheckedChanged
        'Setting時：新增 20110803. Begin
        If Not m_DoNotExec2 Then
        End If
    End Sub

    ''' <summary>
    ''' The handler runs on both ValueChanged and TextChanged, so typed text is checked on every
    ''' keystroke. When IsAlphaNumeric rejects the text with argument 4, it shows Message073 and
    ''' resets the text to Minimum. Assigning Text raises TextChanged again, which re-enters this
    ''' handler with valid text.
    ''' </summary>
    Private Sub nudExpireNotice_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudExpireNotice.ValueChanged, nudExpireNotice.TextChanged
        If Not g_clsOther.IsAlphaNumeric(Me.nudExpireNotice.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudExpireNotice.Text = Me.nudExpireNotice.Minimum
            Exit Sub
        End If

        ' This is a clamp on the typed number. For example, with Minimum 1 and Maximum 60, typing
        ' "75" sets the text to "60", and the re-raised event then finds an in-range value.
        If CInt(Me.nudExpireNotice.Text) < Me.nudExpireNotice.Minimum Then
            Me.nudExpireNotice.Text = Me.nudExpireNotice.Minimum
        ElseIf CInt(Me.nudExpireNotice.Text) > Me.nudExpireNotice.Maximum Then
            Me.nudExpireNotice.Text = Me.nudExpireNotice.Maximum
        End If

        If Not m_DoNotExec2 Then
        End If
    End Sub

    Private Sub chkChangePara_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkChangePara.CheckedChanged
        'Setting時：新增 20110803. begin
        If Not m_DoNotExec2 Then
            ' The one checkbox drives both permissions, matching how PrepareParam derives its
            ' ticked state from either of them.
            m_SettingForInput.CanDeviceParameterSetting = sender.Checked
            m_SettingForInput.CanDeviceSensorSetting = sender.Checked
        End If
        'Setting時：新增 20110803. end
    End Sub

    '自動關機時間
    Private Sub nudAutoOffTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudAutoOffTime.ValueChanged, nudAutoOffTime.TextChanged
        ' The check, reset and clamp follow the same steps as nudExpireNotice; only a value that
        ' passes them reaches the setting below.
        If Not g_clsOther.IsAlphaNumeric(Me.nudAutoOffTime.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudAutoOffTime.Text = Me.nudAutoOffTime.Minimum
            Exit Sub
        End If

        If CInt(Me.nudAutoOffTime.Text) < Me.nudAutoOffTime.Minimum Then
            Me.nudAutoOffTime.Text = Me.nudAutoOffTime.Minimum
        ElseIf CInt(Me.nudAutoOffTime.Text) > Me.nudAutoOffTime.Maximum Then
            Me.nudAutoOffTime.Text = Me.nudAutoOffTime.Maximum
        End If
        If Not m_DoNotExec2 Then
            ' sender is typed Object, so .Value is resolved late-bound on the NumericUpDown and
            ' stored as its Decimal.
            m_SettingForInput.WaitingTimeForAutoPowerOff = sender.Value
        End If
    End Sub

    '程序間等待時間
    Private Sub nudWaitTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudWaitTime.ValueChanged, nudWaitTime.TextChanged
        ' The same check and clamp are applied to the wait time between automatic steps before it
        ' is stored.
        If Not g_clsOther.IsAlphaNumeric(Me.nudWaitTime.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudWaitTime.Text = Me.nudWaitTime.Minimum
            Exit Sub
        End If

        If CInt(Me.nudWaitTime.Text) < Me.nudWaitTime.Minimum Then
            Me.nudWaitTime.Text = Me.nudWaitTime.Minimum
        ElseIf CInt(Me.nudWaitTime.Text) > Me.nudWaitTime.Maximum Then
            Me.nudWaitTime.Text = Me.nudWaitTime.Maximum
        End If
        If Not m_DoNotExec2 Then
            m_SettingForInput.WaitingTimeForAutoProcess = sender.Value
        End If
    End Sub

    Private Sub chkDownLoad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDownLoad.CheckedChanged
        If Not m_DoNotExec2 Then
            ' This checkbox maps directly onto MustReadLogs.
            m_SettingForInput.MustReadLogs = sender.Checked
        End If
    End Sub

    Private Sub chkClaerLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkClaerLog.CheckedChanged
        If Not m_DoNotExec2 Then
            ' This checkbox maps directly onto ClearLogAfterStored.
            m_SettingForInput.ClearLogAfterStored = sender.Checked
        End If
    End Sub

    Private Sub nudDownLoadInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudDownLoadInterval.ValueChanged, nudDownLoadInterval.TextChanged
        ' The download interval is checked and clamped in the same way before it is written back.
        If Not g_clsOther.IsAlphaNumeric(Me.nudDownLoadInterval.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudDownLoadInterval.Text = Me.nudDownLoadInterval.Minimum
            Exit Sub
        End If

        If CInt(Me.nudDownLoadInterval.Text) < Me.nudDownLoadInterval.Minimum Then
            Me.nudDownLoadInterval.Text = Me.nudDownLoadInterval.Minimum
        ElseIf CInt(Me.nudDownLoadInterval.Text) > Me.nudDownLoadInterval.Maximum Then
            Me.nudDownLoadInterval.Text = Me.nudDownLoadInterval.Maximum
        End If
        If Not m_DoNotExec2 Then
            m_SettingForInput.DownLoadInterval = sender.Value
        End If
    End Sub

    Private Sub chkManualBump_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkManualBump.CheckedChanged
        'Setting時：新增 20110803. begin
        If Not m_DoNotExec2 Then
            ' Only the flag gates this write; no message is shown, unlike the automatic bump
            ' checkbox.
            m_SettingForInput.CanBumpTest = sender.Checked
        End If
        'Setting時：新增 20110803. end
    End Sub

    Private Sub chkAutoBump_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoBump.CheckedChanged
        If Not m_DoNotExec2 Then
            m_SettingForInput.AutoBumpTest = sender.Checked
            ' Warning Message632 appears only when the box becomes ticked while m_DoNotExec2 is
            ' False, after the setting is already stored. Unticking it shows nothing.
            If sender.Checked = True Then
                Dim message As String = g_clsAppMessage.GetMessage("Message632")
                MessageBox.Show(message, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub nudAutoBumpInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudAutoBumpInterval.ValueChanged, nudAutoBumpInterval.TextChanged
        ' The automatic bump interval follows the same check, reset and clamp pattern.
        If Not g_clsOther.IsAlphaNumeric(Me.nudAutoBumpInterval.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudAutoBumpInterval.Text = Me.nudAutoBumpInterval.Minimum
            Exit Sub
        End If

        If CInt(Me.nudAutoBumpInterval.Text) < Me.nudAutoBumpInterval.Minimum Then
            Me.nudAutoBumpInterval.Text = Me.nudAutoBumpInterval.Minimum
        ElseIf CInt(Me.nudAutoBumpInterval.Text) > Me.nudAutoBumpInterval.Maximum Then
            Me.nudAutoBumpInterval.Text = Me.nudAutoBumpInterval.Maximum
        End If
        If Not m_DoNotExec2 Then
            m_SettingForInput.BumpTestInterval = sender.Value
        End If
    End Sub

    Private Sub chkManualCal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkManualCal.CheckedChanged
        If Not m_DoNotExec2 Then
            ' This checkbox maps directly onto CanCalibration.
            m_SettingForInput.CanCalibration = sender.Checked
        End If
    End Sub

    Private Sub chkAutoCal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoCal.CheckedChanged
        If Not m_DoNotExec2 Then
            m_SettingForInput.AutoCalibration = sender.Checked
            ' This shows the same Message632 warning as automatic bump, and only on ticking.
            If sender.Checked = True Then
                Dim message As String = g_clsAppMessage.GetMessage("Message632")
                MessageBox.Show(message, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    '每次均作校正
    Private Sub chkAutoCalEveryTime_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEveryTime.CheckedChanged
        If Not m_DoNotExec2 Then
            ' The every-time calibration flag is written straight from the checkbox.
            m_SettingForInput.AutoCalibrationEveryTime = sender.Checked
        End If
    End Sub

    Private Sub nudAutoCalInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudAutoCalInterval.ValueChanged, nudAutoCalInterval.TextChanged
        ' The automatic calibration interval is checked and clamped like the other numeric boxes.
        If Not g_clsOther.IsAlphaNumeric(Me.nudAutoCalInterval.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudAutoCalInterval.Text = Me.nudAutoCalInterval.Minimum
            Exit Sub
        End If

        If CInt(Me.nudAutoCalInterval.Text) < Me.nudAutoCalInterval.Minimum Then
            Me.nudAutoCalInterval.Text = Me.nudAutoCalInterval.Minimum
        ElseIf CInt(Me.nudAutoCalInterval.Text) > Me.nudAutoCalInterval.Maximum Then
            Me.nudAutoCalInterval.Text = Me.nudAutoCalInterval.Maximum
        End If
        If Not m_DoNotExec2 Then
            m_SettingForInput.CalibrationInterval = sender.Value
        End If
    End Sub

    Private Sub nudThreshold_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudThreshold.TextChanged, nudThreshold.ValueChanged
        If Not g_clsOther.IsAlphaNumeric(Me.nudThreshold.Text, 4) Then
            Dim message As String = g_clsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudThreshold.Text = Me.nudThreshold.Minimum
            Exit Sub
        End If

        If CInt(Me.nudThreshold.Text) < Me.nudThreshold.Minimum Then
            Me.nudThreshold.Text = Me.nudThreshold.Minimum
        ElseIf CInt(Me.nudThreshold.Text) > Me.nudThreshold.Maximum Then
            Me.nudThreshold.Text = Me.nudThreshold.Maximum
        End If
        ' This is set before the flag test, so even changes made while m_DoNotExec2 is True mark
        ' the form as modified.
        m_IsModify = True
        ' The setting receives the control's text rather than its Value, relying on late-bound
        ' conversion to the setting's type.
        If Not m_DoNotExec2 Then
            'Setting時：新增 20110803. Begin
            m_SettingForInput.BumpTestThreshold = sender.text
            'Setting時：新增 20110803. End
        End If
    End Sub

    Private Sub cmbBumpTime_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBumpTime.SelectedIndexChanged
        'Setting時：新增 20110803. Begin
        m_IsModify = True
        If Not m_DoNotExec2 Then
            ' The stored value is the displayed string, so it can be "Auto" as well as a number of
            ' seconds.
            m_SettingForInput.uniValveOpenTimeBumpTest = sender.text
        End If
        'Setting時：新增 20110803. End
    End Sub

    Private Sub chkInitOrder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInitOrder.CheckedChanged
        'Setting時：新增 20110803. Begin
        If Not m_DoNotExec2 Then
            ' This checkbox maps directly onto InitializeDisplayOrder.
            m_SettingForInput.InitializeDisplayOrder = sender.Checked
        End If
        'Setting時：新增 20110803. End
    End Sub

    Private Sub rdoCal4gas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCal4gas.CheckedChanged
        ' Only this button of the pair is handled. AutoCalAllGas is always the inverse of its
        ' Checked state, so choosing the all-gas option is recorded when this button turns
        ' unchecked.
        If Not m_DoNotExec2 Then
            If sender.Checked = True Then
                m_SettingForInput.AutoCalAllGas = False

            Else
                m_SettingForInput.AutoCalAllGas = True
            End If
        End If
    End Sub

    Private Sub rdoBump4gas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBump4gas.CheckedChanged
        ' The same inverse mapping applies to AutoBumpAllGas, driven only by rdoBump4gas.
        If Not m_DoNotExec2 Then
            If sender.Checked = True Then
                m_SettingForInput.AutoBumpAllGas = False

            Else
                m_SettingForInput.AutoBumpAllGas = True
            End If
        End If
    End Sub

    '快速比校
    Private Sub chkFastBump_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFastBump.CheckedChanged
        If Not m_DoNotExec2 Then
            ' The fast bump flag is written straight from the checkbox.
            m_SettingForInput.FastBump = sender.Checked
        End If
    End Sub

    '校正成功後自動關機時間
    Private Sub nudPoffSuccess_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudPoffSuccess.ValueChanged
        ' This handler responds only to ValueChanged and skips the text check and clamp that the
        ' other numeric boxes apply before storing.
        If Not m_DoNotExec2 Then
            m_SettingForInput.WaitingTimeForAutoPowerOffAfterSuccess = sender.Value
        End If
    End Sub

End Class
