' Drives the main window's start and end and one full bump test run. Load sets the standby state,
' sorts and fills the device list and starts two background threads; FormClosing stops the threads
' and closes each cradle's port. ExecuteBump moves the devices waiting for a bump into the Bump
' status, lets getSolenoid build dtbSolenoidAndGas, and removes every device that takes no gas. It
' then runs the air zero, each gas row through OpenGasValve, a timed wait, Bump, setProcErrorLog
' and CloseGasValve, and then the purge. Optionally it recalibrates the failed devices on the same
' rows. Every step reads and changes the shared per-device Status, err and IsSelected values, and
' dev(i) containing "1" marks a device that takes the gas of row i.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' GX-3R zero results for the result mail: state of the zero write and its judgement.
    Private Enum WriteZeroStateVariable
        OK = 0
        Fail = 1
    End Enum

    Private Enum WriteZeroJudgeVariable
        Fail = 1
        Pass = 2
    End Enum

    ' Modes of AirCal: Begin runs the flow check and the zero calibration, Start the purge that reads the logs.
    Private Enum EnumAirCal
        Begin = 0
        Start = 2
    End Enum

    ' Results of getSolenoid: a sensor no valve serves, or a gas row no device takes.
    Private Enum EnumSolenoid
        DO_ERROR = -2
        NO_GAS = -1
    End Enum

    ' GX-2012 channel of the flammable (IR ppm) sensor and the type of an unused channel, as AirCal tests them.
    Private Enum EnumSensor
        Flammable = 3
    End Enum

    Private Enum EnumSubstance
        NO_SENSOR = BaseDevice.CalGas.NoUsed
    End Enum

    ' Alarm check result as the ALARM_CHECK table keeps it (1 PASS, 0 FAIL).
    Private Enum EnumCheckResult
        FAIL = 0
        PASS = 1
    End Enum

    Private Enum EnumRescue
        ThreadAbort = -1
    End Enum

    ' Result panels of frmStatus.RefreshResult.
    Private Enum EnumBumpResult
        CANCELED = 0
        PASSED = 1
        FAILED = 2
    End Enum

    ' A/D channels read in the alarm check (channel n is ADValue.Read.Ch(n)), and the slots their averages are kept in.
    Private Enum EnumADChannel
        AD_ANALOG3 = 3
        AD_ANALOG4 = 4
        AD_ANALOG14 = 14
        AD_ANALOG15 = 15
        AD_ANALOG16 = 16
    End Enum

    Private Enum EnumADValue
        SENSOR1 = 0
        SENSOR2 = 1
        SENSOR3 = 2
        SENSOR4 = 3
        SENSOR5 = 4
    End Enum

    ' Bump judgement: the device reports 0 for a passed sensor; history keeps 2 passed, 1 failed
    ' (as frmStatus and the GX-3R result mail read it).
    Private Const PASS As Integer = 0
    Private Const SUCCESS As Integer = 2
    Private Const FAIL As Integer = 1
    ' Sensor type of the oxygen channel, judged against 20.9 in Bump.
    Private Const PPM As Integer = 1
    ''' <summary>
    ''' Values passed to BalvePompWrite to switch a device's pump on or off.
    ''' </summary>
    Private Const [ON] As Integer = 1
    Private Const OFF As Integer = 0

    ''' <summary>
    ''' Kept so that FormClosing can abort the COM discovery thread it started.
    ''' </summary>
    Private m_ComCheckThread As Thread

