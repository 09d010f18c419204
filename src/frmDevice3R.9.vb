' Tracks edits on a device settings form and normalises its inputs. Change handlers for radio
' buttons, check boxes, combo boxes, numeric fields and text boxes set m_IsModify once
' m_DoneFormLoad is true, so values filled in while loading do not count as edits; operator and
' memo edits set m_IsModifyComment instead. Validating handlers snap the interval, bump and
' calibration fields to fixed steps and keep the three man-down values in ascending order.
' InsertCommentLog stores the memo and operator in the IDS table, and btnRestoreAlarm_Click
' reloads default alarm levels into the sensor grid. Ctrl+Shift shortcuts act on the device named
' in the header, and CloseByDeviceEject shows a ten-second notice before closing.
Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

#Region "変数"
    '//WindowsフォームデザイナーGenerated Codeより


    '// F2 NOTEテーブルへUPDATE
    Private Function InsertCommentLog() As Integer
        ' Writes the memo and operator text of the current record and reports the outcome: 0 when
        ' the update commits, and -1 when any step throws, after the exception has been logged and
        ' a rollback attempted.
        Dim ret As Integer

        Dim Cn As General.OleDbCon = Nothing
        Try
            ' A new connection to g_Setting.DataLocation is opened on each call and disconnected
            ' in Finally, so no connection outlives this method.
            Cn = New General.OleDbCon(g_Setting.DataLocation)

            Cn.BeginTrans()

            Dim sql As String
            'Update Structure=F2
            sql = "UPDATE IDS "
            sql = sql & " SET "
            ' Each value passes through Cn.Val2SqlStr before being concatenated, which turns the
            ' text boxes and m_ID into SQL literals; only the row whose ID equals m_ID is changed.
            sql = sql & " [NOTE] = " & Cn.Val2SqlStr(txtMemo.Text)
            sql = sql & " , OPERATOR = " & Cn.Val2SqlStr(txtOperator.Text)
            sql = sql & " WHERE ID = " & Cn.Val2SqlStr(m_ID)

            Cn.ExecuteSql(sql)

            ' The commit is reached only when ExecuteSql returns without throwing; any exception
            ' skips it and goes to the rollback in Catch.
            Cn.CommitTrans()

            '// MDICHILD F5更新
            Dim oBase As BaseDevice
            oBase = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            ret = 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Cn.RollbackTrans()
            ret = -1

        Finally
            ' Disconnect runs on success and failure alike; Cn is still Nothing here only if
            ' constructing the OleDbCon threw.
            If Cn IsNot Nothing Then Cn.Disconnect()
        End Try

        Return ret
    End Function


    ''' <summary>
    ''' Resets the alarm columns of every real sensor row in dgvSensor to the defaults in
    ''' g_Setting.DefaultAlarmSetting. Rows that show the placeholder '---(---)' are left alone.
    ''' </summary>
    Private Sub btnRestoreAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            '//センサー情報の初期値テーブルから取得。
            Dim DViWorkAlarm As New DataView
            Dim dr As DataRow
            DViWorkAlarm.Table = g_Setting.DefaultAlarmSetting
            For Each dr In Me.dgvSensor.Rows
                If dr("SensorFullName") <> "---(---)" Then
                    ' RowFilter narrows the default table to the entry whose ID matches this
                    ' sensor. When no entry matches (Count = 0), the row keeps its current values;
                    ' when several match, only the first is used.
                    DViWorkAlarm.RowFilter = "ID = '" & dr("Sensor ID") & "'"
                    If DViWorkAlarm.Count > 0 Then
                        With dr
                            ' Column names differ between the grid ('1st Alarm') and the default
                            ' table ('1stAlarm'), so the five values are mapped one at a time.
                            .Item("1st Alarm") = DViWorkAlarm(0).Item("1stAlarm")
                            .Item("2nd Alarm") = DViWorkAlarm(0).Item("2ndAlarm")
                            .Item("TWA Alarm") = DViWorkAlarm(0).Item("TWAAlarm")
                            .Item("STEL Alarm") = DViWorkAlarm(0).Item("STELAlarm")
                            .Item("Concentration") = DViWorkAlarm(0).Item("Concentration")
                        End With
                    End If
                End If
            Next
            DViWorkAlarm = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' Any failure is logged with its stack trace and reported with the generic Message000
            ' box. Rows updated before the failure keep their new values.
            Dim ErrMSG As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Detaches the form from its owner before disposal, so the owner no longer lists it among
        ' its owned forms.
        Me.Owner.RemoveOwnedForm(Me)

        '// 2009.03.13  ============================ Added START (LemonPie project.)
        If btnOK.Enabled = True Then
            ' Main-form polling is switched back on only while btnOK is enabled; with OK disabled,
            ' polling is not touched here.
            g_MainForm.PollingEnable(True)
        End If
        '// 2009.03.13  ============================ Added END (LemonPie project.)

        Me.Dispose()
    End Sub

    'Rev.3.00 クレードルのセンサー変更時の動作を変更する 2009/08/26 ----------------------------------->>
    Public Sub CloseByDeviceEject()
        ' Runs when the device is removed from the cradle. The form is brought to the front and
        ' disabled, a modal timing dialog explains why, and the form then closes without keeping
        ' any edits.
        Dim MsgBuf As String                '//メッセージ保管領域
        Dim frmTimingDialog As frmTimingDialog

        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If
        ' Disabling the form blocks further edits while the notice is showing; ShowDialog below
        ' does not return until the timing dialog closes.
        Me.Enabled = False

        ' The literal "10" fills the placeholder in Message042 and matches CloseSecond, so the
        ' message text and the countdown agree.
        MsgBuf = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
        frmTimingDialog = New frmTimingDialog
        frmTimingDialog.Message1 = g_ClsAppMessage.GetMessage("Message041")
        frmTimingDialog.Message2 = MsgBuf
        frmTimingDialog.CloseSecond = 10
        frmTimingDialog.ShowDialog(Me)

        '//フォームを閉じる
        m_IsModify = False
        ' Both change flags are cleared before Close, so the closing sequence sees no pending
        ' setting or comment edits.
        m_IsModifyComment = False
        Me.Close()

    End Sub
    'Rev.3.00 クレードルのセンサー変更時の動作を変更する 2009/08/26 <<-----------------------------------

