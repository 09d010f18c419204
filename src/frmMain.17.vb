' Manages the command buttons, the single result window and the scheduling of automatic bump and
' calibration tests for docked devices. The methods that touch controls (CommandEnable,
' StatusButtonText, CloseResult, ShowResult) may be called from worker threads. They pass the call
' through Invoke to the UI thread and then run their underscore-suffixed twins. ShowResult opens
' or reuses one owned frmStatus window and then disables the test buttons through
' CommandEnable(-1). CheckBumpAndCalibrationDate decides whether a device goes into bump standby
' first, and otherwise falls through to CheckCalibrationDate. Both set m_AutoProcessTime and blink
' a cradle LED orange.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Management
Imports DockingE2.General
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "declare private vars"
#End Region

    ''' <summary>
    ''' These three test buttons are shown, hidden and enabled as a group by CommandEnable_, always
    ''' the opposite of btnCancel's visibility.
    ''' </summary>
    Friend WithEvents btnCalibration As System.Windows.Forms.Button
    Friend WithEvents btnBump As System.Windows.Forms.Button
    Friend WithEvents btnAlarmCheck As System.Windows.Forms.Button

    ''' <summary>
    ''' May be called from a worker thread. Off the UI thread, Invoke runs CommandEnable_
    ''' synchronously on it, so the buttons are already updated when this returns.
    ''' </summary>
    Friend Sub CommandEnable(ByVal type As Short)

        If (Me.InvokeRequired) Then
            Me.Invoke(New DelegateShort(AddressOf CommandEnable_), type)
        Else
            CommandEnable_(type)
        End If

    End Sub

    ''' <summary>
    ''' type picks the layout. 0 shows the test buttons, enabled according to the settings. 1 shows
    ''' only an enabled Cancel. -1 shows the test buttons all disabled. -2 shows a disabled Cancel.
    ''' Any other value leaves every button as it was.
    ''' </summary>
    Private Sub CommandEnable_(ByVal type As Short)

        If (type = 0) Then
            btnCancel.Visible = False
            btnBump.Visible = True
            btnCalibration.Visible = True
            btnAlarmCheck.Visible = True
            ' Bump and calibration can be clicked only when the settings allow them, while alarm
            ' check is always enabled in this layout.
            btnBump.Enabled = g_Setting.CanBumpTest
            btnCalibration.Enabled = g_Setting.CanCalibration
            btnAlarmCheck.Enabled = True
        ElseIf (type = 1) Then
            btnCancel.Visible = True
            btnCancel.Enabled = True
            btnBump.Visible = False
            btnCalibration.Visible = False
            btnAlarmCheck.Visible = False
        ElseIf (type = -1) Then
            btnCancel.Visible = False
            btnBump.Visible = True
            btnCalibration.Visible = True
            btnAlarmCheck.Visible = True
            btnBump.Enabled = False
            btnCalibration.Enabled = False
            btnAlarmCheck.Enabled = False
        ElseIf (type = -2) Then
            btnCancel.Visible = True
            btnCancel.Enabled = False
            btnBump.Visible = False
            btnCalibration.Visible = False
            btnAlarmCheck.Visible = False
        End If

    End Sub

    Private Sub StatusButtonText(ByVal type As Short)

        If (Me.InvokeRequired) Then
            Me.Invoke(New DelegateShort(AddressOf StatusButtonText_), type)
        Else
            StatusButtonText_(type)
        End If

    End Sub

    ''' <summary>
    ''' Only retitles a status window that is already open, and shows nothing when none is owned.
    ''' The new frmStatus exists only so its type can be used for the lookup.
    ''' </summary>
    Private Sub StatusButtonText_(ByVal type As Short)

        Dim frm As New frmStatus()
        Dim frmObject As frmStatus = CType(g_ClsOther.GetOwnedFormByType(Me, frm.GetType()), frmStatus)
        Dim strStatus As String

        ' exit if already show
        If (Not frmObject Is Nothing) Then

            frm.Dispose()
            frm = Nothing

            ' Types 1, 2 and 3 select messages String100, String102 and String515 for the OK
            ' button caption. Any other value, for example 0, falls back to String099.
            If (type = 1) Then
                strStatus = g_ClsAppMessage.GetMessage("String100")
            ElseIf (type = 2) Then
                strStatus = g_ClsAppMessage.GetMessage("String102")
            ElseIf (type = 3) Then
                strStatus = g_ClsAppMessage.GetMessage("String515")
            Else
                strStatus = g_ClsAppMessage.GetMessage("String099")
            End If

            frmObject.btnOK.Text = strStatus
            ' Refresh repaints the window immediately instead of waiting for the next pass of the
            ' message loop.
            frmObject.Refresh()
        End If

    End Sub

    Private Sub CloseResult()

        If (Me.InvokeRequired) Then
            Me.Invoke(New DelegateNone(AddressOf CloseResult_))
        Else
            CloseResult_()
        End If

    End Sub

    ''' <summary>
    ''' Closes the owned status window by calling its OK click handler with no sender or arguments,
    ''' as if OK had been pressed. Nothing happens when no status window is open.
    ''' </summary>
    Private Sub CloseResult_()

        Dim frm As New frmStatus()
        Dim frmObject As frmStatus = CType(g_ClsOther.GetOwnedFormByType(Me, frm.GetType()), frmStatus)
        If (Not frmObject Is Nothing) Then

            frm.Dispose()
            frm = Nothing
            frmObject.btnOK_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub ShowResult(ByVal Value As Short)

        If (Me.InvokeRequired) Then
            Me.Invoke(New DelegateShort(AddressOf ShowResult_), Value)
        Else
            ShowResult_(Value)
        End If

    End Sub

    ''' <summary>
    ''' Keeps a single result window. When none is owned, a new frmStatus becomes an owned form and
    ''' is shown. Otherwise the existing one is made visible, restored if minimized and reused, and
    ''' the spare instance is disposed.
    ''' </summary>
    Private Sub ShowResult_(ByVal Value As Short)

        Dim frm As New frmStatus()
        Dim frmObject As frmStatus = CType(g_ClsOther.GetOwnedFormByType(Me, frm.GetType()), frmStatus)
        If (frmObject Is Nothing) Then

            AddOwnedForm(frm)
            frm.Show()
            frm.RefreshResult(Value)

        Else

            frm.Dispose()
            frm = Nothing

            frmObject.Visible = True
            If (frmObject.WindowState = FormWindowState.Minimized) Then
                frmObject.WindowState = FormWindowState.Normal
            End If
            frmObject.Show()

            frmObject.RefreshResult(Value)

        End If

        ' On either path, the test buttons end up visible but disabled, and the main window loses
        ' its minimize box while the result is shown.
        CommandEnable(-1)
        Me.MinimizeBox = False
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The keys are tested from top to bottom and only the first matching branch runs. D1 and
        ' D2 return with no action.
        If e.KeyCode = Keys.F5 Then
            RefreshDeviceList()
        ElseIf e.KeyCode = Keys.D1 Or e.KeyCode = Keys.D2 Then
            Exit Sub
        ElseIf e.KeyCode = Keys.F1 Then

            ' display all sensor value
            Dim dTime As DateTime = Now()
            Dim dev As BaseDevice
            ' An exception here stops the reads for the remaining cradles and is discarded without
            ' being logged.
            Try
                For i As Integer = 0 To g_Cradles.Count - 1
                    dev = g_Cradles(i).Device
                    If (Not dev Is Nothing) Then
                        ' Writes one file per device under the log folder beside the application,
                        ' named from ValideName of the serial number and the model. Every device
                        ' in this pass shares the same timestamp dTime.
                        Dim strPathFileName As String = StartupDirectory & _
                            "\log\" & ValideName(dev.SerialNo) & "_" & dev.Model & ".DAT"
                        dev.FlashMemoryPartRead(strPathFileName, dev.Cradle.SerialNumber.Read, dTime)
                    End If
                Next
            Catch ex As Exception
            End Try
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteDevice()
        ElseIf e.KeyCode = Keys.F12 Then
            'Compact and Repair

            If (Status <> EnumStatus.STANDBY And Status <> EnumStatus.POLLING_STOPPED) Then Exit Sub
            ' Compaction runs only from STANDBY or POLLING_STOPPED, only with no device
            ' downloading, and only after PollingEnable(False) returns 0. Polling is switched back
            ' on afterwards.
            If (checkStatus(BaseDevice.EnumStatus.Download)) Then Exit Sub
            If (PollingEnable(False) <> 0) Then Exit Sub

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            g_ClsOther.CompactMDB(g_Setting.DataLocation, "")
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            PollingEnable(True)
        ElseIf e.Alt And e.KeyCode = Keys.O Then
            ShowDeviceForm(True)
        ElseIf e.Control And e.KeyCode = Keys.E Then
            ShowDeviceForm(False)
        ElseIf e.Alt And e.KeyCode = Keys.E Then
            mniEdit_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.D Then
            mniDownload_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.C Then
            mniClearLogs_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.R Then
            ' Alt+R and Alt+B recolour every row of the device list.
            For i As Integer = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(i).BackColor = Color.LightGreen
            Next
        ElseIf e.Alt And e.KeyCode = Keys.B Then
            For i As Integer = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(i).BackColor = Color.BlanchedAlmond
            Next
        ElseIf e.Alt And e.KeyCode = Keys.P Then
            mniPowerOff_Click(sender, e)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.D Then
            ' Debug mode
            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            ' Shift+Ctrl+D is tested before Ctrl+D, so the three-key combination reaches this
            ' branch. Both branches select debug logging, with LogListMode 2 here and 1 for
            ' Ctrl+D.
            g_Setting.LogListMode = 2
            WriteLogList(2, "Debug Mode")
        ElseIf e.Control And e.KeyCode = Keys.D Then
            ' Debug log 
            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            g_Setting.LogListMode = 1
            WriteLogList(1, "Debug Log")
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.Q Then
            ' Shift+Ctrl+Q stops the worker thread. It then sleeps 100 ms and pumps messages
            ' repeatedly, with no time limit, until the main form reports STANDBY, and only then
            ' starts the forced density reads.
            StopThread()

            ' for waiting thread over
            While Not g_MainForm.Status = EnumStatus.STANDBY
                Thread.Sleep(100)
                Application.DoEvents()
            End While

            ' force check DN sensor value
            Dim i As Integer = 0
            While i <= g_Cradles.Count - 1
                Dim dev As BaseDevice
                ' Finally advances the index even when a read throws. The exception itself is not
                ' caught here and leaves the key handler.
                Try
                    WriteLogList(2, "Force DN Check")
                    dev = g_Cradles(i).Device
                    If Not dev Is Nothing Then
                        dev.NowDensityValueRead()
                    End If
                Finally
                    i += 1
                End Try
            End While
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.R Then
            'Release Mode
            lstLog.Items.Clear()
            ' Both release modes clear the on-screen log first. Shift+Ctrl+R sets LogListMode 1
            ' and Shift+Ctrl+N sets 2.
            WriteLogList(2, "Release Mode")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 1
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.N Then
            'Release Mode (mix)
            lstLog.Items.Clear()
            WriteLogList(2, "(Release Mode)")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 2
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.P Then
            ' These two keys only write a log line, and only while debug mode is on.
            If (g_AppLog.Mode = AppLog.EnumLogMode.DEBUG) Then
                WriteLogList(2, "Polling Enabled")
            End If
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.S Then
            If (g_AppLog.Mode = AppLog.EnumLogMode.DEBUG) Then
                WriteLogList(2, "Polling Disabled")
            End If
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.C Then
            ' Shift+Ctrl+C, T and A show the result window with CANCELED, PASSED and FAILED
            ' respectively.
            ShowResult(EnumBumpResult.CANCELED)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.T Then
            ShowResult(EnumBumpResult.PASSED)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.A Then
            ShowResult(EnumBumpResult.FAILED)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.L Then
            ' Shift+Ctrl+L shows a waiting window, retries turning polling off until PollingEnable
            ' returns 0, and then opens or restores the single debug log window. If a waiting
            ' window is already open, it is only activated.
            Try
                Cursor.Current = Cursors.WaitCursor
                Dim frmWaiting1 As New frmWaiting
                Dim frmObject As Form = g_ClsOther.GetOwnedFormByType(Me, frmWaiting1.GetType())
                If (frmObject Is Nothing) Then
                    AddOwnedForm(frmWaiting1)
                    frmWaiting1.Show()
                Else
                    frmWaiting1.Dispose()
                    frmWaiting1 = Nothing
                    frmObject.Activate()
                    Exit Sub
                End If


                ' Retries every 10 ms with no limit, and DoEvents keeps the waiting window
                ' painting during the loop.
                While PollingEnable(False) <> 0
                    Thread.Sleep(10)
                    Application.DoEvents()
                End While

                frmWaiting1.Dispose()
                frmWaiting1 = Nothing

                ' Log File
                Dim frmDebug1 As New frmDebug
                Dim frmObject1 As Form = g_ClsOther.GetOwnedFormByType(Me, frmDebug1.GetType())
                If (frmObject1 Is Nothing) Then
                    AddOwnedForm(frmDebug1)
                    frmDebug1.Show()
                Else
                    frmDebug1.Dispose()
                    frmDebug1 = Nothing

                    ' An existing debug window is restored when it is minimized and otherwise
                    ' brought to the front.
                    frmObject1.Visible = True
                    If frmObject1.WindowState = FormWindowState.Minimized Then
                        frmObject1.WindowState = FormWindowState.Normal
                    Else
                        frmObject1.Activate()
                    End If
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Dim strErr As String = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(strErr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Return
    End Sub

    ' Execute CAL and BUMP  alternately
    ' if period is less than zero,execute once
    Private Sub ExecuteAlternately()

        ' timeValue starts at the current time, so the first test runs on the first pass. A thread
        ' whose name contains FromCal starts the count at 1 and begins with calibration; any other
        ' starts at 0 and begins with bump. Odd counts run calibration and even counts run bump,
        ' so a start of 0 gives bump, calibration, bump, and so on.
        Dim timeValue As DateTime = Now()
        Dim bIsFirst As Boolean = True
        Dim iCycleCount As Integer
        If InStr(m_CommandThread.Name, "FromCal") > 0 Then
            iCycleCount = 1
        Else
            iCycleCount = 0
        End If

        Try
            While (True)
                If (Now() >= timeValue) Then

                    bIsFirst = True

                    If (iCycleCount Mod 2 = 1) Then
                        StartCalibrationProcess()
                    Else
                        StartBumpProcess(False, False)
                    End If

                    ' The next run is due g_LoadTestInterval seconds after the current one
                    ' returns. For example, with an interval of 60, a run ending at time T
                    ' schedules the next for T plus 60 seconds.
                    timeValue = Now().AddSeconds(g_LoadTestInterval)
                    iCycleCount += 1
                End If

                ' A negative interval leaves the loop right after the first run, so the standby
                ' marking below never happens in that case.
                If (g_LoadTestInterval < 0) Then
                    Exit While
                End If

                ' Runs once after each test. iCycleCount has already been incremented, so an odd
                ' value now means calibration comes next, and each selected device is put into
                ' that test's standby status.
                If (bIsFirst) Then
                    bIsFirst = False

                    '////////////////////////////////////////////////////////////////////////////////
                    ' If Not Standby, it is not response when Select Cradles(start bump) after stop thread
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        ' m_selectedDeviceIDAry holds serial numbers, and a serial with no
                        ' matching docked device is skipped.
                        Dim dev As BaseDevice = _
                            g_Cradles.DeviceBySerialNo(m_selectedDeviceIDAry(i - 1))
                        If (Not dev Is Nothing) Then
                            If (iCycleCount Mod 2 = 1) Then
                                dev.Status = BaseDevice.EnumStatus.CalibrationStandby
                            Else
                                dev.Status = BaseDevice.EnumStatus.BumpStandby
                            End If
                        End If
                    Next i
                    '////////////////////////////////////////////////////////////////////////////////

                    ' refresh serial number list
                    RefreshDeviceListStatus()

                End If
                ' Checks once a second. The loop ends only on a negative interval, on a thread
                ' abort (swallowed silently), or on any other exception (logged and reported in a
                ' message box).
                Thread.Sleep(1000)
            End While
        Catch ex As ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strErr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Sets the device to Standby first, then decides its next automatic test. The bump interval in
    ''' days is the device's own when BumpFunc reads 1, and otherwise the global setting. A due bump
    ''' sets BumpStandby, blinks the bump LED orange, starts the m_AutoProcessTime wait and returns.
    ''' Only when no bump is due does the calibration check run.
    ''' </summary>
    Friend Sub CheckBumpAndCalibrationDate(ByVal dev As BaseDevice)
        Dim olddbc As OleDbCon = Nothing
        Try
            Dim bumpInterval As Integer
            If (dev.BumpFunc.Read = 1) Then
                bumpInterval = dev.BumpInterval.Read
            Else
                bumpInterval = g_Setting.BumpTestInterval
            End If

            dev.Status = BaseDevice.EnumStatus.Standby
            Dim dtLeastBump As DateTime = LeastBumpDate(dev.SerialNo)
            ' With a last-bump date other than 1/1/1900, the bump is due once Now passes that date
            ' plus bumpInterval. For example, a last bump on day D with an interval of 30 is due
            ' after D+30. Auto bump must also be on, and this device's auto bump must not already
            ' be done.
            If (dtLeastBump <> #1/1/1900#) Then
                If (g_Setting.AutoBumpTest = True AndAlso dev.AutoBumpProcDone = False AndAlso _
                    Now() > dtLeastBump.AddDays(bumpInterval)) Then
                    ' Auto bump process start
                    m_AutoProcessTime = Now().AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    dev.Status = BaseDevice.EnumStatus.BumpStandby
                    dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                    Exit Sub
                End If
            Else
                ' Without that date, the due check uses the last calibration date plus the global
                ' BumpTestInterval instead of bumpInterval.
                Dim dtLeastCal As DateTime = LeastCalDate(dev.SerialNo)
                If (g_Setting.AutoBumpTest = True AndAlso dev.AutoBumpProcDone = False AndAlso _
                    Now() > dtLeastCal.AddDays(g_Setting.BumpTestInterval)) Then
                    m_AutoProcessTime = Now().AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    dev.Status = BaseDevice.EnumStatus.BumpStandby
                    dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                    Exit Sub
                End If
            End If

            ' Reached only when no bump was put into standby, and True allows the calibration
            ' check to act.
            CheckCalibrationDate(dev, True)

        Catch ex1 As ThreadAbortException
        Finally
        End Try

    End Sub

    ' Only auto calibration start
    Private Sub CheckCalibrationDate(ByVal dev As BaseDevice, ByVal forAuto As Boolean)

        ' Calibration is due when Now passes the last calibration date plus the device's
        ' CalibrationInterval days, or at every check when AutoCalibrationEveryTime is set. It
        ' also requires auto calibration to be on, the device's auto calibration not yet done, and
        ' forAuto True. When due, the wait time is set and the calibration LED blinks orange.
        Dim dtLeastCal As DateTime = LeastCalDate(dev.SerialNo)

        Dim ret As Integer
        Try
            If (g_Setting.AutoCalibration = True AndAlso dev.AutoCalProcDone = False) Then
                If (Now() > dtLeastCal.AddDays(dev.CalibrationInterval.Read) OrElse _
                    g_Setting.AutoCalibrationEveryTime = True) AndAlso forAuto = True Then
                    ' Auto calibration process start
                    m_AutoProcessTime = Now().AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    dev.Status = BaseDevice.EnumStatus.CalibrationStandby
                    ret = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                End If
            End If

        Catch ex1 As ThreadAbortException
        Finally
        End Try

    End Sub

    ' Check Expiration Date
    Private Sub checkExpiration()
        ' Reads every active cylinder in CYLINDERNO order and logs Message051 for each one past
        ' its expiration. It logs Message634 for each one within ReCalibrationNotice days of
        ' expiring, and skips rows with no expiration. For example, with a notice of 30 days, a
        ' cylinder expiring in 10 days gets Message634.
        Dim dbc As OleDbCon = Nothing
        Dim SQL As String
        Dim dr As System.Data.Common.DbDataReader
        Try

            dbc = New OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)

            SQL = "SELECT "
            SQL = SQL + "CYLINDERNO,"
            SQL = SQL + "NAME,"
            SQL = SQL + "LOTNO,"
            SQL = SQL + "EXPIRATION,"
            SQL = SQL + "ACTIVE"
            SQL = SQL + " FROM T_CYLINDER WHERE ACTIVE <> 0 ORDER BY CYLINDERNO"

            dr = dbc.SelectSql(SQL)
            Do While (dr.Read() = True)
                ' Columns are read by position in the SELECT order, so index 1 is NAME and index 3
                ' is EXPIRATION.
                If (Not dr.GetValue(3) Is DBNull.Value) Then
                    If (Now() > CDate(dr.GetValue(3))) Then
                        WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message051"), CStr(dr.GetValue(1)), "", ""))
                    ElseIf (Now() > CDate(dr.GetValue(3)).AddDays(-g_Setting.ReCalibrationNotice)) Then
                        WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message634"), CStr(dr.GetValue(1)), "", ""))
                    End If

                End If

            Loop
            dr.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strErr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is disconnected whether or not the query succeeded.
            If Not (dbc Is Nothing) Then
                dbc.Disconnect()
                dbc = Nothing
            End If
        End Try
    End Sub

    Private Sub lvwDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDevice.SelectedIndexChanged
        Dim bool_Selected As Boolean = False
        Dim bool_Busy As Boolean = False
        Dim bool_Canceled As Boolean = False
        ' ElemNumbers fills the three flags by reference. The command panel is disabled only when
        ' both busy and canceled are reported, and is enabled in every other case.
        ElemNumbers(bool_Selected, bool_Busy, bool_Canceled)
        If (bool_Busy And bool_Canceled) Then
            pnlCommand.Enabled = False
        Else
            pnlCommand.Enabled = True
        End If
        Exit Sub
    End Sub

    Private Sub btnAlarmCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlarmCheck.Click
        Try
            ' Errors from the manual alarm check are logged with their stack trace and shown as
            ' the generic Message000 box instead of propagating to the caller.
            ManualAlarmCheck()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strErr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Exit Sub
    End Sub
End Class
