' Runs gas calibration of docked devices, started by hand from the device list or automatically
' from devices already marked for calibration. ManualCalibration checks the selection and the
' cradles, marks devices CalibrationStandby, shows the gas dialogs and starts a background thread.
' The thread runs StartCalibrationProcess once, or repeatedly on the load-test interval.
' StartCalibrationProcess holds m_LockBGProcess for the whole run, reads the serial numbers in
' m_selectedDeviceIDAry, and hands UI changes back to the form thread through Invoke with
' BackProcess_ui.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Radio button that BackProcess_ui checks each time the form returns to standby.
    ''' </summary>
    Friend WithEvents rdoDetails As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Cleared when manual calibration marks devices, and set back to True only when that start is
    ''' cancelled.
    ''' </summary>
    Dim m_EnableAutoProcess As Boolean
    ''' <summary>
    ''' Lock object held by StartCalibrationProcess for its whole body, so two calibration runs from
    ''' different threads cannot overlap.
    ''' </summary>
    Dim m_LockBGProcess As New Object

    ''' <summary>
    ''' Thread for the current calibration command; it is marked as a background thread so it does
    ''' not keep the application alive on exit.
    ''' </summary>
    Dim m_CommandThread As System.Threading.Thread
    ''' <summary>
    ''' Serial numbers of the devices in the current run. ManualCalibration fills it from the list
    ''' selection and ExecuteAutoCalibration from standby devices; the calibration thread reads it
    ''' to re-mark devices and to run the alarm check.
    ''' </summary>
    Dim m_selectedDeviceIDAry As New ArrayList

