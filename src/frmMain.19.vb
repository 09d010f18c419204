' Runs an alarm check on docked instruments and reports the outcome. Each device waiting in
' AlarmCheckStandby is moved into AlarmCheck and its polling is paused. Two cradle analog channels
' are averaged before and during the device's alarm output, and each rise is compared with the
' cradle's thresholds. The result is stored in the database and kept in the device's LastStatus
' and AlarmCheckIsFail. AlarmCheckResult then turns that state into the visible Status, the cradle
' LED and optional result mails, which are built by SDMResultFormHead and SDMResultFormAlarmCheck.
' Status, LastStatus, err and polling on the global cradle list are shared state that every pass
' reads and restores.
Option Strict Off
Option Explicit On

Imports STRUCTURE_COMMON_SDM
Imports STRUCTURE_COMMON_SDM.GX3RDllCommand
Imports STRUCTURE_COMMON_SDM.BaseCommunication
Imports STRUCTURE_COMMON_SDM.BaseDevice.EnumStatus
Imports STRUCTURE_COMMON_SDM.GX3RDllCommand.CradleGX3R
Imports DockingE2.General

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

#Region "Alarm Check"


    ''' <summary>
    ''' Returns 0 when the check completes or when no device is selected, and -1 when an exception
    ''' reaches the outer handler. A date of 1/1/1900 means no date was given.
    ''' </summary>
    Private Function ExecuteAlarmCheck(ByVal calDatePc As Date) As Integer
        Dim LedCheckResult As Integer
        Dim BuzzerCheckResult As Integer
        Dim ZeroOrOneCheck As Boolean
        Dim DoneCheck As Boolean
        Dim err_Renamed As Integer
        Dim MDB As OleDbCon
        Dim strLog As String
        Dim rtn As Integer
        Dim BumpDatePc As Date = Now
        Dim cradle As BaseCradle
        Dim devs_str As String
        Dim devStr As String
        Dim sngADValSensor() As Double ' フラッシュ前の結果
        Dim loopCount As Integer
        Dim tStart As Date
        Dim sngADVal() As Double '300ms間のセンサの結果
        Dim errOccured As Boolean
        Dim device As BaseDevice
        Dim e3r As GX3R
        Dim sdm3r As CradleGX3R

        ' With no date given, the time taken on entry is used, so the stored record and the mail
        ' header carry the start time of the check.
        If calDatePc = #1/1/1900# Then
            calDatePc = BumpDatePc
        End If

        ZeroOrOneCheck = False
        DoneCheck = False
        err_Renamed = 0
        MDB = Nothing

        Try
            For Each cradle In g_Cradles 'SDM experiment:20/2/2007

                ' First pass: clear the per-device scratch fields on every docked device. Then
                ' promote those in AlarmCheckStandby to AlarmCheck. Every later pass acts only on
                ' Status = AlarmCheck, so this step alone decides which devices are tested.
                device = cradle.Device
                If Not device Is Nothing Then
                    device.intTmp2 = -1
                    device.err = 0
                    device.Did = False
                    device.BumpToCal = False
                    If device.Status = BaseDevice.EnumStatus.AlarmCheckStandby Then
                        device.Status = BaseDevice.EnumStatus.AlarmCheck
                        ' Polling stays off for the whole check and is switched back on in
                        ' AlarmCheckResult or in the outer error handler.
                        device.Cradle.EnablePolling = False
                        System.Threading.Thread.Sleep(500)
                        ' LastStatus starts as AlarmCheck and changes only when a measurement
                        ' finishes. AlarmCheckResult copies it into Status, so a device that was
                        ' never measured is still found in AlarmCheck there and is sent back to
                        ' Standby.
                        device.LastStatus = device.Status
                        ' Only SDM-3R cradles get the fail flag cleared and the alarm LED set
                        ' blinking orange while the check runs.
                        If cradle.Model = "SDM-3R" Then
                            CType(device, GX3R).AlarmCheckIsFail = False
                            rtn = device.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.ALARM)
                        End If
                        If calDatePc = #1/1/1900# Then
                            rtn = device.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                            rtn = device.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                        End If
                        device.IsSelected = True
                    Else
                        device.IsSelected = False
                    End If
                End If
            Next
            Me.RefreshDeviceListStatus()
            m_EnableAutoProcess = True

            'Without processing to initialize demo mode
            devs_str = ""
            devStr = ""
            ' Builds a comma-separated list of selected serial numbers. devStr is empty before the
            ' first entry and "," after it, so the list reads "A,B" with no leading comma. It only
            ' serves to detect an empty selection.
            For Each cradle In g_Cradles 'SDM E2 experiment 20/2/2007

                device = cradle.Device
                If Not device Is Nothing Then
                    If device.Status = BaseDevice.EnumStatus.AlarmCheck Then
                        devs_str = devs_str + devStr + device.SerialNo
                        devStr = ","
                    End If
                End If
            Next
            ' Nothing selected: return 0 without logging a start, writing LEDs or calling
            ' AlarmCheckResult.
            If devs_str = "" Then
                ExecuteAlarmCheck = 0 'Cancel
                Exit Function
            End If

            strLog = g_ClsAppMessage.GetMessage("Message649") 'Start Alarm Check.

            'Apply log for unit selected in Unit List, not only one in Display
            WriteLogList(1, strLog)
            Try
                ' One connection serves every device in the loop and is closed in the Finally
                ' block.
                MDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                'Before processing take a rest(a moment)
                For Each cradle In g_Cradles 'SDM E2 experiment 20/2/2007

                    device = cradle.Device
                    If Not device Is Nothing Then
                        If device.Status = BaseDevice.EnumStatus.AlarmCheck Then
                            ' The measurement assumes each selected device is a GX3R docked in a
                            ' CradleGX3R. Any other type throws InvalidCastException, which the
                            ' inner handler catches, and the remaining devices are then skipped.
                            e3r = CType(device, GX3R)
                            sdm3r = CType(device.Cradle, CradleGX3R)

                            ' The check is started with "0,0,0" before the baseline is taken.
                            ' DateDiff in seconds counts second boundaries crossed, so this wait
                            ' lasts between about one and two seconds. DoEvents keeps the form
                            ' responsive meanwhile.
                            e3r.AlarmCheckStart("0,0,0")
                            tStart = Now
                            Do While DateDiff(DateInterval.Second, tStart, Now) <= 1
                                System.Threading.Thread.Sleep(10)
                                System.Windows.Forms.Application.DoEvents()
                            Loop

                            ' The array is re-created, zeroed, for every device so sums never
                            ' carry over from the previous device.
                            ReDim sngADValSensor(4)
                            loopCount = 0
                            tStart = Now
                            ' Baseline window of about two to three seconds, one sample roughly
                            ' every 50 ms plus read time. Val turns the channel text into a
                            ' number, and text with no leading digits counts as 0.
                            Do While DateDiff(DateInterval.Second, tStart, Now) <= 2
                                sdm3r.ADValueRead()
                                sngADValSensor(EnumADValue.SENSOR1) = sngADValSensor(EnumADValue.SENSOR1) + Val(sdm3r.ADValue.Read.Ch(EnumADChannel.AD_ANALOG3)) 'voltage sensor 1
                                sngADValSensor(EnumADValue.SENSOR2) = sngADValSensor(EnumADValue.SENSOR2) + Val(sdm3r.ADValue.Read.Ch(EnumADChannel.AD_ANALOG4)) 'voltage sensor 2

                                ' Only the Pro model also reads three more channels from the
                                ' instrument itself.
                                If device.Model = "GX-3R Pro" Then
                                    device.ADValueRead()
                                    sngADValSensor(EnumADValue.SENSOR3) = sngADValSensor(EnumADValue.SENSOR3) + Val(device.ADValue.Read.Ch(EnumADChannel.AD_ANALOG14)) 'voltage sensor 3
                                    sngADValSensor(EnumADValue.SENSOR4) = sngADValSensor(EnumADValue.SENSOR4) + Val(device.ADValue.Read.Ch(EnumADChannel.AD_ANALOG15)) 'voltage sensor 4
                                    sngADValSensor(EnumADValue.SENSOR5) = sngADValSensor(EnumADValue.SENSOR5) + Val(device.ADValue.Read.Ch(EnumADChannel.AD_ANALOG16)) 'voltage sensor 5
                                End If

                                loopCount += 1
                                System.Threading.Thread.Sleep(50)
                                System.Windows.Forms.Application.DoEvents()
                            Loop

                            ' loopCount is at least 1, because the loop tests its condition first
                            ' and the elapsed count starts at 0, so these divisions never divide
                            ' by zero.
                            sngADValSensor(EnumADValue.SENSOR1) = sngADValSensor(EnumADValue.SENSOR1) / loopCount
                            sngADValSensor(EnumADValue.SENSOR2) = sngADValSensor(EnumADValue.SENSOR2) / loopCount

                            If device.Model = "GX-3R Pro" Then
                                sngADValSensor(EnumADValue.SENSOR3) = sngADValSensor(EnumADValue.SENSOR3) / loopCount
                                sngADValSensor(EnumADValue.SENSOR4) = sngADValSensor(EnumADValue.SENSOR4) / loopCount
                                sngADValSensor(EnumADValue.SENSOR5) = sngADValSensor(EnumADValue.SENSOR5) / loopCount
                            End If

                            ' The check is restarted with "1,1,0" and the same two cradle channels
                            ' are averaged over a window of about four to five seconds.
                            e3r.AlarmCheckStart("1,1,0")
                            ReDim sngADVal(2)
                            loopCount = 0
                            tStart = Now
                            Do While DateDiff(DateInterval.Second, tStart, Now) <= 4
                                sdm3r.ADValueRead()
                                sngADVal(EnumADValue.SENSOR1) = sngADVal(EnumADValue.SENSOR1) + Val(sdm3r.ADValue.Read.Ch(EnumADChannel.AD_ANALOG3)) 'voltage sensor 1
                                sngADVal(EnumADValue.SENSOR2) = sngADVal(EnumADValue.SENSOR2) + Val(sdm3r.ADValue.Read.Ch(EnumADChannel.AD_ANALOG4)) 'voltage sensor 2
                                loopCount += 1
                                System.Threading.Thread.Sleep(50)
                                System.Windows.Forms.Application.DoEvents()
                            Loop

                            sngADVal(EnumADValue.SENSOR1) = sngADVal(EnumADValue.SENSOR1) / loopCount
                            sngADVal(EnumADValue.SENSOR2) = sngADVal(EnumADValue.SENSOR2) / loopCount

                            ' The check is ended before the results are judged. The ThreadAbort
                            ' handler below also ends it for any device still in AlarmCheck.
                            e3r.AlarmCheckEnd()

                            ' Set once any device has finished measuring. It decides whether mails
                            ' are built and whether the abort path shows the result.
                            DoneCheck = True

                            ' LED passes when the mean rise reaches Data1. Example: baseline 0.20,
                            ' during 0.95, threshold 0.50 gives a rise of 0.75, so PASS. During
                            ' 0.60 gives 0.40, so FAIL, and the fail flag is set. The buzzer uses
                            ' SENSOR2 and Data2 in the same way.
                            If sngADVal(EnumADValue.SENSOR1) - sngADValSensor(EnumADValue.SENSOR1) >= CType(e3r.Cradle, CradleGX3R).AlarmCheckThreshold.Data1 Then
                                LedCheckResult = EnumCheckResult.PASS
                            Else
                                LedCheckResult = EnumCheckResult.FAIL
                                CType(device, GX3R).AlarmCheckIsFail = True
                            End If

                            If sngADVal(EnumADValue.SENSOR2) - sngADValSensor(EnumADValue.SENSOR2) >= CType(e3r.Cradle, CradleGX3R).AlarmCheckThreshold.Data2 Then
                                BuzzerCheckResult = EnumCheckResult.PASS
                            Else
                                BuzzerCheckResult = EnumCheckResult.FAIL
                                CType(device, GX3R).AlarmCheckIsFail = True
                            End If


                            ' err_Renamed is set to -1 and setHeaderBuffer is called before
                            ' InsertAlarmCheck. InsertAlarmCheck stores both results with the
                            ' cradle serial and the check date through the shared connection.
                            err_Renamed = -1
                            e3r.setHeaderBuffer()
                            e3r.InsertAlarmCheck(MDB, device.Cradle.SerialNumber.Read, calDatePc, LedCheckResult, BuzzerCheckResult, err_Renamed)

                            ' Only LastStatus changes here; Status stays AlarmCheck until
                            ' AlarmCheckResult copies LastStatus across.
                            If Not CType(device, GX3R).AlarmCheckIsFail Then
                                device.LastStatus = BaseDevice.EnumStatus.AlarmCheckSuccess
                            Else
                                device.LastStatus = BaseDevice.EnumStatus.AlarmCheckFail
                            End If

                        End If
                    End If
                Next
            Catch tae As System.Threading.ThreadAbortException
                ' The runtime raises ThreadAbortException again at the end of this handler. After
                ' the Finally block runs, control goes to the outer abort handler and the call to
                ' AlarmCheckResult below is skipped. Before that, every device still in AlarmCheck
                ' has its check ended.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, tae.Message & vbCrLf & tae.StackTrace)
                strLog = g_ClsAppMessage.GetMessage("Message093") 'Command %1 failed.
                WriteLogList(1, strLog)
                CommandEnable(EnumRescue.ThreadAbort) 'Enable control on Rescue Form
                For Each cradle In g_Cradles 'SDM E2 experiment 20/2/2007

                    device = cradle.Device
                    If Not device Is Nothing Then
                        If device.Status = BaseDevice.EnumStatus.AlarmCheck Then
                            e3r = CType(device, GX3R)
                            e3r.AlarmCheckEnd()
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Other exceptions are logged and absorbed here, so execution continues to
                ' AlarmCheckResult with whatever results were set before the failure.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                strLog = g_ClsAppMessage.GetMessage("Message093") 'Command %1 failed.
                WriteLogList(1, strLog)
                CommandEnable(EnumRescue.ThreadAbort) ' Enable control on Rescue Form
            Finally
                ' Runs on every path, including abort, so the connection opened above is always
                ' disconnected.
                If Not MDB Is Nothing Then
                    MDB.Disconnect()
                    MDB = Nothing
                End If
            End Try

            ' The two results passed here are the last values assigned in the loop. DoneCheck
            ' tells AlarmCheckResult whether any measurement finished.
            AlarmCheckResult(calDatePc, LedCheckResult, BuzzerCheckResult, DoneCheck)

            'Show the last result on 7-segment LED
            Call ShowResult(2)

            strLog = g_ClsAppMessage.GetMessage("Message650")
            'Apply log for unit selected in Unit List, not only one in Display
            WriteLogList(1, strLog)
        Catch tae As System.Threading.ThreadAbortException
            ' Abort path: logs the aborted message and still runs AlarmCheckResult, so statuses,
            ' LEDs and polling are restored. The last result is shown only if a measurement had
            ' finished.
            strLog = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String193"), "", "") 'Your %1 is aborted.
            WriteLogList(1, strLog)
            Call AlarmCheckResult(calDatePc, LedCheckResult, BuzzerCheckResult, DoneCheck)
            If DoneCheck Then
                Call ShowResult(2)
            End If
        Catch ex As Exception
            ' Errors with this Err.Number skip logging and the message, but the cleanup below
            ' still runs.
            If Err.Number <> -2147220991 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                strLog = g_ClsAppMessage.GetMessage("Message000") 'An unexpected error has occurred.
                WriteLogList(1, strLog)
            End If

            ' Each device still in AlarmCheck that has no error code gets err -9 and a
            ' description. If any device was marked, a process error record is written through a
            ' fresh connection.
            errOccured = False
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    If device.Status = BaseDevice.EnumStatus.AlarmCheck Then
                        If device.err = 0 Then
                            device.err = -9
                            device.ErrDescription = "14807:ExecuteAlarmCheck() ?"
                            errOccured = True
                        End If
                    End If
                End If
            Next
            If errOccured = True Then
                MDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                rtn = setProcErrorLog(BumpDatePc, BaseDevice.EnumStatus.Bump, MDB, calDatePc,
                    dtbSolenoidAndGas.Rows.Count + 1)
                MDB.Disconnect()
                MDB = Nothing
            End If
            ' Every docked device gets err reset to 0 and polling re-enabled. Devices in
            ' AlarmCheckError that carried an error also have their auto power-off time pushed
            ' forward.
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    If device.Status = BaseDevice.EnumStatus.AlarmCheckError And device.err <> 0 Then
                        device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                    End If
                    device.err = 0
                    device.Cradle.EnablePolling = True
                End If 'SDM E2 experiment 20/2/2007
            Next

            Call ShowResult(2)

            strLog = g_ClsAppMessage.GetMessage("Message091") 'Alarm check failed.

            WriteLogList(1, strLog)
            ' Unlike the abort path, this path does not call AlarmCheckResult.
            Return -1
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Devices still in AlarmCheck take LastStatus as their Status and get a green or red alarm
    ''' LED. Devices in AlarmCheckError with an error code get a blinking red LED. Result mails are
    ''' queued along the way and sent together in the Finally block. Every docked device gets
    ''' polling back and a fresh auto power-off time.
    ''' </summary>
    Private Sub AlarmCheckResult(
        ByVal calDatePc As Date, ByVal LEDResult As Integer,
        ByVal BuzzerResult As Integer, ByVal doneCheck As Boolean)
        Dim oCradle As BaseCradle
        Dim oDeviceTmp As BaseDevice
        Dim retVal As Integer

        'Update Status to LastStatus
        'BeforeBlinkingStatus by device each
        Dim oMail As New modMail
        Dim intNumberOfEmail As Integer = 0
        Dim MailStr As String = ""

        Try
            For Each oCradle In g_Cradles
                oDeviceTmp = oCradle.Device
                If oDeviceTmp Is Nothing Then
                    Continue For
                End If
                ' Only devices the check touched are handled; any other status falls through to
                ' the common cleanup at the end of the loop.
                If oDeviceTmp.Status = BaseDevice.EnumStatus.AlarmCheck Then
                    'Provide the Date time and Time

                    oDeviceTmp.Status = oDeviceTmp.LastStatus

                    ' MailStr is rebuilt only for completed checks on GX-3R models; otherwise it
                    ' keeps whatever it held before.
                    If doneCheck AndAlso (oDeviceTmp.Model = "GX-3R" OrElse
                                          oDeviceTmp.Model = "GX-3R Pro") Then

                        MailStr = SDMResultFormHead(oDeviceTmp, calDatePc, "ALARM CHECK")
                        MailStr = MailStr & SDMResultFormAlarmCheck(LEDResult, BuzzerResult)
                    End If

                    ' A device that is not a GX3R throws here. The handler below logs it, ends the
                    ' loop, and still sends the mails already queued.
                    If Not CType(oDeviceTmp, GX3R).AlarmCheckIsFail Then
                        retVal = oDeviceTmp.Cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.ALARM)

                        ' Passing results are mailed only when SendOnlyFail is off, while failures
                        ' are mailed whenever SendEmail is on. Init is repeated for each mail with
                        ' the same settings, and spaces are stripped from the server address.
                        If doneCheck AndAlso
                            (oDeviceTmp.Model = "GX-3R" OrElse oDeviceTmp.Model = "GX-3R Pro") AndAlso
                                g_Setting.SendEmail AndAlso Not g_Setting.SendOnlyFail Then
                            oMail.Init(g_Setting.SendFrom, g_Setting.SendTo,
                                       g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain,
                                       g_Setting.TimeZone)
                            oMail.addMailData("Result of " & oDeviceTmp.SerialNumber.Read, MailStr)
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, MailStr)
                            intNumberOfEmail += 1
                        End If
                    Else
                        retVal = oDeviceTmp.Cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.ALARM)
                        If doneCheck AndAlso
                         (oDeviceTmp.Model = "GX-3R" OrElse oDeviceTmp.Model = "GX-3R Pro") AndAlso
                                g_Setting.SendEmail Then
                            oMail.Init(g_Setting.SendFrom, g_Setting.SendTo,
                                       g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain,
                                       g_Setting.TimeZone)
                            oMail.addMailData("Result of " & oDeviceTmp.SerialNumber.Read, MailStr)
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, MailStr)
                            intNumberOfEmail += 1
                        End If
                    End If


                    'SDMのステータスをチェック
                    If oDeviceTmp.Status = BaseDevice.EnumStatus.AlarmCheck Then
                        ' Status is still AlarmCheck only when LastStatus was never updated,
                        ' meaning no measurement ran; the device returns to Standby with a steady
                        ' orange LED.
                        oDeviceTmp.Status = BaseDevice.EnumStatus.Standby
                        retVal = oDeviceTmp.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.ALARM)
                    End If
                ElseIf oDeviceTmp.Status = BaseDevice.EnumStatus.AlarmCheckError And oDeviceTmp.err <> 0 Then
                    'Abnormal case
                    retVal = oDeviceTmp.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_RED, BaseCradle.EnumLEDPosition.ALARM)

                    ' Error devices are reported with -2 for both tests, which
                    ' SDMResultFormAlarmCheck prints as FAIL.
                    If doneCheck AndAlso
                     (oDeviceTmp.Model = "GX-3R" OrElse oDeviceTmp.Model = "GX-3R Pro") Then
                        MailStr = SDMResultFormHead(oDeviceTmp, calDatePc, "ALARM CHECK")
                        MailStr = MailStr & SDMResultFormAlarmCheck(-2, -2) 'Error result for LED and buzzer
                        If g_Setting.SendEmail Then
                            oMail.Init(g_Setting.SendFrom, g_Setting.SendTo,
                                       g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain,
                                       g_Setting.TimeZone)
                            oMail.addMailData("Result of " & oDeviceTmp.SerialNumber.Read, MailStr)
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, MailStr)
                            intNumberOfEmail += 1
                        End If
                    End If
                End If
                ' Runs for every docked device whatever its status: polling resumes and auto
                ' power-off is set WaitingTimeForAutoPowerOff seconds from now.
                oDeviceTmp.Cradle.EnablePolling = True
                oDeviceTmp.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
            Next 'SDM E2 experiment 20/2/2007


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' A single Send delivers every queued mail, even after an exception, provided a check
            ' finished and at least one mail was added.
            If doneCheck AndAlso intNumberOfEmail > 0 Then
                oMail.Send()
            End If
            oMail = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the SDM form; any failure is logged and shown in an error box instead of propagating.
    ''' </summary>
    Private Sub mniSDMOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mniSDMOpen.Click
        Try
            Call ShowSDMForm()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim ErrMsg As String = g_ClsAppMessage.GetMessage("Message000") 'An unexpected error has occurred.
            MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the mail header as label, tab, value lines. PadRight only pads, so a longer value
    ''' pushes the following columns. Right(Item, 11) keeps the last 11 characters, and "ALARM
    ''' CHECK" is exactly 11.
    ''' </summary>
    Private Function SDMResultFormHead(ByRef dev As BaseDevice, ByVal calDatePc As Date, ByVal Item As String) As String
        Dim Mail As String = ""
        Mail = Mail & "Model        :" & vbTab & dev.Model.PadRight(9) & vbNewLine
        Mail = Mail & "Serial No    :" & vbTab & dev.SerialNumber.Read.PadRight(20) & vbNewLine
        Mail = Mail & "Station ID   :" & vbTab & dev.Station.PadRight(16) & vbNewLine
        Mail = Mail & "User ID      :" & vbTab & dev.User.PadRight(16) & vbNewLine
        Mail = Mail & "SDM Model    :" & vbTab & dev.Cradle.Model.PadRight(9) & vbNewLine
        Mail = Mail & "SDM Serial No:" & vbTab & dev.Cradle.SerialNumber.Read.PadRight(20) & vbNewLine
        Mail = Mail & "Date Time    :" & vbTab & Microsoft.VisualBasic.Format(calDatePc, "yyyy/MM/dd") & vbTab & Microsoft.VisualBasic.Format(calDatePc, "HH:mm:ss") & vbNewLine
        Mail = Mail & "Item         :" & vbTab & Microsoft.VisualBasic.Right(Item, 11) & vbNewLine
        Return Mail
    End Function

    ''' <summary>
    ''' Two-row table of LED and buzzer results. Only a value of 1 prints PASS; any other value,
    ''' including -2, prints FAIL.
    ''' </summary>
    Private Function SDMResultFormAlarmCheck(ByVal led As Integer, ByVal buzzer As Integer) As String
        Dim Mail As String = ""
        Mail = Mail & "Test Type    :" & vbTab & "LED".PadRight(9) & vbTab & "BUZZER".PadRight(9) & vbNewLine
        Mail &= "Pass/Fail?   :" & vbTab & IIf(led = 1, "PASS", "FAIL").PadRight(4) & vbTab & IIf(buzzer = 1, "PASS", "FAIL").PadRight(4) & vbNewLine
        Return Mail
    End Function

#End Region
End Class