#End Region

    Private Sub rdoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoA1H.CheckedChanged, rdoTWA.CheckedChanged, rdoBuzzerLow.CheckedChanged, rdoBuzzerHigh.CheckedChanged, rdoNoticeLimitTypeDisable.Click, rdoNoticeLimitTypeEnable.Click, rdoNoticeLimitTypeNone.Click, rdoCalLimitTypeDisable.Click, rdoCalLimitTypeNone.Click, rdoCalLimitTypeEnable.Click, rdoBumpLimitTypeNone.Click, rdoBumpLimitTypeEnable.Click, rdoBumpLimitTypeDisable.Click
        ' Radio buttons raise CheckedChanged or Click while the form load sets their initial
        ' state. The m_DoneFormLoad guard keeps those changes made in code from counting as user
        ' edits.
        If Me.m_DoneFormLoad = False Then Exit Sub                              '//フォームのロード完了前ならば処理を抜ける
        m_IsModify = True
    End Sub

    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        chkKC.CheckedChanged, _
        chkRCM.CheckedChanged, _
        chkRNZ.CheckedChanged, _
        chkDispCalMax.CheckedChanged, _
        chkStealth.CheckedChanged, _
        chkVibration.CheckedChanged, _
        chkLCDBackground.CheckedChanged, _
        chkLongEnagy.CheckedChanged, _
        chkLogOverwirte.CheckedChanged, _
        chkBTFunction.CheckedChanged, _
        chkAlarmFunction.CheckedChanged, _
        chkIrDAAnytime.CheckedChanged, _
        chkNotice.CheckedChanged, _
        chkDispSuppress.CheckedChanged, _
        chkDispFollower.CheckedChanged, _
        chkKeyTone.CheckedChanged, _
        chkDModeSetting.CheckedChanged, _
        chkMaintePassword.CheckedChanged, _
        chkUserPassword.CheckedChanged, _
        chkAutoBacklight.CheckedChanged, _
        chkLunchBreak.CheckedChanged, _
        chkIDDisp.CheckedChanged, _
        chkAutoZero.CheckedChanged, _
        chkDemanZero.CheckedChanged, _
        chkAlarmLatching.CheckedChanged, _
        chkPasswordProtection.CheckedChanged, _
        chkPanic.CheckedChanged, _
        chkManDown.CheckedChanged, _
        chkCalLimitDisp.CheckedChanged, _
        chkBumpRemainder.CheckedChanged, _
        chkCalAfterBump.CheckedChanged, _
        chkXA.CheckedChanged, _
        chkBLEsuspendON.CheckedChanged, _
        chkBumpInitialGo.CheckedChanged, _
        chkCalInitialGo.CheckedChanged, _
        chkLongLifeDisp.CheckedChanged, _
        chkIRAir.CheckedChanged, _
        chkNCI.CheckedChanged
        ' This uses the same load guard as rdoClick: any check box toggled after loading marks the
        ' settings as modified.
        If Me.m_DoneFormLoad = False Then Exit Sub              '//フォームのロード完了前ならば処理を抜ける
        m_IsModify = True
    End Sub

    Private Sub nudSamInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged
        Dim value As Integer
        ' Keeps the sampling interval on the allowed values 10, 20, 30, 60, 180, 300 and 600 when
        ' the spin buttons land between them.
        If m_DoneFormLoad = False Then Exit Sub
        value = sender.Value

        If value = 10 Then
        ElseIf value = 15 Then
            ' Setting sender.Value raises ValueChanged again. The new value is already allowed, so
            ' the second pass changes nothing and only sets m_IsModify.
            sender.Value = 10
        ElseIf value = 20 Then
        ElseIf value = 50 Then
            ' Values between allowed steps jump to a neighbouring allowed value. For example, 50
            ' becomes 30 and 70 becomes 180, which are the allowed values below and above 60.
            sender.Value = 30
        ElseIf (value = 40) Or (value = 170) Then
            sender.Value = 60
        ElseIf (value = 70) Or (value = 290) Then
            sender.Value = 180
        ElseIf (value = 190) Or (value = 590) Then
            sender.Value = 300
        ElseIf value = 310 Then
            sender.Value = 600
        End If

        ' nudSamInterval is also wired to NumericUDModify_ValueChanged, which sets the same flag.
        m_IsModify = True
    End Sub


    ''' <summary>
    ''' Text that g_ClsOther.IsAlphaNumeric rejects resets the field to Minimum, and e.Cancel keeps
    ''' focus on it. Accepted numbers are clamped into Minimum..Maximum without cancelling.
    ''' </summary>
    Private Sub nudBumpInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域

        If g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpInterval.Text = nudBumpInterval.Minimum
            e.Cancel = True
        Else
            If CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
                nudBumpInterval.Text = nudBumpInterval.Minimum
            Else
                If CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then
                    nudBumpInterval.Text = nudBumpInterval.Maximum
                End If
            End If
        End If
    End Sub

    Private Sub nudBumpTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域
        Dim value As Integer

        If g_ClsOther.IsAlphaNumeric(nudBumpTime.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpTime.Text = nudBumpTime.Minimum
            e.Cancel = True
        Else
            ' Snaps the bump time to 30, 45, 60 or 90, using the midpoints as cut-offs. So 37
            ' gives 30, 38 through 52 give 45, 53 through 75 give 60, and 76 or more give 90.
            value = nudBumpTime.Text

            If value <= 37 Then
                value = 30
            ElseIf value <= 52 Then
                value = 45
            ElseIf value <= 75 Then
                value = 60
            Else
                value = 90
            End If
            nudBumpTime.Text = value
        End If
    End Sub

    Private Sub nudBumpThreshold_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域
        Dim value As Integer

        If g_ClsOther.IsAlphaNumeric(nudBumpThreshold.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpThreshold.Text = nudBumpThreshold.Minimum
            e.Cancel = True
        Else
            value = nudBumpThreshold.Text


            ' Rounds to the nearest multiple of ten between 10 and 50, with halves going up. So 24
            ' gives 20, 25 gives 30, anything under 15 gives 10, and anything from 45 up gives 50.
            If value < 15 Then
                value = 10
            ElseIf value < 25 Then
                value = 20
            ElseIf value < 35 Then
                value = 30
            ElseIf value < 45 Then
                value = 40
            Else
                value = 50
            End If
            nudBumpThreshold.Text = value

        End If
    End Sub

    Private Sub nudCalAfterBump_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域
        Dim value As Integer

        If g_ClsOther.IsAlphaNumeric(nudCalAfterBump.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalAfterBump.Text = nudCalAfterBump.Minimum
            e.Cancel = True
        Else
            value = nudCalAfterBump.Text

            ' Only 90 and 120 are allowed, and 105 is the cut-off: 104 gives 90 and 105 gives 120.
            If value < 105 Then
                value = 90
            Else
                value = 120
            End If
            nudCalAfterBump.Text = value
        End If
    End Sub

    Private Sub nudMandown_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudMandown1.Validating, nudMandown2.Validating, nudMandown3.Validating
        ' Keeps the three man-down values in non-decreasing order. The field being left is held by
        ' e.Cancel while it breaks the order with its neighbours.
        If sender Is nudMandown1 Then
            If nudMandown1.Value > nudMandown2.Value Then e.Cancel = True

        ElseIf sender Is nudMandown2 Then
            ' The inline If yields 1 when either comparison fails, and VB treats that nonzero
            ' result as True. So the middle field must lie between the first and the third.
            If If(nudMandown1.Value <= nudMandown2.Value AndAlso nudMandown2.Value <= nudMandown3.Value, 0, 1) Then e.Cancel = True

        ElseIf sender Is nudMandown3 Then
            If nudMandown2.Value > nudMandown3.Value Then e.Cancel = True

        End If
    End Sub
    Private Sub NumericUDModify_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                    nudSamInterval.ValueChanged, _
                    nudCalInterval.ValueChanged, _
                    nudCalAfterBump.ValueChanged, _
                    nudBumpThreshold.ValueChanged, _
                    nudBumpTime.ValueChanged, _
                    nudBumpInterval.ValueChanged, _
                    nudMandown3.ValueChanged, _
                    nudMandown2.ValueChanged, _
                    nudMandown1.ValueChanged, _
                    nudBeepTime.ValueChanged, _
                    nudBacklight.ValueChanged, _
                    nudContrast.ValueChanged, _
                    nudNoticeInterval.ValueChanged
        If Me.m_DoneFormLoad = False Then Exit Sub              '//フォームのロード完了前ならば処理を抜ける
        m_IsModify = True

        ' nudBeepTime keeps 0.5 or whole numbers. Any other value is pushed to the next whole
        ' number in the direction it moved, judged against the previous value stored in
        ' m_nudBeepTime.
        If sender Is nudBeepTime AndAlso Not nudBeepTime.Value = 1 / 2 Then
            If nudBeepTime.Value > m_nudBeepTime Then
                ' Example: 1.5 reached from a stored 1 gives CInt(1.6) = 2, and from a stored 2
                ' gives CInt(1.4) = 1. Setting Value re-enters this handler with a whole number n,
                ' and CInt(n ± 0.1) = n, so the value settles.
                nudBeepTime.Value = CInt(nudBeepTime.Value + 1 / 10)
            Else
                nudBeepTime.Value = CInt(nudBeepTime.Value - 1 / 10)
            End If

            ' A downward rounding that reaches 0 is replaced by 0.5, the smallest value kept.
            If nudBeepTime.Value = 0 Then
                nudBeepTime.Value = CDec(1 / 2)
            End If

            ' Stores the settled value as the reference for the next change. It is not updated
            ' while the value is exactly 0.5, so the next comparison uses the value stored before
            ' that.
            m_nudBeepTime = CSng(nudBeepTime.Value)
        End If

    End Sub

    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus, txtUserID.GotFocus, txtStationID.GotFocus
        ' Shows the leading-space count for the text box that just gained focus.
        Call lblSpaceCountUpdate(sender, e)
    End Sub

    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
        '//現在の文字の入力を一端キャンセル
        With g_ClsOther
            ' Characters must pass CheckE2Chr. Even an accepted character is refused once the box
            ' holds 20 or more characters, except backspace (code 8), so typing stops at 20
            ' characters.
            If CheckE2Chr(Asc(e.KeyChar), False, False) = True Then
                If Len(sender.text) > 19 And Asc(e.KeyChar) <> 8 Then         '//19文字以上,バックスペース以外なら
                    ' Clearing KeyChar and setting Handled both stop the character from reaching
                    ' the box, and Beep signals the refusal.
                    e.KeyChar = ChrW(Nothing)                                   '//入力した文字を無効にする
                    e.Handled = True
                    Call Beep()
                End If
            Else
                e.KeyChar = ChrW(Nothing)
                e.Handled = True
                Call Beep()                                             '//音を鳴らす
            End If
        End With
    End Sub

    Private Sub txtStationUser_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserID.KeyPress, txtStationID.KeyPress
        With g_ClsOther
            ' This follows the same pattern as txtSerialNo_KeyPress, but with different CheckE2Chr
            ' flags and a 16-character limit (refused once the length exceeds 15).
            If CheckE2Chr(Asc(e.KeyChar), True, True) = True Then
                If Len(sender.text) > 15 And Asc(e.KeyChar) <> 8 Then         '//15文字以上,バックスペース以外なら
                    e.KeyChar = ChrW(Nothing)                                   '//入力した文字を無効にする
                    e.Handled = True
                    Call Beep()
                End If
            Else
                e.KeyChar = ChrW(Nothing)
                e.Handled = True
                Call Beep()                                             '//音を鳴らす
            End If
        End With
    End Sub

    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus, txtUserID.LostFocus, txtStationID.LostFocus
        ' Leaving any of the three boxes empties the space-count label.
        Call lblSpaceCountClear(sender, e)
    End Sub

    '//2.1.1.3 2007.09.26 Add
    Private Sub TextBoxModify3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSerialNo.TextChanged, txtUserID.TextChanged, txtStationID.TextChanged
        ' Refreshes the leading-space count as the user types and marks the settings modified.
        ' Text set during loading is skipped by the guard.
        If Me.m_DoneFormLoad = False Then Exit Sub              '//フォームのロード完了前ならば処理を抜ける
        Call lblSpaceCountUpdate(sender, e)
        m_IsModify = True
    End Sub

    'Comment have to modify ifdevice and frmdevice3r 2009/03/10
    Private Sub TextBoxModify2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOperator.TextChanged, txtMemo.TextChanged
        ' Operator and memo edits set m_IsModifyComment, a flag kept separate from m_IsModify.
        m_IsModifyComment = True
    End Sub

    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating, nudNoticeInterval.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域

        ' Checks and clamps nudCalInterval's text in the same way as nudBumpInterval_Validating.
        If g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalInterval.Text = nudCalInterval.Minimum
            e.Cancel = True
        Else
            If CInt(nudCalInterval.Text) < nudCalInterval.Minimum Then
                nudCalInterval.Text = nudCalInterval.Minimum
            Else
                If CInt(nudCalInterval.Text) > nudCalInterval.Maximum Then
                    nudCalInterval.Text = nudCalInterval.Maximum
                End If
            End If
        End If
    End Sub

    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域
        Dim value As Integer

        If g_ClsOther.IsAlphaNumeric(nudSamInterval.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Rejected text resets the field to 10, the smallest sampling interval, rather than to
            ' Minimum.
            nudSamInterval.Text = 10
            e.Cancel = True
        Else
            value = nudSamInterval.Text

            ' Typed values snap to the same set used by the ValueChanged handler, each band ending
            ' halfway to the next step. So 25 gives 20, 46 gives 60, 241 gives 300, and 451 gives
            ' 600.
            If value <= 15 Then
                value = 10
            ElseIf value <= 25 Then
                value = 20
            ElseIf value <= 45 Then
                value = 30
            ElseIf value <= 120 Then
                value = 60
            ElseIf value <= 240 Then
                value = 180
            ElseIf value <= 450 Then
                value = 300
            Else
                value = 600
            End If
            nudSamInterval.Text = value

        End If
    End Sub

    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim oBase As BaseDevice
        ' The shortcuts act on the device whose serial number matches txtHeaderSerialNo; with no
        ' matching device, key presses do nothing here.
        oBase = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        If oBase Is Nothing Then Exit Sub

        ' Comparison binds tighter than And, so each part is a Boolean and all three must hold. T
        ' reads the device clock and logs the value read.
        If e.Shift And e.Control And e.KeyCode = Keys.T Then
            Dim ret As Integer
            ret = oBase.DateTimeRead()
            g_MainForm.WriteLogList(LogListIndex.BLE_OPERATION_LOG, oBase.DateTime.Read)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.N Then
            Dim ret As Integer
            Dim i As Integer
            ' Logs the first five sensor readings, indices 0 to 4, from the current density read.
            ret = oBase.NowDensityValueRead()
            For i = 1 To 5
                g_MainForm.WriteLogList(LogListIndex.BLE_OPERATION_LOG, oBase.NowDensityValue.Read.SensorValue(i - 1))
            Next
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.P Then
            Dim ret As Integer
            ' P sends the CommandSet state and O the CommandReset state to the cradle. Any status
            ' other than Success logs Message061 to the BLE operation log.
            ret = oBase.Cradle.BalvePompCradleWrite(BaseCommunication.CradleInformation.BalvePompCradleState.CommandSet)
            If ret <> BaseCommunication.CradleInformation.CommandStatus.Success Then
                g_MainForm.WriteLogList(LogListIndex.BLE_OPERATION_LOG, g_ClsAppMessage.GetMessage("Message061"))
            End If
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.O Then
            Dim ret As Integer
            ret = oBase.Cradle.BalvePompCradleWrite(BaseCommunication.CradleInformation.BalvePompCradleState.CommandReset)
            If ret <> BaseCommunication.CradleInformation.CommandStatus.Success Then
                g_MainForm.WriteLogList(LogListIndex.BLE_OPERATION_LOG, g_ClsAppMessage.GetMessage("Message061"))
            End If
        End If
    End Sub


    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPassword.Validating, txtMaintePassword.Validating
        Dim ErrMSG As String            '//エラーメッセージ保管領域

        ' Passwords must pass IsAlphaNumeric and be exactly four characters long. Either failure
        ' shows its own message and keeps focus in the box.
        If g_ClsOther.IsAlphaNumeric(sender.Text, 4) = False Then
            ErrMSG = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf (Len(sender.text) <> 4) Then

            ErrMSG = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(ErrMSG, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If

        ' Trimming runs even when validation was cancelled, and only after the length check, so
        ' the four-character rule applies to the untrimmed text.
        sender.Text = Trim(sender.text)

    End Sub


    Private Sub cmbIRUnit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbIRUnit.GotFocus
        ' Records the IR unit selection index in m_dgvSensorOrgStr at the moment the combo box
        ' gains focus.
        m_dgvSensorOrgStr = cmbIRUnit.SelectedIndex

    End Sub

    '//2.1.1.3 2007.09.25
    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUserID.SelectedIndexChanged, cmbStationID.SelectedIndexChanged, cmbDestination.SelectedIndexChanged, cmbLanguage.SelectedIndexChanged, cmbIRUnit.SelectedIndexChanged, cmbNoticeChk.SelectedIndexChanged, cmbLEL.SelectedIndexChanged, cmbHcAlt.SelectedIndexChanged, cmbBmpChk.SelectedIndexChanged, cmbCalChk.SelectedIndexChanged, cmbBTAdvertise.SelectedIndexChanged, cmbInvertSelect.SelectedIndexChanged, cmbDateFormat.SelectedIndexChanged, cmbBeep.SelectedIndexChanged
        If Me.m_DoneFormLoad = False Then Exit Sub              '//フォームのロード完了前ならば処理を抜ける

        ' Picking a user or station ID from its list copies the text into the matching text box.
        ' That box's TextChanged handler then updates the space count and the modify flag.
        If sender Is cmbUserID Then
            txtUserID.Text = sender.text
        ElseIf sender Is cmbStationID Then
            txtStationID.Text = sender.text
        End If

        If sender Is cmbDestination Then
            ' Destination indices 0 and 3 show the notice panel and hide both calibration panels;
            ' every other index shows the calibration panels and hides the notice panel.
            If cmbDestination.SelectedIndex = 0 Or cmbDestination.SelectedIndex = 3 Then
                pnlCalInterval.Visible = False
                pnlCalRemainder.Visible = False
                pnlNotice.Visible = True
            Else
                pnlNotice.Visible = False
                pnlCalInterval.Visible = True
                pnlCalRemainder.Visible = True
            End If
            ' The language list is set up for the new destination from the current language index.
            ' HCAlias is then applied to the result of CheckGasSelect(0).
            Call setcmbLang(cmbLanguage.SelectedIndex, cmbDestination.SelectedIndex)
            HCAlias(CheckGasSelect(0))

        ElseIf sender Is cmbLanguage Then
            ' A language entry shown as '-----' falls back to index 0, and that assignment raises
            ' this handler again.
            If cmbLanguage.Text = "-----" Then cmbLanguage.SelectedIndex = 0

        End If

        m_IsModify = True               '// 情報修正されたときExit時の確認を行う。

    End Sub

    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCount.Text = ""
    End Sub

    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Formats Message691 with the number of leading spaces in the sender's text. For '  AB ',
        ' Trim gives 'AB' and InStr finds it at position 3, so the count is 2. Text made only of
        ' spaces counts all of its characters, and empty text counts 0.
        If sender.text <> "" Then
            If Trim(sender.text) <> "" Then
                lblSpaceCount.Text = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message691"), CStr(InStr(sender.text, Trim(sender.text)) - 1), "", "")
            Else
                lblSpaceCount.Text = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message691"), CStr(Len(sender.text)), "", "")
            End If
        Else
            lblSpaceCount.Text = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message691"), CStr(0), "", "")
        End If
    End Sub


End Class
