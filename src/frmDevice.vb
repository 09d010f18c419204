''' <summary>
''' The EAGLE2 instrument window; the other models' windows (frmDevice2012, frmDevice2009,
''' frmDeviceCX2, frmDevice03) derive from it and name their own settings (InitSettings), tables
''' (SettingTables) and writes (WriteSettings). It shows the settings the program stored for record
''' m_ID at the instrument's download (IDS and the model's setting tables). In edit mode OK writes
''' the settings the user changed to the docked instrument through the model's Write methods,
''' reads each back, stores the instrument as a new record (InsertDeviceLog) and shows that record.
''' </summary>
Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The six header boxes are filled by RefreshDevice from result columns 0 to 5 of IDS.
    ''' </summary>
    Friend WithEvents txtHeaderModel As New TextBox With {.Location = New Point(90, 12), .Size = New Size(145, 20), .ReadOnly = True}
    Friend WithEvents txtHeaderSerialNo As New TextBox With {.Location = New Point(323, 12), .Size = New Size(145, 20), .ReadOnly = True}
    Friend WithEvents txtHeaderStationID As New TextBox With {.Location = New Point(90, 40), .Size = New Size(145, 20), .ReadOnly = True}
    Friend WithEvents txtHeaderUserID As New TextBox With {.Location = New Point(323, 40), .Size = New Size(145, 20), .ReadOnly = True}
    Friend WithEvents txtHeaderDateTime As New TextBox With {.Location = New Point(90, 68), .Size = New Size(145, 20), .ReadOnly = True}
    Friend WithEvents txtHeaderLoadDate As New TextBox With {.Location = New Point(323, 68), .Size = New Size(145, 20), .ReadOnly = True}
    ''' <summary>Holds a label and a control per setting; enabled by ToEditMode.</summary>
    Friend WithEvents pnlSetting As New Panel With {.Location = New Point(12, 100), .Size = New Size(456, 430), .AutoScroll = True, .BorderStyle = BorderStyle.FixedSingle, .Enabled = False}
    ''' <summary>
    ''' OK is enabled only by ToEditMode. Closed also reads its state to decide whether to turn the
    ''' main window's polling back on.
    ''' </summary>
    Friend WithEvents btnOK As New Button With {.Location = New Point(302, 540), .Size = New Size(80, 26), .Text = "OK", .Enabled = False}
    Friend WithEvents btnCancel As New Button With {.Location = New Point(388, 540), .Size = New Size(80, 26), .Text = "Cancel"}
    ''' <summary>
    ''' The timer fires once and turns itself off, so the device write runs after OK's click handler
    ''' has returned and the wait box has been drawn.
    ''' </summary>
    Friend WithEvents tmrSave As New Timer With {.Interval = 100}

    ''' <summary>
    ''' This is the IDS record on display; ReloadDevice replaces it with the record stored after a
    ''' write.
    ''' </summary>
    Protected m_ID As Integer
    ''' <summary>
    ''' Set by SettingChanged and cleared by RefreshDevice. OK and Closing read it to decide whether
    ''' to write to the instrument or ask the user.
    ''' </summary>
    Private m_IsModify As Boolean = False
    ''' <summary>
    ''' Stays False while RefreshDevice fills the controls, so values set by code are not counted as
    ''' user changes.
    ''' </summary>
    Private m_DoneFormLoad As Boolean = False
    ''' <summary>
    ''' Created by btnOK_Click and disposed by tmrSave_Tick.
    ''' </summary>
    Private m_fmWaiting As frmWaiting
    ''' <summary>Setting controls by column name, in the order they were added.</summary>
    Private m_Settings As New Dictionary(Of String, Control)
    ''' <summary>Columns the user changed since the record was shown.</summary>
    Private m_Changed As New HashSet(Of String)

    Public Sub New(ByVal id As Integer)
        m_ID = id
        Me.ClientSize = New Size(480, 578)
        Me.MinimumSize = Me.Size
        Me.StartPosition = FormStartPosition.CenterScreen
        Dim captions() As String = {"Model", "Serial No.", "Station ID", "User ID", "Date/Time", "Load Date"}
        For i As Integer = 0 To 5
            ' Lays the captions out in two columns: i Mod 2 picks the column and i \ 2 picks the
            ' row. For example, i = 3 ("User ID") is placed at x 245, y 43.
            Me.Controls.Add(New Label With {.Text = captions(i), .Location = New Point(12 + (i Mod 2) * 233, 15 + (i \ 2) * 28), .AutoSize = True})
        Next
        Me.Controls.AddRange(New Control() {txtHeaderModel, txtHeaderSerialNo, txtHeaderStationID, txtHeaderUserID, _
                                            txtHeaderDateTime, txtHeaderLoadDate, pnlSetting, btnOK, btnCancel})
        Me.CancelButton = btnCancel
        ' Runs in the constructor, so the setting rows and m_Settings exist before Load builds its
        ' query from them.
        InitSettings()
    End Sub

#Region " Per model "
    ''' <summary>EAGLE2: the settings of SETUP, CAT_ALARM and GASNAME the window shows and writes.</summary>
    Protected Overridable Sub InitSettings()
        ' The order of the Add calls sets both the row order in the panel and the order of the
        ' query columns that RefreshDevice reads from index 6 on.
        AddNum("CAL_LIMIT", "Calibration interval (days)", 0, 365)
        AddList("CAL_REMINDER", "Calibration reminder", "Off", "On")
        AddPastDue("CAL_PAST_DUE_ACT", "Calibration past due")
        AddList("ALARM_PATTERN", "Alarm latching", "On", "Off")
        AddList("AUTO_ZERO", "Auto zero", "Enable", "Disable")
        AddList("LUNCH_BREAK", "Lunch break", "On", "Off")
        AddNum("BACKLIGHT_TIME", "Backlight time", 0, 255)
        AddNum("CONTRAST", "LCD contrast", 0, 255)
        AddList("OXY_ALARM_TYPE", "Oxygen alarm type", "Intermittent", "Continuous", "Off")
        AddList("OXY_INERT", "Inert mode", "Off", "On")
        ' With one decimal place, AddNum sets the step to 0.1.
        AddNum("OXY_INERT_1", "Inert 1st alarm (%)", 0, 125, 1)
        AddNum("OXY_INERT_2", "Inert 2nd alarm (%)", 0, 125, 1)
        AddList("CAT_OTHER_SELECT", "Combustible other gas", "Off", "On")
    End Sub

    ''' <summary>The model's setting tables, joined to IDS by ID.</summary>
    Protected Overridable ReadOnly Property SettingTables() As String()
        Get
            ' Setting columns are selected without a table name, so each must exist in exactly one
            ' of these tables.
            Return New String() {"SETUP", "CAT_ALARM", "GASNAME"}
        End Get
    End Property

    ''' <summary>EAGLE2: writes the changed settings and reads each back. 0, or the failed call's code.</summary>
    Protected Overridable Function WriteSettings(ByVal dev As BaseDevice) As Integer
        ' A device that is not an EAGLE2 makes DirectCast throw; SettingDeviceAndInsertDeviceLog
        ' catches that and returns -1.
        Dim d As EAGLE2 = DirectCast(dev, EAGLE2)
        ' Each later call runs only while r is still 0, so the first failing write or read stops
        ' the chain and its code is returned. V is evaluated inside the lambda, so it is read only
        ' for settings that are actually sent.
        Dim r As Integer = Send("CAL_LIMIT", Function() d.CalibrationIntervalWrite(V("CAL_LIMIT")), AddressOf d.CalibrationIntervalRead)
        If r = 0 Then r = Send("CAL_REMINDER", Function() d.CalibrationReminderWrite(V("CAL_REMINDER")), AddressOf d.CalibrationReminderRead)
        If r = 0 Then r = Send("CAL_PAST_DUE_ACT", Function() d.CalibrationPeriodCheckMethodWrite(V("CAL_PAST_DUE_ACT")), AddressOf d.CalibrationPeriodCheckMethodRead)
        If r = 0 Then r = Send("ALARM_PATTERN", Function() d.AlarmPatternWrite(V("ALARM_PATTERN")), AddressOf d.AlarmPatternRead)
        If r = 0 Then r = Send("AUTO_ZERO", Function() d.AutoZeroWrite(V("AUTO_ZERO")), AddressOf d.AutoZeroRead)
        If r = 0 Then r = Send("LUNCH_BREAK", Function() d.LaunchBreakOnOffWrite(V("LUNCH_BREAK")), AddressOf d.LaunchBreakOnOffRead)
        If r = 0 Then r = Send("BACKLIGHT_TIME", Function() d.LCDBacklightTimeWrite(V("BACKLIGHT_TIME")), AddressOf d.LCDBacklightTimeRead)
        If r = 0 Then r = Send("CONTRAST", Function() d.LCDContrastWrite(V("CONTRAST")), AddressOf d.LCDContrastRead)
        If r = 0 Then r = Send("OXY_ALARM_TYPE", Function() d.OxyAlarmTypeWrite(V("OXY_ALARM_TYPE")), AddressOf d.OxyAlarmTypeRead)
        If r = 0 Then r = Send("OXY_INERT", Function() d.InertOnOffWrite(V("OXY_INERT")), AddressOf d.InertOnOffRead)
        If r = 0 Then r = Send("OXY_INERT_1", Function() d.Inert1stWrite(V("OXY_INERT_1")), AddressOf d.Inert1stRead)
        If r = 0 Then r = Send("OXY_INERT_2", Function() d.Inert2ndWrite(V("OXY_INERT_2")), AddressOf d.Inert2ndRead)
        If r = 0 Then r = Send("CAT_OTHER_SELECT", Function() d.isCATOtherWrite(V("CAT_OTHER_SELECT")), AddressOf d.isCATOtherRead)
        Return r
    End Function
