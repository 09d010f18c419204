' Shows the settings of an SDM-3R station, held in a CradleGX3R, on pages of check boxes, spin
' boxes, a combo box, a weekly grid and three dialogs, and writes the changed ones back when the
' window closes. The CradleGX3R is either the station on m_port or one filled from a settings file
' by SDMfileRead; GetCradle picks between them for every reader and writer. The *PageShow methods
' copy values into the controls, and the *InitSetting methods copy them into the pending m_*Write
' fields that the dialogs edit. Any edit marks m_IsModify through SetModify. On close, Closing
' asks, cancels the close and starts tmrSave. Its tick runs WriteSetting, which compares each
' value with the cradle's and writes only those that differ, then closes the window again.
Option Explicit On
Imports System.ComponentModel
Imports DockingE2.BaseCommunication

''' <summary>
''' The pages of the SDM-3R station settings. They show the values the CradleGX3R read from the
''' station (ReadCradle2); closing the window after a change writes the changed ones back.
''' </summary>
Partial Public Class frmSDMConfig

    'LAN transfer (relay server) setting
    Private m_LTwrite As Integer
    ''' <summary>
    ''' Pending relay server address and port, compared in WriteSetting with MIPaddress and MidPort;
    ''' m_LTwrite above is compared with LanTrans.
    ''' </summary>
    Private m_MIPaddressWrite As String
    Private m_MTWrite As Integer
    ''' <summary>Settings read from Current.sdm while no station is connected (view only).</summary>
    Private m_fileCradle As CradleGX3R
    ''' <summary>
    ''' Kept in a field because Closing shows it and tmrSave_Tick, which runs later, disposes of it.
    ''' </summary>
    Private m_fmWaiting As frmWaiting

    ''' <summary>The station on m_port, or the settings read from the file.</summary>
    Private Function GetCradle() As CradleGX3R
        ' Once file settings are loaded they take precedence over any station on m_port, so the
        ' pages show the file's values and Closing never writes them.
        If m_fileCradle IsNot Nothing Then Return m_fileCradle
        ' TryCast yields Nothing when the port has no cradle or it is not a CradleGX3R; every
        ' caller then exits without touching the controls.
        Return TryCast(g_Cradles.CradleByPort(m_port), CradleGX3R)
    End Function

    ''' <summary>
    ''' Reads the settings saved in the file as "Property=Value" lines, one per CradleGX3R property
    ''' (e.g. "AutoBump=1", "IPaddress=192.168.0.10"), and shows them. Unknown lines are skipped.
    ''' </summary>
    Private Sub SDMfileRead(ByVal path As String)
        ' A fresh object replaces earlier file settings, so properties absent from the file keep
        ' the defaults of CradleGX3R(0).
        m_fileCradle = New CradleGX3R(0)
        If System.IO.File.Exists(path) Then
            For Each line As String In System.IO.File.ReadAllLines(path)
                ' InStr is 1-based: a line with no "=" gives 0 and one starting with "=" gives 1,
                ' and both are skipped because the property name would be empty.
                Dim i As Integer = InStr(line, "=")
                If i > 1 Then
                    Try
                        ' For " AutoBump = 1 " the "=" is at position 11, so the trimmed name is
                        ' "AutoBump" and the trimmed value "1"; CallByName with Let assigns the
                        ' property named by the text, converting the string.
                        CallByName(m_fileCradle, Trim(Mid(line, 1, i - 1)), CallType.Let, Trim(Mid(line, i + 1)))
                    Catch ex As Exception
                        ' An unknown property name or a value that cannot be converted throws; the
                        ' line is only logged and reading goes on with the next one.
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, path & ": " & line)
                    End Try
                End If
            Next
        End If
        ' The pages are shown even when the file does not exist, and then show the defaults.
        Call BumpCalPageShow()
        Call etcPageShow()
        Call InternalPageShow()
        Call AutomaticPageShow()
        MailInitSetting()
        NetTimeInitSetting()
        MidServerInitSetting()
    End Sub

    ''' <summary>
    ''' Assigning a Value outside Minimum..Maximum throws, so the value is clamped first; a -1 "not
    ''' read" below Minimum shows as Minimum.
    ''' </summary>
    Private Shared Sub SetNud(ByVal nud As NumericUpDown, ByVal value As Integer)
        nud.Value = Math.Max(nud.Minimum, Math.Min(nud.Maximum, value))
    End Sub

    ''' <summary>
    ''' Gives the 1/0 form that the cradle's flag properties use, so a box can be compared with and
    ''' written to them.
    ''' </summary>
    Private Shared Function Flag(ByVal chk As CheckBox) As Integer
        Return IIf(chk.Checked, 1, 0)
    End Function

    '----------------------------------------------------------------------
    'name:Bump test / calibration page
    '----------------------------------------------------------------------
    Private Sub BumpCalPageShow()
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        ' Assigning Checked or Value here raises the change handlers, which call SetModify;
        ' m_IsModify stays untouched only while m_DoNotExec is True. A stored value other than 1
        ' unchecks the box.
        chkAutoBump.Checked = (cradle.AutoBump = 1)
        chkFastBump.Checked = (cradle.FastBump = 1)
        chkAutoBumpPast.Checked = (cradle.AutoBumpPastDue = 1)
        chkAutoCalibration.Checked = (cradle.AutoCalibration = 1)
        chkAutoCalPast.Checked = (cradle.AutoCalPastDue = 1)
        chkManualCal.Checked = (cradle.ManualCal = 1)
        ' T2: gas 2 and 3 open times, calibration first, then bump test (-1 = not read).
        SetNud(nudCalGas2, cradle(0))
        SetNud(nudCalGas3, cradle(1))
        SetNud(nudBumpGas2, cradle(2))
        SetNud(nudBumpGas3, cradle(3))
        ' Set here because CheckedChanged does not fire when Checked keeps its value, which would
        ' leave Enabled stale.
        chkAutoBumpPast.Enabled = chkAutoBump.Checked
        chkAutoCalPast.Enabled = chkAutoCalibration.Checked
    End Sub

    '----------------------------------------------------------------------
    'name:Password page
    '----------------------------------------------------------------------
    Private Sub etcPageShow()
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        chkPassword.Checked = (cradle.PasswordOnOff = 1)
        ' Trimmed because WriteSetting compares the trimmed stored password with this text; an
        ' untouched box then counts as unchanged.
        txtPassword.Text = Trim(cradle.Password)
        txtPassword.Enabled = chkPassword.Checked
    End Sub

    '----------------------------------------------------------------------
    'name:Network page
    '----------------------------------------------------------------------
    Private Sub InternalPageShow()
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        rdoON.Checked = (cradle.DHCP = 1)
        ' Set as the inverse so exactly one button is checked; any DHCP value other than 1 shows
        ' as off.
        rdoOff.Checked = Not rdoON.Checked
        txtIP.Text = cradle.IPaddress
        txtSubnet.Text = cradle.Subnetmusk
        txtDGateway.Text = cradle.DefaultGateway
        SetAddressEnabled()
    End Sub

    ''' <summary>The fixed addresses apply only while DHCP is off.</summary>
    Private Sub SetAddressEnabled()
        ' Disabled boxes keep their text, and WriteSetting still writes an address that differs,
        ' even with DHCP on.
        txtIP.Enabled = rdoOff.Checked
        txtSubnet.Enabled = rdoOff.Checked
        txtDGateway.Enabled = rdoOff.Checked
    End Sub

    '----------------------------------------------------------------------
    'name:Automatic download page
    '----------------------------------------------------------------------
    Private Sub AutomaticPageShow()
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        ' Item 0 is OFF (DF = 0); the others are the download types (AS) 0, 1, 2.
        If cradle.AutoDownload = 0 Then
            cmbAutomatic.SelectedIndex = 0
        Else
            ' Type n goes to item n + 1, clamped to the items present: with four items, AutoType 1
            ' gives index 2, AutoType 5 gives index 3 and -1 gives index 1.
            cmbAutomatic.SelectedIndex = Math.Max(0, Math.Min(cmbAutomatic.Items.Count - 2, cradle.AutoType)) + 1
        End If
        SetNud(nudCycle, cradle.DownloadCycle)
        ' The hour is clamped to 0..23 and the minute to 0..59 so that AddHours and AddMinutes
        ' cannot move the picker off today; an hour of 25 would otherwise show 1:00 tomorrow.
        dtpAutoTime.Value = Today.AddHours(Math.Max(0, Math.Min(23, cradle.AutoTime.Data1))).AddMinutes(Math.Max(0, Math.Min(59, cradle.AutoTime.Data2)))
        ' AW: seven flags, Monday first.
        Dim days() As String = Split(cradle.AutoWeekly & "", ",")
        ' Rebuilt on each call so that showing the page again does not add a second set of rows.
        dgvWeekly.Rows.Clear()
        For i As Integer = 0 To 6
            ' DayNames starts at Sunday, so (i + 1) Mod 7 maps row 0 to Monday (1) and row 6 to
            ' Sunday (0).
            Dim dayName As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames((i + 1) Mod 7)
            ' A flag missing from a short list, or any value other than 1, shows OFF.
            dgvWeekly.Rows.Add(dayName, IIf(i < days.Length AndAlso Val(days(i)) = 1, "ON", "OFF"))
        Next
        SetDownloadEnabled()
    End Sub

    Private Sub SetDownloadEnabled()
        ' Item 0 turns every download control off; item 1 enables only the cycle; items 2 and 3
        ' enable the time; only item 3 enables the weekly grid.
        pnlDownloadInterval.Enabled = (cmbAutomatic.SelectedIndex > 0)
        nudCycle.Enabled = (cmbAutomatic.SelectedIndex = 1)
        dtpAutoTime.Enabled = (cmbAutomatic.SelectedIndex >= 2)
        dgvWeekly.Enabled = (cmbAutomatic.SelectedIndex = 3)
    End Sub

    ''' <summary>The AW text of the grid, e.g. "1,1,1,1,1,0,0".</summary>
    Private Function WeeklyText() As String
        Dim s As String = ""
        For Each row As DataGridViewRow In dgvWeekly.Rows
            ' Rows are read in grid order, Monday first as AutomaticPageShow fills them, so the
            ' text keeps the AW order; any cell other than "ON" gives 0, e.g. rows ON, OFF give
            ' "1,0".
            s &= IIf(s = "", "", ",") & IIf(CStr(row.Cells(Enable.Index).Value) = "ON", "1", "0")
        Next
        Return s
    End Function

    '----------------------------------------------------------------------
    'name:Mail Init
    '----------------------------------------------------------------------
    Private Sub MailInitSetting()
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        ' The dialogs edit these pending fields; WriteSetting later compares them with the
        ' cradle's own MailSetting and MailFromTo.
        m_mailWrite = cradle.MailSetting
        m_FromToWrite = cradle.MailFromTo
    End Sub

    Private Sub MailDispSetting()
        ' Filled from the pending fields rather than the cradle, so reopening the dialog shows
        ' edits accepted earlier but not yet written.
        With m_mailForm
            .chkSendMail.Checked = m_mailWrite.SendMail
            .chkOnlyFail.Checked = m_mailWrite.OnlyFail
            .txtIP.Text = m_mailWrite.ServerIP
            .txtDomain.Text = Trim(m_mailWrite.SeverDomain)
            .txtFrom.Text = Trim(m_FromToWrite.SendFrom)
            .txtTo.Text = Trim(m_FromToWrite.SendTo)
            .TimeZone = m_mailWrite.TimeZone
        End With
    End Sub

    ''' <summary>
    ''' Called only after the dialog returns OK, so Cancel leaves the pending fields as they were.
    ''' </summary>
    Private Sub MailEditSetting()
        With m_mailForm
            m_mailWrite.SendMail = .chkSendMail.Checked
            m_mailWrite.OnlyFail = .chkOnlyFail.Checked
            m_mailWrite.ServerIP = .txtIP.Text
            m_mailWrite.SeverDomain = .txtDomain.Text
            m_FromToWrite.SendFrom = .txtFrom.Text
            m_FromToWrite.SendTo = .txtTo.Text
            m_mailWrite.TimeZone = .TimeZone
        End With
    End Sub

    '----------------------------------------------------------------------
    'name:NetTime setting edit (the reverse of NetTimeDispSetting, which fills the hour and minute by Text)
    '----------------------------------------------------------------------
    Private Sub NetTimeEditSetting()
        With m_NetTimeForm
            m_NetTimeWrite.Enabled = .chkNetTime.Checked
            m_NetTimeWrite.ServerIP = .txtIP.Text
            ' Builds a sign followed by a two-digit hour and minute: minus, 9 and 30 give "-0930".
            ' Val turns non-numeric text into 0.
            m_NetTimeWrite.TimeZone = IIf(.rdoPlus.Checked, "+", "-") & CInt(Val(.nudHour.Text)).ToString("00") & CInt(Val(.nudMin.Text)).ToString("00")
            ' Only the hour and minute of the picker are kept; its date is ignored.
            m_NetTimeWrite.hour = .dtpExecTime.Value.Hour
            m_NetTimeWrite.min = .dtpExecTime.Value.Minute
        End With
    End Sub

    ''' <summary>Keeps the first nonzero result.</summary>
    Private Shared Function FirstError(ByVal ret As Integer, ByVal newRet As Integer) As Integer
        ' FirstError(0, 5) is 5 and FirstError(5, 3) is still 5. Every write is attempted, but the
        ' first failure code is the one reported.
        Return IIf(ret <> 0, ret, newRet)
    End Function

    ''' <summary>Writes the bump test and calibration settings that differ from the station's.</summary>
    Private Function WriteBumpCal(ByVal cradle As CradleGX3R) As Integer
        Dim ret As Integer = 0
        With cradle
            If .AutoBump <> Flag(chkAutoBump) OrElse .FastBump <> Flag(chkFastBump) OrElse .AutoBumpPastDue <> Flag(chkAutoBumpPast) Then
                ' The command sends the whole bump test group, so fields without a control on this
                ' page are passed back as the cradle's current values.
                ret = FirstError(ret, .BumpSettingWrite(.BumpTestAirTime1, .BumpTestGasTime, .BumpTestAirTime2, .BumpTestThreshold, _
                    .BumpTestFail2Cal, Flag(chkFastBump), .CheckAlarmAfterBumpTest, Flag(chkAutoBumpPast), Flag(chkAutoBump)))
            End If
            If .AutoCalibration <> Flag(chkAutoCalibration) OrElse .AutoCalPastDue <> Flag(chkAutoCalPast) OrElse .ManualCal <> Flag(chkManualCal) Then
                ' Likewise for the calibration group: only the three check boxes come from the
                ' page.
                ret = FirstError(ret, .CalSettingWrite(.CalibrationAirTime1, .CalibrationGasTime, .CalibrationAirTime2, _
                    .CheckAlarmAfterCalibration, Flag(chkAutoCalPast), Flag(chkAutoCalibration), Flag(chkManualCal)))
            End If
            ' GasTime23Write sends all four times together, so a change in any one of them resends
            ' all four.
            If cradle(0) <> nudCalGas2.Value OrElse cradle(1) <> nudCalGas3.Value OrElse cradle(2) <> nudBumpGas2.Value OrElse cradle(3) <> nudBumpGas3.Value Then
                ret = FirstError(ret, .GasTime23Write(nudCalGas2.Value, nudCalGas3.Value, nudBumpGas2.Value, nudBumpGas3.Value))
            End If
        End With
        Return ret
    End Function

    ''' <summary>Writes every setting of the pages and dialogs that differs from the station's.</summary>
    Private Function WriteSetting(ByVal cradle As CradleGX3R) As Integer
        ' Bump and calibration settings are written first; a failure there is kept even though
        ' every later write still runs.
        Dim ret As Integer = WriteBumpCal(cradle)
        With cradle
            'Automatic download
            Dim auto As Integer = IIf(cmbAutomatic.SelectedIndex > 0, 1, 0)
            ' Item index minus one maps back to the type, so index 3 writes type 2; the type is
            ' written only while download is on.
            If .AutoDownload <> auto Then ret = FirstError(ret, .AutoDownloadWrite(auto))
            If auto = 1 AndAlso .AutoType <> cmbAutomatic.SelectedIndex - 1 Then ret = FirstError(ret, .AutoTypeWrite(cmbAutomatic.SelectedIndex - 1))
            ' The cycle and the time are written whenever they differ, even with download off.
            If .DownloadCycle <> nudCycle.Value Then ret = FirstError(ret, .DownloadCycleWrite(nudCycle.Value))
            If .AutoTime.Data1 <> dtpAutoTime.Value.Hour OrElse .AutoTime.Data2 <> dtpAutoTime.Value.Minute Then
                ret = FirstError(ret, .AutoTimeWrite(dtpAutoTime.Value.Hour, dtpAutoTime.Value.Minute))
            End If
            ' The stored text is compared verbatim, so a stored list that differs only in form,
            ' e.g. by spaces, is written again.
            If .AutoWeekly <> WeeklyText() Then ret = FirstError(ret, .AutoWeeklyWrite(WeeklyText()))
            'Network
            If .DHCP <> IIf(rdoON.Checked, 1, 0) Then ret = FirstError(ret, .DHCPWrite(IIf(rdoON.Checked, 1, 0)))
            If .IPaddress <> txtIP.Text Then ret = FirstError(ret, .IPaddressWrite(txtIP.Text))
            If .Subnetmusk <> txtSubnet.Text Then ret = FirstError(ret, .SubnetmuskWrite(txtSubnet.Text))
            If .DefaultGateway <> txtDGateway.Text Then ret = FirstError(ret, .DefaultGatewayWrite(txtDGateway.Text))
            'Password
            If .PasswordOnOff <> Flag(chkPassword) OrElse Trim(.Password) <> txtPassword.Text Then
                ' The flag and the password travel in one command, so a change to either sends
                ' both.
                ret = FirstError(ret, .PasswordSetWrite(Flag(chkPassword), txtPassword.Text))
            End If
            'Mail
            If .MailSetting.SendMail <> m_mailWrite.SendMail OrElse .MailSetting.OnlyFail <> m_mailWrite.OnlyFail _
            OrElse Trim(.MailSetting.SeverDomain) <> Trim(m_mailWrite.SeverDomain) OrElse .MailSetting.ServerIP <> m_mailWrite.ServerIP _
            OrElse .MailSetting.TimeZone <> m_mailWrite.TimeZone Then
                ' The mail block is written whole when any field differs; the domain is compared
                ' trimmed, as the dialog shows it.
                ret = FirstError(ret, .MailSettingWrite(m_mailWrite))
            End If
            ' From and To are written separately; the Boolean picks which of the two addresses the
            ' command sets.
            If Trim(.MailFromTo.SendFrom) <> Trim(m_FromToWrite.SendFrom) Then ret = FirstError(ret, .MailFromToWrite(False, Trim(m_FromToWrite.SendFrom)))
            If Trim(.MailFromTo.SendTo) <> Trim(m_FromToWrite.SendTo) Then ret = FirstError(ret, .MailFromToWrite(True, Trim(m_FromToWrite.SendTo)))
            'Net time
            If .NetTimeSetting.Enabled <> m_NetTimeWrite.Enabled OrElse .NetTimeSetting.ServerIP <> m_NetTimeWrite.ServerIP _
            OrElse .NetTimeSetting.TimeZone <> m_NetTimeWrite.TimeZone OrElse .NetTimeSetting.hour <> m_NetTimeWrite.hour _
            OrElse .NetTimeSetting.min <> m_NetTimeWrite.min Then
                ' The net time block is likewise written whole when any of its five fields
                ' differs.
                ret = FirstError(ret, .NetTimeSettingWrite(m_NetTimeWrite))
            End If
            'LAN transfer
            If .LanTrans <> m_LTwrite Then ret = FirstError(ret, .LanTransWrite(m_LTwrite))
            If .MIPaddress <> m_MIPaddressWrite Then ret = FirstError(ret, .MIPaddressWrite(m_MIPaddressWrite))
            If .MidPort <> m_MTWrite Then ret = FirstError(ret, .MidPortWrite(m_MTWrite))
        End With
        Return ret
    End Function

    Private Sub SetModify()
        ' While m_DoNotExec is True, changes made by code filling the controls do not count as
        ' edits.
        If m_DoNotExec Then Exit Sub
        m_IsModify = True
    End Sub

#Region "Event"
    Private Sub frmSDMConfig_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' Settings read from the file have no station to go to.
        If m_IsModify = False OrElse m_fileCradle IsNot Nothing Then Exit Sub
        Dim cradle As CradleGX3R = GetCradle()
        If cradle Is Nothing Then Exit Sub

        ' No lets the window close without writing; Cancel keeps it open; Yes keeps it open for
        ' now and starts the save.
        Dim ret As DialogResult = MessageBox.Show(g_ClsAppMessage.GetMessage("Message005"), Application.ProductName, _
                                                  MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        If ret = Windows.Forms.DialogResult.No Then Exit Sub
        ' Set for both Yes and Cancel; after Yes, tmrSave_Tick closes the window itself once the
        ' writes are done.
        e.Cancel = True
        If ret = Windows.Forms.DialogResult.Cancel Then Exit Sub

        ' The writes run from tmrSave, with polling stopped and the waiting form shown; it closes the window.
        Me.Validate()
        cradle.EnablePolling = False
        ' The timer lets this handler return and the waiting form appear before the writes, which
        ' block the UI thread.
        m_fmWaiting = New frmWaiting
        Me.AddOwnedForm(m_fmWaiting)
        m_fmWaiting.Show()
        tmrSave.Enabled = True
    End Sub

    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Dim cradle As CradleGX3R = Nothing
        Try
            ' Stopped first so that the save runs once even if it outlasts the timer interval.
            tmrSave.Enabled = False
            cradle = GetCradle()
            g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), m_port, "", ""))
            Dim ret As Integer = 0
            ' Without a station nothing is written and ret stays 0.
            If cradle IsNot Nothing Then ret = WriteSetting(cradle)
            If chkDuplicate.Checked Then
                ' The bump test and calibration settings also go to every other SDM-3R.
                For i As Integer = 0 To g_Cradles.Count - 1
                    ' Only CradleGX3R entries other than the current one qualify; each has polling
                    ' off only during its own write.
                    Dim other As CradleGX3R = TryCast(g_Cradles(i), CradleGX3R)
                    If other IsNot Nothing AndAlso other IsNot cradle Then
                        other.EnablePolling = False
                        ret = FirstError(ret, WriteBumpCal(other))
                        other.EnablePolling = True
                    End If
                Next
            End If
            ' Disposed before any message box, so the waiting form is not left over it.
            m_fmWaiting.Dispose()
            If ret <> 0 Then
                MessageBox.Show(g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_port, "", ""), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), m_port, "", ""))
            End If
            ' Cleared so that the Close below passes through Closing without asking again.
            m_IsModify = False
            Me.Close()
        Catch ex As Exception
            ' After an exception the window stays open with m_IsModify still set, so closing it
            ' asks again.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, so polling stopped by Closing is always resumed.
            If cradle IsNot Nothing Then cradle.EnablePolling = True
        End Try
    End Sub

    Private Sub btnMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMail.Click
        MailDispSetting()
        ' Only OK applies the dialog's values to the pending fields and marks the window as
        ' changed.
        If m_mailForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            MailEditSetting()
            SetModify()
        End If
    End Sub

    Private Sub btnNetTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNetTime.Click
        NetTimeDispSetting()
        If m_NetTimeForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            NetTimeEditSetting()
            SetModify()
        End If
    End Sub

    Private Sub btnLanTrans_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLanTrans.Click
        MidServerDispSetting()
        If m_MidServerForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            MidServerEditSetting()
            SetModify()
        End If
    End Sub

    Private Sub chkAutoBump_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoBump.CheckedChanged
        chkAutoBumpPast.Enabled = chkAutoBump.Checked
        SetModify()
    End Sub

    Private Sub chkAutoCalibration_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoCalibration.CheckedChanged
        chkAutoCalPast.Enabled = chkAutoCalibration.Checked
        SetModify()
    End Sub

    Private Sub chk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoBumpPast.CheckedChanged, _
            chkAutoCalPast.CheckedChanged, chkFastBump.CheckedChanged, chkManualCal.CheckedChanged, _
            nudBumpGas2.ValueChanged, nudBumpGas3.ValueChanged, nudCalGas2.ValueChanged, nudCalGas3.ValueChanged, _
            nudCycle.ValueChanged, dtpAutoTime.ValueChanged, txtPassword.TextChanged, _
            txtIP.TextChanged, txtSubnet.TextChanged, txtDGateway.TextChanged
        SetModify()
    End Sub

    Private Sub dgvWeekly_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvWeekly.CellValueChanged
        SetModify()
    End Sub

    Private Sub chkPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPassword.CheckedChanged
        txtPassword.Enabled = chkPassword.Checked
        SetModify()
    End Sub

    Private Sub cmbAutomatic_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAutomatic.SelectedIndexChanged
        SetDownloadEnabled()
        SetModify()
    End Sub

    Private Sub rdoDHCP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoON.CheckedChanged, rdoOff.CheckedChanged
        SetAddressEnabled()
        SetModify()
    End Sub

    Private Sub txtAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP.KeyPress, txtSubnet.KeyPress, txtDGateway.KeyPress
        ' Digits, dots and backspace only; pasted text is put right on Validated.
        If Not (e.KeyChar = vbBack OrElse (e.KeyChar >= "0" And e.KeyChar <= "9") OrElse e.KeyChar = ".") Then
            ' Setting KeyChar to ChrW(0) makes the text box ignore the key.
            e.KeyChar = ChrW(0)
        End If
    End Sub

    Private Sub txtAddress_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP.Validated, txtSubnet.Validated, txtDGateway.Validated
        ' As in frmMidServer: four octets of at most 255; an address (not the mask) starts with 1 to 223.
        If sender.Text = "" Then
            sender.Text = "0.0.0.0"
            Exit Sub
        End If
        ' Appending "..." guarantees at least four parts: "10.1" becomes "10.1...", split into 10,
        ' 1 and empty parts, and Val of an empty part is 0, giving 10.1.0.0.
        Dim s() As String = Split(sender.Text & "...", ".")
        Dim ip(3) As Integer
        For i As Integer = 0 To 3
            ' Val reads leading digits only, so "300x" gives 300, which is then capped to 255.
            ip(i) = Math.Min(255, Val(s(i)))
        Next
        If sender IsNot txtSubnet Then ip(0) = Math.Max(1, Math.Min(223, ip(0)))
        sender.Text = ip(0) & "." & ip(1) & "." & ip(2) & "." & ip(3)
    End Sub
#End Region

End Class