#Region " Calibration Manual "

    ''' <summary>
    ''' Validates the selected rows, refuses model mixes and cradles whose lever check fails, then
    ''' marks the usable devices, asks for gas settings and starts the calibration thread.
    ''' </summary>
    Private Sub ManualCalibration()
        If lvwDevice.SelectedItems.Count = 0 Then
            Dim msg As String
            msg = g_ClsAppMessage.GetMessage("Message044")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Per-group counters for the model checks below; sn collects the cradle addresses whose
        ' lever check fails, separated by commas.
        Dim devCount As Integer = 0
        Dim DevCrx3 As Integer = 0
        Dim devgx3r As Integer = 0
        Dim lblText As String
        Dim separator As String = ""
        Dim devResult As Integer = 0
        Dim sn As String = ""

        'Check selected devices
        For Each lv As Object In lvwDevice.SelectedItems
            ' Rows whose serial number matches no docked device are skipped without error.
            Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(lv.SubItems(chdSerialNo.Index).Text)
            If Not Device Is Nothing Then
                If Device.Model = "CX-2" Then
                    devCount = devCount + 1
                ElseIf Device.Model = "GX-2009" Then
                    DevCrx3 = DevCrx3 + 1
                ElseIf Device.Model = "GX-2012" Then
                    DevCrx3 = DevCrx3 + 1
                ElseIf Device.Model = "GP-03" Or Device.Model = "HS-03" _
                        Or Device.Model = "CO-03" Or Device.Model = "OX-03" Then
                    devResult = devResult + 1
                    'Check Load30
                ElseIf Device.Model = "GX-3R" Or Device.Model = "GX-3R Pro" Then
                    devgx3r = devgx3r + 1
                    If Device.Model = "GX-3R" Then
                        'ADValueRead
                        Dim cra As CradleGX3R = CType(Device.Cradle, CradleGX3R)
                        ' The AD value read is issued on this cradle before its cover-lever status
                        ' string is fetched.
                        cra.ADValueRead()
                        'Get the coverlever status
                        Dim strLever As String
                        strLever = cra.CoverLever()
                        'Check if Load 30 is available for each selected device
                        If strLever.Substring(2, 1) <> "1" Then
                            sn = sn & separator & CStr(Device.Cradle.Address)
                            separator = ","
                        End If
                    End If
                End If
            End If
        Next
        ' Only one error is shown, in this priority: the first group mixed with the others, then
        ' the four-model group mixed with them, then the list of failing lever addresses.
        If devCount > 0 AndAlso (DevCrx3 > 0 Or devgx3r > 0) Then
            lblText = g_ClsStringHandler.FormatMessage( _
                               g_ClsAppMessage.GetMessage("Message644"), "CX-2", "", "")
            MessageBox.Show(lblText, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf devResult > 0 AndAlso (DevCrx3 > 0 Or devgx3r > 0) Then
            lblText = g_ClsStringHandler.FormatMessage( _
                               g_ClsAppMessage.GetMessage("Message644"), "03-Series", "", "")
            MessageBox.Show(lblText, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf sn <> "" Then
            lblText = g_ClsStringHandler.FormatMessage( _
                               g_ClsAppMessage.GetMessage("Message673"), sn, "", "")
            MessageBox.Show(lblText, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Every cradle, not only the selected ones, must accept a new action; one busy device
            ' cancels the whole start.
            For Each cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = cradle.Device

                'Check whether command can be started
                If Not Device Is Nothing Then
                    If Not canNewAction(Device) Then
                        Dim lblMessage As String
                        lblMessage = g_ClsAppMessage.GetMessage("Message052")
                        MessageBox.Show(lblMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
            Next

            Dim isCR3exist As Boolean = False
            For Each cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = cradle.Device

                If Not Device Is Nothing Then
                    If Device.Model = "EAGLE2" Then
                        isCR3exist = True
                    End If
                End If
            Next

            Dim cnt As Integer = 0
            Dim bStart As Boolean = False
            ' Each selected device that canAction accepts has its current status saved in intTmp
            ' and is set to CalibrationStandby. Rejected rows are deselected, so the serial-number
            ' capture below leaves them out.
            For Each lv As Object In lvwDevice.SelectedItems
                Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(lv.SubItems(chdSerialNo.Index).Text)

                If Not Device Is Nothing Then
                    If canAction(Device) Then
                        m_EnableAutoProcess = False
                        Device.intTmp = Device.Status
                        Device.Status = BaseDevice.EnumStatus.CalibrationStandby
                        bStart = True
                    Else
                        lv.Selected = False
                    End If
                End If
            Next

            If Not bStart Then
                Dim lblMessage As String
                lblMessage = g_ClsAppMessage.GetMessage("Message076")  'No device is selected to start test. 
                MessageBox.Show(lblMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Cancelling either dialog raises an error to reach the Catch. There, every selected
            ' device still in CalibrationStandby gets its saved status back, and auto processing
            ' is re-enabled.
            Try
                Dim rtn As DialogResult
                rtn = frmGas1Select.ShowDialog()
                If rtn = Windows.Forms.DialogResult.Cancel Then
                    Dim lblMessage As String
                    lblMessage = g_ClsAppMessage.GetMessage("Message571") 'Calibration canceled
                    Err.Raise(vbObjectError + 513, , lblMessage)
                End If

                rtn = frmGasGroup.ShowDialog()
                If rtn = Windows.Forms.DialogResult.Cancel Then
                    Dim lblMessage As String
                    lblMessage = g_ClsAppMessage.GetMessage("Message571") 'Calibration canceled
                    Err.Raise(vbObjectError + 513, , lblMessage)
                End If
            Catch ex As Exception
                For Each lv As Object In lvwDevice.SelectedItems
                    Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(lv.SubItems(chdSerialNo.Index).Text)

                    If Not Device Is Nothing Then
                        If Device.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                            Device.Status = Device.intTmp
                        End If
                    End If
                Next
                RefreshDeviceListStatus()
                m_EnableAutoProcess = True
                Exit Sub
            End Try

            'Check for purge condition
            PollingEnable(False)
            ' The purge dialog is shown only when g_SHisDryGasZero is not -1 and the last gas text
            ' contains both "CH4" and "vol%". Choosing Abort ends the start here.
            If g_SHisDryGasZero <> -1 AndAlso InStr(g_Setting.LastGas, "CH4") > 0 AndAlso InStr(g_Setting.LastGas, "vol%") > 0 Then
                Dim da As DialogResult
                da = frmGas2Purge.ShowDialog()
                If da = Windows.Forms.DialogResult.Abort Then
                    Exit Sub
                End If
            End If

            ' Captures the serial numbers of the rows still selected after the rejected ones were
            ' deselected.
            m_selectedDeviceIDAry.Clear()
            For i As Integer = 0 To lvwDevice.SelectedIndices.Count - 1
                m_selectedDeviceIDAry.Add(lvwDevice.SelectedItems(i).SubItems(chdSerialNo.Index).Text)
            Next

            ' The alternating routine is used only when the load-test interval is positive and
            ' alternation is on; otherwise the plain calibration loop runs.
            If g_LoadTestInterval > 0 And g_LoadTestAlternately Then
                m_CommandThread = New Thread(AddressOf ExecuteAlternately)
                m_CommandThread.Name = "ExecuteAlternatelyFromCal"
                m_CommandThread.IsBackground = True
                m_CommandThread.Start()
            Else
                m_CommandThread = New Thread(AddressOf ExecuteManualCalibration)
                m_CommandThread.Name = "ExecuteManualCalibration"
                m_CommandThread.IsBackground = True
                m_CommandThread.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first pass starts at once because the next start time begins at Now. After each run the
    ''' next start is set g_LoadTestInterval seconds later; for example, 600 waits ten minutes after
    ''' the run ends.
    ''' </summary>
    Private Sub ExecuteManualCalibration()
        Dim NextCalibrationStartTime As System.DateTime = Now
        Dim isCalibrationStart As Boolean = True
        Try
            Do
                If Now >= NextCalibrationStartTime Then
                    isCalibrationStart = True
                    Call StartCalibrationProcess()
                    NextCalibrationStartTime = Now.AddSeconds(g_LoadTestInterval)
                End If
                ' A negative interval ends the loop after the first run, so calibration happens
                ' once.
                If g_LoadTestInterval < 0 Then
                    Exit Do
                Else
                    ' Once after each run, the listed devices are put back into CalibrationStandby
                    ' for the next cycle; after that the loop only polls once a second.
                    If isCalibrationStart Then
                        isCalibrationStart = False
                        For i As Integer = 1 To m_selectedDeviceIDAry.Count
                            Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(CType(m_selectedDeviceIDAry(i - 1), String))
                            If Not Device Is Nothing Then
                                Device.Status = BaseDevice.EnumStatus.CalibrationStandby
                            End If
                        Next
                        Call RefreshDeviceListStatus()
                    End If
                    Thread.Sleep(1000)
                End If
            Loop
        Catch threadEx As ThreadAbortException
        Catch ex As Exception
            'AppLog
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' Other errors are logged with their stack trace, added to the log list and reported
            ' to the user; a thread abort is swallowed silently.
            Dim message As String = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, message)
            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub
#End Region

#Region " Calibration Auto "

    ''' <summary>
    ''' Builds the run list from every device already in CalibrationStandby and runs one
    ''' calibration. Errors are only logged here, with no message box.
    ''' </summary>
    Private Sub ExecuteAutoCalibration()

        Try
            m_selectedDeviceIDAry.Clear()

            For Each cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = cradle.Device

                If Not Device Is Nothing Then
                    If Device.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        m_selectedDeviceIDAry.Add(Device.SerialNo)
                    End If
                End If
            Next

            Call StartCalibrationProcess()

        Catch threadEx As ThreadAbortException
        Catch ex As Exception
            'AppLog
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim message As String = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, message)
        End Try
    End Sub

    Private Sub StartCalibrationProcess()
        ' This serialises calibration with any other code locking the same object.
        SyncLock m_LockBGProcess
            Dim alarmBase As DateTime
            Dim process As Integer

            Try
                ' Communication checks stay off for the run; the Finally block turns them back on.
                g_EnableComCheck = False
                Status = EnumStatus.CALIBRATION
                ' Status is already CALIBRATION, so BackProcess_ui locks the commands and menus on
                ' the UI thread.
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(1))
                StatusButtonText(1)
                ' A return of 0 means success; any other value means a cancel or an error.
                ' alarmBase is passed here and later handed to the alarm check.
                process = ExecuteCalibration(alarmBase)
                ' On failure, devices still in Calibration become CalibrationError, and every
                ' docked device gets an auto power-off time from the general waiting setting.
                If (process <> 0) Then
                    'If canccel or error, bring back to previous status
                    For Each cradle As BaseCradle In g_Cradles
                        Dim Device As BaseDevice = cradle.Device

                        If Not Device Is Nothing Then
                            If Device.Status = BaseDevice.EnumStatus.Calibration Then
                                Device.Status = BaseDevice.EnumStatus.CalibrationError
                            End If
                            Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                        End If
                    Next
                Else
                    'AutoPoweroff
                    If g_Setting.WaitingTimeForAutoPowerOffAfterSuccess <> 0 Then
                        For Each cradle As BaseCradle In g_Cradles
                            Dim Device As BaseDevice = cradle.Device

                            If Not Device Is Nothing Then
                                If Device.Status = BaseDevice.EnumStatus.CalibrationSuccess Then
                                    Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOffAfterSuccess)
                                End If
                            End If
                        Next
                    End If

                End If
                StatusButtonText(0)

                ' Each listed device has its status saved in intTmp and is queued for an alarm
                ' check, using the alarmBase filled in during calibration.
                If g_Setting.AlarmCheckAfterCalibration Then
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        Dim Device As BaseDevice = g_Cradles.DeviceBySerialNo(CType(m_selectedDeviceIDAry(i - 1), String))
                        If Not Device Is Nothing Then
                            Device.intTmp = Device.Status
                            Device.Status = BaseDevice.EnumStatus.AlarmCheckStandby
                        End If
                    Next

                    StartAlarmCheckProcess(alarmBase)
                    Call RefreshDeviceListStatus()

                End If
            Catch threadEx As ThreadAbortException
                ' An aborted thread records -2, and the Finally block still restores the form.
                process = -2
            Catch ex As Exception
                'AppLog
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Dim message As String = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(1, message)
            Finally
                ' This runs on success, error or abort: the form returns to STANDBY and the UI is
                ' unlocked through Invoke.
                Status = EnumStatus.STANDBY
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(0))
                g_EnableComCheck = True
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. While a process is active, it locks the commands and menus. In
    ''' standby, it applies the requested command state, re-enables the menus, selects the details
    ''' view and reloads the device list.
    ''' </summary>
    Private Sub BackProcess_ui(ByVal type As Short)
        If (Status <> EnumStatus.STANDBY) Then
            CommandEnable(1)
            EnableMenu(False)
        Else
            CommandEnable(type)
            EnableMenu(True)
            rdoDetails.Checked = True
            RefreshDeviceList()
        End If
    End Sub

#End Region

End Class