#End Region

#Region " Settings "
    ''' <summary>A setting chosen from a list; the stored value is the item's index.</summary>
    Protected Sub AddList(ByVal column As String, ByVal caption As String, ByVal ParamArray items() As String)
        ' DropDownList allows only the listed items, so the index stored in the record always
        ' matches an item or is -1.
        Dim cmb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
        cmb.Items.AddRange(items)
        ' The lambda captures column, so each control reports its own column to SettingChanged.
        AddHandler cmb.SelectedIndexChanged, Sub() SettingChanged(column)
        AddSetting(column, caption, cmb)
    End Sub

    ''' <summary>A setting chosen from fixed numbers; the stored value is the number itself.</summary>
    Protected Sub AddValues(ByVal column As String, ByVal caption As String, ByVal ParamArray values() As String)
        AddList(column, caption, values)
        ' The "values" Tag makes V and RefreshDevice treat the item text as the stored number. For
        ' example, with items "5", "10", "15" and a stored 10, IndexOf("10") selects item 1 and V
        ' returns 10.
        m_Settings(column).Tag = "values"
    End Sub

    ''' <summary>What the instrument does past a due date (0, 1, 2), named as the main window's list names it.</summary>
    Protected Sub AddPastDue(ByVal column As String, ByVal caption As String)
        ' The three messages sit at indices 0, 1 and 2, which are the values stored in the record.
        AddList(column, caption, g_ClsAppMessage.GetMessage("String221"), g_ClsAppMessage.GetMessage("String222"), g_ClsAppMessage.GetMessage("String223"))
    End Sub

    ''' <summary>A number between min and max, with the given decimal places.</summary>
    Protected Sub AddNum(ByVal column As String, ByVal caption As String, ByVal min As Decimal, ByVal max As Decimal, Optional ByVal places As Integer = 0)
        Dim nud As New NumericUpDown With {.Minimum = min, .Maximum = max, .DecimalPlaces = places, .Width = 100}
        ' The step becomes one unit of the last decimal place; for example, places 2 gives 0.01.
        ' With 0 places the default step of 1 stays.
        If places > 0 Then nud.Increment = CDec(10 ^ -places)
        AddHandler nud.ValueChanged, Sub() SettingChanged(column)
        AddSetting(column, caption, nud)
    End Sub

    ''' <summary>A text of at most maxLength characters.</summary>
    Protected Sub AddText(ByVal column As String, ByVal caption As String, ByVal maxLength As Integer)
        Dim txt As New TextBox With {.MaxLength = maxLength, .Width = 100}
        AddHandler txt.TextChanged, Sub() SettingChanged(column)
        AddSetting(column, caption, txt)
    End Sub

    Private Sub AddSetting(ByVal column As String, ByVal caption As String, ByVal ctl As Control)
        ' Each row is 28 pixels below the last. For example, the third setting (Count 2) sits at y
        ' 64, and its label is 3 pixels lower so the text lines up with the control.
        Dim y As Integer = 8 + m_Settings.Count * 28
        pnlSetting.Controls.Add(New Label With {.Text = caption, .Location = New Point(8, y + 3), .Size = New Size(240, 20)})
        ctl.Location = New Point(256, y)
        pnlSetting.Controls.Add(ctl)
        ' Dictionary.Add throws on a repeated column, so each column can appear only once per
        ' window.
        m_Settings.Add(column, ctl)
    End Sub

    Private Sub SettingChanged(ByVal column As String)
        ' Changes made while the record is loading are ignored.
        If Not m_DoneFormLoad Then Exit Sub
        m_Changed.Add(column)
        m_IsModify = True
    End Sub

    ''' <summary>The value on screen of a setting: list index, number or text.</summary>
    Protected Function V(ByVal column As String) As Object
        Dim ctl As Control = m_Settings(column)
        If TypeOf ctl Is ComboBox AndAlso "values".Equals(ctl.Tag) Then Return CInt(CType(ctl, ComboBox).SelectedItem)
        ' An empty selection gives -1.
        If TypeOf ctl Is ComboBox Then Return CType(ctl, ComboBox).SelectedIndex
        If TypeOf ctl Is NumericUpDown Then Return CType(ctl, NumericUpDown).Value
        Return ctl.Text
    End Function

    ''' <summary>
    ''' When the user changed one of the (comma-separated) columns, calls write and then read. 0, or
    ''' the first nonzero result.
    ''' </summary>
    Protected Function Send(ByVal columns As String, ByVal write As Func(Of Integer), ByVal read As Func(Of Integer)) As Integer
        Dim changed As Boolean = False
        ' One write call can cover several columns, e.g. "OXY_INERT_1,OXY_INERT_2"; a change to
        ' any of them sends the call.
        For Each column As String In columns.Split(","c)
            If m_Changed.Contains(column) Then changed = True
        Next
        ' An unchanged setting is not sent to the instrument and counts as success.
        If Not changed Then Return 0
        Dim ret As Integer = write()
        ' The read-back runs only after a successful write.
        If ret = 0 Then ret = read()
        Return ret
    End Function