#Region "Form Events"
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The window starts idle with automatic processing allowed, before the device list is
            ' first filled.
            Status = EnumStatus.STANDBY
            m_EnableAutoProcess = True
            ' lvwDevice_ColumnClick reads the direction back from the current sorter; the list
            ' starts sorted by item text.
            lvwDevice.ListViewItemSorter = m_Comp.Sorter(0, True)
            rdoDetails.Checked = True
            RefreshDeviceList()
            EnableMenuCheck()
            checkExpiration()

            ' COM discovery and the automatic bump/calibration run for the life of the window.
            m_ComCheckThread = New Thread(AddressOf ComCheckStart)
            ' Background threads do not keep the process alive once the window has gone.
            m_ComCheckThread.IsBackground = True
            m_ComCheckThread.Name = "ComCheckStart"
            m_ComCheckThread.Start()

            m_AutoProcThread = New Thread(New ThreadStart(AddressOf AutoProcessCheck))
            m_AutoProcThread.IsBackground = True
            m_AutoProcThread.Name = "AutoProcessCheck"
            m_AutoProcThread.Start()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' The COM check flag is cleared before the threads are aborted.
            g_EnableComCheck = False
            ' m_CommandThread joins the two threads started in Load. A thread that is Nothing or
            ' has already ended is skipped.
            For Each t As Thread In New Thread() {m_ComCheckThread, m_AutoProcThread, m_CommandThread}
                If Not t Is Nothing AndAlso t.IsAlive Then t.Abort()
            Next
            ' For each cradle, polling is stopped before its serial port is closed.
            For Each cradle As BaseCradle In g_Cradles
                cradle.AbortPolling()
                cradle.SerialClose()
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub mniOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniOpen.Click
        Try
            ShowDeviceForm(True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        StopThread()
    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Try
            ' Owned while open, so PollingEnable and RefreshDeviceList_ see it.
            Dim frm As New frmConfig
            frm.ShowDialog(Me)
            ' The dialog is no longer owned once it returns, and it is disposed before the menu
            ' states are checked again.
            RemoveOwnedForm(frm)
            frm.Dispose()
            EnableMenuCheck()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Bump"
    ''' <summary>
    ''' Runs one bump test on the devices in BumpStandby: air zero, then each gas row of
    ''' dtbSolenoidAndGas, then the purge. With IsCalibration the devices that failed are then
    ''' calibrated on the same gases. Returns 0 when done or nothing to test, -2 when getSolenoid
    ''' reports DO_ERROR and -1 after an error.
    ''' </summary>
    Private Function ExecuteBump(ByVal IsCalibration As Boolean, ByVal isAuto As Boolean, ByRef calDatePc As Date) As Integer
        Dim dev As BaseDevice
        Dim retc As Integer
        Dim connect As OleDbCon = Nothing
        Dim Message As String
        Dim doneBump As Boolean = False
        Dim remain As Boolean = False
        Dim isCatOff As Boolean = False
        Dim cylinderCnt As Short

        ' One timestamp for the whole run. It is returned ByRef and is used by every error log,
        ' history row and result of this bump.
        calDatePc = Now

        Try
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                If dev Is Nothing = False Then
                    ' These fields are reset for every docked device, not only those in the run,
                    ' so the later checks of err and Did see only this run's outcome.
                    dev.intTmp2 = -1
                    dev.err = 0
                    dev.Did = False
                    If dev.Status = BaseDevice.EnumStatus.BumpStandby Then
                        dev.Status = BaseDevice.EnumStatus.Bump
                        ' Polling is switched off before the device is driven. The half-second
                        ' pause runs once per device, so four waiting devices add two seconds.
                        dev.Cradle.EnablePolling = False
                        Thread.Sleep(500)
                        dev.LastStatus = dev.Status
                        dev.BumpToCal = False
                        dev.BumpIsFail = False
                        dev.CalibrationIsFail = False
                        ' Bump LED blinks orange, and the calibration LED is off until a
                        ' calibration starts. Only the SDM-3R cradle also clears its alarm LED.
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                        If dev.Cradle.Model = "SDM-3R" Then
                            retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.ALARM)
                        End If
                        ' IsSelected marks the devices taking part. The Finally block uses it to
                        ' switch pumps off and return to air, even after a device's status has
                        ' moved on to BumpError or Calibration.
                        dev.IsSelected = True
                        If dev.Model = "GX-3R" OrElse dev.Model = "GX-3R Pro" Then
                            CType(dev, GX3R).initSDMDataBump()
                        End If
                    Else
                        dev.IsSelected = False
                    End If
                End If
            Next

            RefreshDeviceListStatus()
            m_EnableAutoProcess = True

            ' Builds a comma list of the serials in the run, such as "A1,B2" for two devices. With
            ' none, the method returns 0 before any valve or database work.
            Dim strSerialNo As String = ""
            Dim sep As String = ""
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                If dev Is Nothing = False AndAlso dev.Status = BaseDevice.EnumStatus.Bump Then
                    strSerialNo &= sep & dev.SerialNo
                    sep = ","
                End If
            Next
            If strSerialNo = "" Then Return 0

            Message = g_ClsAppMessage.GetMessage("Message065")
            WriteLogList(1, Message)

            ' On DO_ERROR every device in the run goes back to Standby with polling on and a
            ' steady orange bump LED, and the method returns -2. NO_GAS is only logged, and the
            ' loop below then drops the devices that have no gas.
            retc = getSolenoid(strSerialNo, dtbSolenoidAndGas, False)
            If retc = EnumSolenoid.DO_ERROR Then
                For Each cradle As BaseCradle In g_Cradles
                    dev = cradle.Device
                    If dev Is Nothing = False AndAlso dev.Status = BaseDevice.EnumStatus.Bump Then
                        dev.Status = BaseDevice.EnumStatus.Standby
                        dev.Cradle.EnablePolling = True
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                    End If
                Next
                WriteLogList(1, g_ClsAppMessage.GetMessage("Message048"))
                Return -2
            ElseIf retc = EnumSolenoid.NO_GAS Then
                WriteLogList(1, g_ClsAppMessage.GetMessage("Message049"))
            End If

            ' A device that takes no gas from any row leaves the run.
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                If dev Is Nothing = False AndAlso dev.Status = BaseDevice.EnumStatus.Bump Then
                    Dim hasGas As Boolean = False
                    ' Checks dev(i) for every row index. A device without "1" in any of them is
                    ' put back to Standby.
                    For i As Integer = 0 To dtbSolenoidAndGas.Rows.Count - 1
                        If InStr(dev(i), "1") > 0 Then hasGas = True
                    Next
                    If Not hasGas Then
                        dev.Status = BaseDevice.EnumStatus.Standby
                        dev.Cradle.EnablePolling = True
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                        WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message579"), Trim(dev.SerialNo), "", ""))
                    End If
                End If
            Next
            RefreshDeviceListStatus()

            Try
                ' The connection is shared by all the steps below and is closed in the Finally
                ' block.
                connect = New OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)

                ' Air: pumps on, then the zero and flow check of AirCal.
                For Each cradle As BaseCradle In g_Cradles
                    dev = cradle.Device
                    If dev Is Nothing = False Then
                        ' Every docked EAGLE2 gets its CAT enabled here, whatever its status.
                        If dev.Model = "EAGLE2" Then EnableCat(True, dev, 1)
                        If dev.Status = BaseDevice.EnumStatus.Bump Then
                            ' A pump that fails to start marks the device ERR_COMMAND. The next
                            ' setProcErrorLog moves it to BumpError, so later steps skip it.
                            retc = dev.BalvePompWrite([ON])
                            If retc <> 0 Then
                                WriteLogList(1, g_ClsAppMessage.GetMessage("Message061"))
                                dev.err = ERR_COMMAND
                            End If
                        End If
                    End If
                Next
                ' Called before and after the air zero with step 0, so command errors and AirCal
                ' errors are logged as the air step.
                retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Bump, connect, calDatePc, 0)
                retc = AirCal(EnumAirCal.Begin, g_Setting.ValveOpenTimeAirCalibration, EnumSensivity.Disable, calDatePc)
                retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Bump, connect, calDatePc, 0)

                ' Gases, one row of dtbSolenoidAndGas after the other.
                Dim flag_SoleNo_3 As Boolean = False
                Dim flag_SoleNo_4 As Boolean = False
                ' cylinderCnt advances for every row, including rows whose Application is 0, so it
                ' stays the row index plus one. For example, the third row gives cylinderCnt 3 and
                ' is read as dev(2).
                cylinderCnt = 1
                For Each datRow As DataRow In dtbSolenoidAndGas.Rows
                    If datRow("Application") > 0 Then
                        Dim Solenoid As Integer = CInt(datRow!SolenoidNo)
                        ' In a manual run, a second row on valve 3 or 4 first pauses so the
                        ' cylinder can be changed. The flags are set only after a row on that
                        ' valve has finished.
                        If g_InAutoProcess = False AndAlso ((flag_SoleNo_3 And Solenoid = 3) OrElse (flag_SoleNo_4 And Solenoid = 4)) Then
                            Dim pauseCancel As Boolean
                            ChangeGASPause(datRow, cylinderCnt, pauseCancel)
                        End If

                        OpenGasValve(BaseDevice.EnumStatus.Bump, cylinderCnt, Solenoid, isCatOff)
                        Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), datRow!CylinderName, "", "")
                        WriteLogList(1, Message)

                        ' rowStart is taken before WarmUpWait, so the gas time counts from the
                        ' valve opening. With 60 s and a 20 s warm-up, the loop waits about 40 s
                        ' more; a warm-up longer than the gas time adds no wait.
                        Dim rowStart As Date = Now
                        WarmUpWait(cylinderCnt, BaseDevice.EnumStatus.Bump)
                        Dim gasTime As Integer = 60
                        ' "Auto" keeps 60 s. Otherwise valves 2, 3 and 4 take GAS1, GAS2 and GAS3
                        ' of the bump setting, and any other valve keeps 60 s.
                        If g_Setting.uniValveOpenTimeBumpTest <> "Auto" Then
                            Select Case Solenoid
                                Case 2 : gasTime = g_Setting.ValveOpenTimeBumpTest.GAS1
                                Case 3 : gasTime = g_Setting.ValveOpenTimeBumpTest.GAS2
                                Case 4 : gasTime = g_Setting.ValveOpenTimeBumpTest.GAS3
                            End Select
                        End If
                        Do While Now < rowStart.AddSeconds(gasTime)
                            Thread.Sleep(200)
                        Loop

                        Dim testDate As Date = Now
                        ' The air time limit handed to Bump also counts from rowStart, not from
                        ' testDate.
                        Dim timeoutDTAir As Date = rowStart.AddSeconds(g_Setting.ValveOpenTimeAirCalibration)
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                ' Bump is called for every docked device with the same testDate.
                                ' The run's shared flags doneBump and remain are passed along to
                                ' it.
                                Bump(dev, cylinderCnt, datRow, connect, calDatePc, testDate, timeoutDTAir, doneBump, remain)
                            End If
                        Next
                        ' Logs this row's errors under its step number before the valve is closed.
                        retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Bump, connect, calDatePc, cylinderCnt)
                        CloseGasValve(BaseDevice.EnumStatus.Bump, cylinderCnt)
                        If Solenoid = 3 Then flag_SoleNo_3 = True
                        If Solenoid = 4 Then flag_SoleNo_4 = True
                    End If
                    cylinderCnt += 1
                Next
                RefreshDeviceListStatus()

                ' Purge with air.
                retc = AirCal(EnumAirCal.Start, g_Setting.ValveOpenTimePurgeCalibration, EnumSensivity.Disable, calDatePc)

                ' Calibration of the devices that failed, when the setting asks for it.
                Dim calCount As Integer = 0
                If IsCalibration Then
                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        ' Only devices still in Bump, with a failed bump and no command error, are
                        ' recalibrated. A device already in BumpError stays out.
                        If dev Is Nothing = False AndAlso dev.Status = BaseDevice.EnumStatus.Bump AndAlso dev.BumpIsFail AndAlso dev.err = 0 Then
                            dev.BumpToCal = True
                            dev.CalibrationIsFail = False
                            dev.Status = BaseDevice.EnumStatus.Calibration
                            retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                            calCount += 1
                        End If
                    Next
                End If
                If calCount > 0 Then
                    ' Becomes True once any device gets a calibration status on a row, and only
                    ' then are the calibration results gathered.
                    Dim isCalOK As Boolean = False
                    RefreshDeviceListStatus()
                    WriteLogList(1, g_ClsAppMessage.GetMessage("Message062"))
                    retc = AirCal(EnumAirCal.Begin, g_Setting.ValveOpenTimeAirCalibration, EnumSensivity.Disable, calDatePc)
                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, 0)
                    ' Restarts the row numbering so that dev(cylinderCnt - 1) means the same row
                    ' as in the bump loop.
                    cylinderCnt = 1
                    For Each datRow As DataRow In dtbSolenoidAndGas.Rows
                        If datRow("Application") > 0 Then
                            OpenGasValve(BaseDevice.EnumStatus.Calibration, cylinderCnt, CInt(datRow!SolenoidNo), isCatOff)
                            WarmUpWait(cylinderCnt, BaseDevice.EnumStatus.Calibration)
                            doCal(cylinderCnt, datRow, connect, 0)
                            retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, cylinderCnt)
                            CloseGasValve(BaseDevice.EnumStatus.Calibration, cylinderCnt)
                            For Each cradle As BaseCradle In g_Cradles
                                dev = cradle.Device
                                If dev Is Nothing = False AndAlso dev.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(dev(cylinderCnt - 1), "1") <> 0 AndAlso dev.err = 0 Then
                                    ' LastStatus is set after each row the device takes, so the
                                    ' last such row decides it.
                                    dev.LastStatus = IIf(dev.CalibrationIsFail, BaseDevice.EnumStatus.CalibrationFail, BaseDevice.EnumStatus.CalibrationSuccess)
                                    dev.Did = True
                                    isCalOK = True
                                End If
                            Next
                        End If
                        cylinderCnt += 1
                    Next
                    retc = AirCal(EnumAirCal.Start, g_Setting.ValveOpenTimePurgeCalibration, EnumSensivity.Disable, calDatePc)
                    If isCalOK Then getCalResult(calDatePc, connect)
                    WriteLogList(1, g_ClsAppMessage.GetMessage("Message063"))
                End If

            Finally
                ' Runs after a normal end, an error or a thread abort, so pumps and valves are
                ' always reset when connect or a later step has failed.
                For Each cradle As BaseCradle In g_Cradles
                    dev = cradle.Device
                    If dev Is Nothing = False Then
                        Try
                            ' Pump off and back to air, also after a cancel or an error.
                            If dev.IsSelected Then
                                retc = dev.BalvePompWrite(OFF)
                                ' Valve index 0 is the air position, the same one CloseGasValve
                                ' returns to.
                                retc = dev.Cradle.ElectromagneticValveControlWrite(0)
                            End If
                            ' Turns the CAT back on for each docked EAGLE2 once any EAGLE2 had it
                            ' switched off during a gas row.
                            If isCatOff AndAlso dev.Model = "EAGLE2" Then CatOnOff(True, dev, 1)
                            ' Devices that dropped out with an error get their history row here.
                            If dev.IsSelected AndAlso dev.Status = BaseDevice.EnumStatus.BumpError AndAlso dev.err <> 0 AndAlso connect IsNot Nothing Then
                                dev.MakeCalErrHeader(calDatePc)
                                dev.InsertBumpHist(connect, dev.Cradle.SerialNumber.Read, calDatePc)
                            End If
                        Catch ex As Exception
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        End Try
                    End If
                Next
                ' "sigSolenoid1" pairs with valve index 0, as OpenGasValve pairs "sigSolenoid" & n
                ' with index n - 1.
                ExclusiveSolenoid("sigSolenoid1")
                If connect Is Nothing = False Then
                    connect.Disconnect()
                    connect = Nothing
                End If
            End Try

            ' The results are built only after the Finally block, so every pump is already off.
            BumpResult(IsCalibration, isAuto, calDatePc, doneBump)
            ShowResult(0)
            WriteLogList(1, g_ClsAppMessage.GetMessage("Message066"))

        Catch Err_threadAbort As System.Threading.ThreadAbortException
            WriteLogList(1, g_ClsAppMessage.GetMessage("Message093"))
            BumpResult(IsCalibration, isAuto, calDatePc, doneBump)
            If doneBump Then ShowResult(0)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            WriteLogList(1, g_ClsAppMessage.GetMessage("Message000"))
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                If dev Is Nothing = False Then
                    ' A device still in Bump or Calibration becomes BumpError. It gets ERR_BUMP
                    ' and the exception text only if no earlier error was recorded.
                    If dev.Status = BaseDevice.EnumStatus.Bump Or dev.Status = BaseDevice.EnumStatus.Calibration Then
                        dev.Status = BaseDevice.EnumStatus.BumpError
                        If dev.err = 0 Then
                            dev.err = ERR_BUMP
                            dev.ErrDescription = "ExecuteBump() " & ex.Message
                        End If
                    End If
                    ' Only a device that ended in error gets an auto power-off time. Then err is
                    ' reset and polling restarts on every docked device.
                    If dev.Status = BaseDevice.EnumStatus.BumpError And dev.err <> 0 Then
                        dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                    End If
                    dev.err = 0
                    dev.Cradle.EnablePolling = True
                End If
            Next
            ShowResult(0)
            WriteLogList(1, g_ClsAppMessage.GetMessage("Message093"))
            Return -1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Sends the gas of one row to the devices in procStatus that take it: EAGLE2 CAT off, pump on
    ''' and the row's valve (valve index SolenoidNo - 1) opened. A failing device gets
    ''' ERR_COMMAND and is left out.
    ''' </summary>
    Private Sub OpenGasValve(ByVal procStatus As BaseDevice.EnumStatus, ByVal cylinderCnt As Short, ByVal Solenoid As Integer, ByRef isCatOff As Boolean)
        Dim dev As BaseDevice
        For Each cradle As BaseCradle In g_Cradles
            dev = cradle.Device
            ' A device takes this row only when it is in procStatus, has no error, and has "1" in
            ' dev for this row.
            If dev Is Nothing = False AndAlso dev.Status = procStatus AndAlso dev.err = 0 AndAlso InStr(dev(cylinderCnt - 1), "1") <> 0 Then
                If dev.Model = "EAGLE2" Then
                    ' isCatOff tells ExecuteBump's Finally block to turn the EAGLE2 CAT back on.
                    CatOnOff(False, dev, cylinderCnt)
                    isCatOff = True
                End If
                ' OrElse skips the valve write when the pump fails. Either failure marks the
                ' device ERR_COMMAND, so setProcErrorLog takes it out.
                If dev.BalvePompWrite([ON]) <> 0 OrElse dev.Cradle.ElectromagneticValveControlWrite(Solenoid - 1) <> 0 Then
                    WriteLogList(1, g_ClsAppMessage.GetMessage("Message061"))
                    dev.err = ERR_COMMAND
                End If
            End If
        Next
        ' Called for the row's valve even when no device took the gas.
        ExclusiveSolenoid("sigSolenoid" & Solenoid)
    End Sub

    ''' <summary>
    ''' Puts the devices that took the gas of this row back on valve index 0 (air).
    ''' </summary>
    Private Sub CloseGasValve(ByVal procStatus As BaseDevice.EnumStatus, ByVal cylinderCnt As Short)
        Dim dev As BaseDevice
        For Each cradle As BaseCradle In g_Cradles
            dev = cradle.Device
            ' Devices with IsSelected set are included in any status, so a device that errored
            ' during the row is still returned to air. err is not checked here.
            If dev Is Nothing = False AndAlso (dev.Status = procStatus OrElse dev.IsSelected) AndAlso InStr(dev(cylinderCnt - 1), "1") <> 0 Then
                If dev.Cradle.ElectromagneticValveControlWrite(0) <> 0 Then
                    WriteLogList(1, g_ClsAppMessage.GetMessage("Message061"))
                End If
            End If
        Next
        ExclusiveSolenoid("sigSolenoid1")
    End Sub

    ''' <summary>
    ''' Takes every device still in procStatus whose err is set out of the run: it goes to the
    ''' process's error status (read by CalResult/BumpResult and by the history writes), and its
    ''' error is written to the application log. Returns 0, or -1 when the log could not be written.
    ''' </summary>
    Private Function setProcErrorLog(ByVal dates As Date, ByVal procStatus As BaseDevice.EnumStatus, ByVal logOleDB As OleDbCon, ByVal calDatePc As Date, ByVal cylinderCnt As Integer) As Integer
        Dim dev As BaseDevice
        Try
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                ' A device is logged once, when it moves to its error status. After that its
                ' status no longer equals procStatus, so later steps skip it.
                If dev Is Nothing = False AndAlso dev.Status = procStatus AndAlso dev.err <> 0 Then
                    Select Case procStatus
                        Case BaseDevice.EnumStatus.Calibration
                            dev.Status = BaseDevice.EnumStatus.CalibrationError
                        Case BaseDevice.EnumStatus.Bump
                            dev.Status = BaseDevice.EnumStatus.BumpError
                        Case BaseDevice.EnumStatus.AlarmCheck
                            dev.Status = BaseDevice.EnumStatus.AlarmCheckError
                    End Select
                    ' A log line reads, for example, the time, then "A1 step 2 err", the error
                    ' code and the description. Step 0 is the air step.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Format(dates, "G") & " " & Trim(dev.SerialNo) & " step " & cylinderCnt & " err " & dev.err & " " & dev.ErrDescription)
                End If
            Next
            ' The list is refreshed even when no device changed. -1 is returned only when an
            ' exception stops the loop.
            RefreshDeviceListStatus()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Maps a device gas name (GasNameAndUnitStr) to the gas column of datRow that holds its
    ''' concentration, by the same same-gas/dependent-gas rule getSolenoid uses. Gas columns start
    ''' at index 4. Returns the name unchanged when no filled column matches.
    ''' </summary>
    Private Function sameGasCol(ByVal datRow As DataRow, ByVal gasName As String) As String
        ' Columns are tried in order from index 4, and the first filled column that is a dependent
        ' or the same gas wins. Null cells are skipped.
        For j As Integer = 4 To datRow.Table.Columns.Count - 1
            Dim colName As String = datRow.Table.Columns(j).ColumnName
            If Not datRow(j) Is DBNull.Value AndAlso (IsDependGas(gasName, colName) OrElse IsSameGas(gasName, colName)) Then
                Return colName
            End If
        Next
        Return gasName
    End Function
#End Region

End Class