#End Region

#Region " Form "
    Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_DoneFormLoad = False
        Me.Font = g_Setting.Font
        RefreshDevice()
        ' The window title is the serial number, so it is set after RefreshDevice has filled the
        ' header.
        Me.Text = txtHeaderSerialNo.Text
        m_DoneFormLoad = True
    End Sub

    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Asks with Message056 only when there are unsent changes; Cancel keeps the window open.
        If m_IsModify Then
            Dim msg As String = g_ClsAppMessage.GetMessage("Message056")
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
            Dim instrument As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            ' If the instrument with this serial number is still docked, its cradle's polling is
            ' turned back on; otherwise nothing is done.
            If instrument IsNot Nothing Then instrument.Cradle.EnablePolling = True
        End If
    End Sub

    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.Owner.RemoveOwnedForm(Me)
        ' Main polling is turned back on only for a window that was put in edit mode.
        If btnOK.Enabled = True Then
            g_MainForm.PollingEnable(True)
        End If
        ' Disposed here because the window is not reused after it closes.
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
#End Region

#Region " Public "
    Public Sub ToEditMode()
        ' OK is enabled even without parameter rights, so OK with no changes simply closes the
        ' window.
        If g_Setting.CanDeviceParameterSetting Then pnlSetting.Enabled = True
        btnOK.Enabled = True
    End Sub

    Public Sub ReloadDevice(ByVal id As Integer)
        m_ID = id
        ' Clearing the flag keeps the new record's values from counting as changes; RefreshDevice
        ' also clears m_Changed and m_IsModify.
        m_DoneFormLoad = False
        RefreshDevice()
        m_DoneFormLoad = True
    End Sub

    Public Sub CloseByDeviceEject()
        Dim MsgBuf As String
        Dim frmTimingDialog As frmTimingDialog

        ' The window is brought forward so the notice shows over it, then disabled.
        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If
        Me.Enabled = False

        ' The "10" in the message matches CloseSecond below, so the countdown text agrees with the
        ' auto-close.
        MsgBuf = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
        frmTimingDialog = New frmTimingDialog
        frmTimingDialog.Message1 = g_ClsAppMessage.GetMessage("Message041")
        frmTimingDialog.Message2 = MsgBuf
        frmTimingDialog.CloseSecond = 10
        frmTimingDialog.ShowDialog(Me)

        ' Cleared so Closing neither asks about the lost changes nor turns polling back on.
        m_IsModify = False
        ' Mono ignores Close on a disabled form.
        Me.Enabled = True
        Me.Close()
    End Sub
#End Region

#Region " Private "
    ''' <summary>Shows record m_ID: the IDS header and the model's settings.</summary>
    Private Sub RefreshDevice()
        Dim cn As General.OleDbCon = Nothing
        Dim dr As System.Data.Common.DbDataReader
        Try
            cn = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            ' For EAGLE2 the query reads "SELECT IDS.MODEL, ... IDS.LOAD_DATE, [CAL_LIMIT], ...
            ' [CAT_OTHER_SELECT] FROM IDS, SETUP, CAT_ALARM, GASNAME WHERE IDS.ID = @p0 AND IDS.ID
            ' = SETUP.ID AND ..."
            Dim strSql As String = "SELECT IDS.MODEL, IDS.SERIALNO, IDS.STATION, IDS.[USER], IDS.DATE_TIME, IDS.LOAD_DATE"
            For Each column As String In m_Settings.Keys
                strSql &= ", [" & column & "]"
            Next
            strSql &= " FROM IDS"
            For Each table As String In SettingTables
                strSql &= ", " & table
            Next
            strSql &= " WHERE IDS.ID = @p0"
            For Each table As String In SettingTables
                strSql &= " AND IDS.ID = " & table & ".ID"
            Next
            dr = cn.SelectSql(strSql, m_ID)
            ' No row for m_ID: the first GetValue throws and Message000 is shown.
            dr.Read()
            txtHeaderModel.Text = dr.GetValue(0)
            txtHeaderSerialNo.Text = dr.GetValue(1)
            txtHeaderStationID.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(2))
            txtHeaderUserID.Text = g_ClsStringHandler.DBNull2NullStr(dr.GetValue(3))
            txtHeaderDateTime.Text = Format(dr.GetValue(4), "G")
            txtHeaderLoadDate.Text = Format(dr.GetValue(5), "G")
            ' Columns 0 to 5 are the header, so the settings start at 6, in the same order the
            ' query listed them.
            Dim i As Integer = 6
            For Each ctl As Control In m_Settings.Values
                Dim value As Object = dr.GetValue(i)
                i += 1
                If TypeOf ctl Is ComboBox AndAlso "values".Equals(ctl.Tag) Then
                    ' A number the list does not have shows blank.
                    CType(ctl, ComboBox).SelectedIndex = CType(ctl, ComboBox).Items.IndexOf(CStr(g_ClsStringHandler.DBNull2Zero(value)))
                ElseIf TypeOf ctl Is ComboBox Then
                    ' A value the list does not have (-1: the model lacks the setting) shows blank.
                    Dim cmb As ComboBox = CType(ctl, ComboBox)
                    ' A DBNull value becomes 0. For example, 2 in a three-item list selects the
                    ' third item, while 3 or -1 leave the box blank.
                    Dim idx As Integer = CInt(g_ClsStringHandler.DBNull2Zero(value))
                    cmb.SelectedIndex = IIf(idx >= 0 And idx < cmb.Items.Count, idx, -1)
                ElseIf TypeOf ctl Is NumericUpDown Then
                    Dim nud As NumericUpDown = CType(ctl, NumericUpDown)
                    ' Values are clamped to the control's range, because NumericUpDown rejects
                    ' values outside it. For example, a stored 400 for CAL_LIMIT shows as 365, and
                    ' DBNull shows as 0.
                    nud.Value = Math.Min(nud.Maximum, Math.Max(nud.Minimum, CDec(g_ClsStringHandler.DBNull2Zero(value))))
                Else
                    ctl.Text = g_ClsStringHandler.DBNull2NullStr(value)
                End If
            Next
            dr.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cn IsNot Nothing Then cn.Disconnect()
        End Try
        ' Runs after a failure too, so a record that did not load never counts as modified.
        m_Changed.Clear()
        m_IsModify = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' With no changes, OK closes without touching the instrument.
            If Not m_IsModify Then
                Me.Close()
                Return
            End If
            Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            ' If the instrument is no longer docked, the eject notice is shown and the window
            ' closes.
            If dev Is Nothing Then
                CloseByDeviceEject()
                Return
            End If
            Dim ret As DialogResult = MessageBox.Show(g_ClsAppMessage.GetMessage("Message005"), Application.ProductName, _
                                                      MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            ' Cancel keeps editing. No discards the changes and closes without the Closing prompt.
            If ret = Windows.Forms.DialogResult.Cancel Then Return
            If ret = Windows.Forms.DialogResult.No Then
                m_IsModify = False
                Me.Close()
                Return
            End If
            ' The write runs when tmrSave fires, with the cradle's polling off and the wait box shown.
            dev.Cradle.EnablePolling = False
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            ' A single tick of tmrSave performs the write.
            tmrSave.Enabled = True
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Try
            ' The timer is stopped first so the write runs only once.
            tmrSave.Enabled = False
            Dim device As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", ""))
            Dim newID As Integer = -1
            Dim ret As Integer = -1
            ' The instrument may have been removed since OK was pressed; ret then stays -1 and
            ' Message061 is shown.
            If device IsNot Nothing Then ret = SettingDeviceAndInsertDeviceLog(device, newID)
            m_fmWaiting.Dispose()
            If device IsNot Nothing Then
                ' The auto power-off deadline is moved WaitingTimeForAutoPowerOff seconds past the
                ' write, and polling resumes whatever the result.
                device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                device.Cradle.EnablePolling = True
            End If
            If ret <> 0 Then
                ' -2 (a different unit is docked) shows Message059; any other nonzero result shows
                ' Message061.
                MessageBox.Show(g_ClsAppMessage.GetMessage(IIf(ret = -2, "Message059", "Message061")), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", ""))
                ' Shows the record just stored: what the instrument answered after the write.
                ReloadDevice(newID)
            End If
            ' The main window's list is refreshed on every result, including failure.
            g_MainForm.RefreshDeviceList()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the changed settings to dev, reads them back and stores dev as record newID. Returns 0,
    ''' -1 when a device call or the store fails, -2 when the docked unit's serial is not dev's.
    ''' </summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByVal dev As BaseDevice, ByRef newID As Integer) As Integer
        Dim con As General.OleDbCon = Nothing
        ' A failed serial-number read returns -1 before anything is written.
        If dev.SerialNumberRead() <> 0 Then Return -1
        ' A stored serial that differs from the one just read means another unit is docked, so
        ' nothing is written.
        If dev.SerialNo <> dev.SerialNumber.Read Then Return -2
        Try
            g_MainForm.WriteLogList(General.AppLog.EnumLogMode.CONNECT, "Write to " & Trim(dev.SerialNo) & " start")
            ' A write failure returns -1 without keeping WriteSettings' code; con is still Nothing
            ' at this point, so Finally has nothing to close.
            If WriteSettings(dev) <> 0 Then Return -1
            con = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            ' Taking the next record ID and advancing g_deviceID happen as one locked step, so two
            ' stores cannot get the same ID.
            SyncLock "<DB_PASSWORD>"
                newID = g_deviceID
                g_deviceID += 1
            End SyncLock
            ' A failed store returns -1; the ID taken above is not given back.
            If dev.InsertDeviceLog(1, newID, con, Now) <> 0 Then Return -1
            g_MainForm.WriteLogList(General.AppLog.EnumLogMode.CONNECT, "Write to " & Trim(dev.SerialNo) & " end")
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        Finally
            ' The connection is closed on every path once it exists.
            If con IsNot Nothing Then con.Disconnect()
        End Try
    End Function
#End Region

End Class
