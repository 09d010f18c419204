' Processes the outcome of a bump or calibration run for every docked device, checks device flow
' readings, switches gas-specific sensors for the cylinder in use, and runs a background COM-port
' monitor. BumpResult walks g_Cradles and restores each device's saved status. It sets cradle LEDs
' and collects result mails, then sends them in one batch. The sensor helpers read the device's
' Cylinder flag string for a 1-based cylinder number. They write to the device and mark switched
' devices through the shared booleanTmp and datetimeTmp fields. ComCheckStart keeps ComCheck
' alive; ComCheck rescans ports about once a second while g_EnableComCheck is set.
Option Strict Off
Option Explicit On

Imports System.Xml.XPath
Imports System.IO.Ports
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Mail is collected only when doneBump is set and the model is GX-3R or GX-3R Pro. Passing
	''' bump and calibration-success results are skipped when SendOnlyFail is set, while failures
	''' and bump errors are mailed whenever SendEmail is set. Every message goes out in a single
	''' Send in Finally, so mails queued before an exception are still delivered.
	''' </summary>
	Private Sub BumpResult(ByVal forceCalibration As Boolean, ByVal isAuto As Boolean, ByVal calDatePc As Date, ByVal doneBump As Boolean)

		Dim myMail As New modMail
		' Send is skipped when this stays zero, so a run with nothing to report sends no mail.
		Dim mailCount As Integer = 0

		Dim strMailBody As String = "" 'for mail or log file

		Dim rtn As Integer 'return for func
		Dim gcr As BaseCradle
		Dim gcd As BaseDevice

		Try
			For Each gcr In g_Cradles
				gcd = gcr.Device
				If gcd Is Nothing = False Then
					' Devices moved from bump into calibration (BumpToCal) are treated like bump
					' devices here, so their bump result is reported too.
					If gcd.Status = BaseDevice.EnumStatus.Bump OrElse _
						(gcd.BumpToCal And gcd.Status = BaseDevice.EnumStatus.Calibration) Then
						' Status is put back before the LED and mail steps, so the
						' forceCalibration branch and the Bump check below both see the restored
						' value. For example, a device whose LastStatus was CalibrationFail ends
						' up showing a red CAL LED.
						gcd.Status = gcd.LastStatus
						If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
							strMailBody = SDMResultFormHead(gcd, calDatePc, "BUMP TEST")
							strMailBody &= SDMResultFormBump(gcd)
						End If
						If gcd.BumpIsFail = False Then
							rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.BUMP)
							If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
								If g_Setting.SendEmail AndAlso g_Setting.SendOnlyFail = False Then
									' Init is repeated before each addMailData with the same
									' settings, and any spaces are stripped from the server
									' address.
									myMail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
									myMail.addMailData("Result of " & gcd.SerialNumber.Read, strMailBody)
									g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, strMailBody)
									mailCount += 1
								End If
							End If
						Else
							rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.BUMP)
							If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
								If g_Setting.SendEmail Then
									myMail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
									myMail.addMailData("Result of " & gcd.SerialNumber.Read, strMailBody)
									g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, strMailBody)
									mailCount += 1
								End If
							End If
						End If
						' The body is rebuilt under a CALIBRATION heading, and the CAL LED is set
						' from LastStatus. Any LastStatus other than CalibrationFail or
						' CalibrationSuccess leaves the CAL LED and mail untouched.
						If forceCalibration Then
							If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
                                strMailBody = SDMResultFormHead(gcd, calDatePc, "CALIBRATION")
                                strMailBody &= SDMResultFormBump(gcd)
                            End If
							If gcd.LastStatus = BaseDevice.EnumStatus.CalibrationFail Then
								rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.CAL)
								If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
									If g_Setting.SendEmail Then
										myMail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
										myMail.addMailData("Result of " & gcd.SerialNumber.Read, strMailBody)
										g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, strMailBody)
										mailCount += 1
									End If
								End If
							ElseIf gcd.LastStatus = BaseDevice.EnumStatus.CalibrationSuccess Then
								rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.CAL)
								If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
									If g_Setting.SendEmail AndAlso g_Setting.SendOnlyFail = False Then
										myMail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
										myMail.addMailData("Result of " & gcd.SerialNumber.Read, strMailBody)
										g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, strMailBody)
										mailCount += 1
									End If
								End If
							End If
						End If
						' This is true only when the restored status was itself Bump. Such a
						' device drops to Standby with an orange bump LED so it does not stay in
						' Bump.
						If gcd.Status = BaseDevice.EnumStatus.Bump Then
							gcd.Status = BaseDevice.EnumStatus.Standby
							rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
						End If
					Else
						' Devices that are not in bump or calibration are reported only when they
						' are in BumpError with a nonzero error code.
						If gcd.Status = BaseDevice.EnumStatus.BumpError And gcd.err <> 0 Then
							If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
								strMailBody = SDMResultFormHead(gcd, calDatePc, "BUMP TEST")
                                strMailBody &= SDMResultFormBump(gcd)
                            End If
							' An error code of -4 gives a blinking green bump LED, and every other
							' code gives blinking red.
							Select Case gcd.err
								Case -4
									rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_GREEN, BaseCradle.EnumLEDPosition.BUMP)
								Case Else
									rtn = gcd.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_RED, BaseCradle.EnumLEDPosition.BUMP)
							End Select
							If doneBump AndAlso (gcd.Model = "GX-3R" OrElse gcd.Model = "GX-3R Pro") Then
								If g_Setting.SendEmail Then
									myMail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
									myMail.addMailData("Result of " & gcd.SerialNumber.Read, strMailBody)
									g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, strMailBody)
									mailCount += 1
								End If
							End If
						End If
					End If

                    ' Runs for each docked device whatever branch was taken above. Polling is
                    ' re-enabled and the auto power-off deadline is reset; for example, a
                    ' WaitingTimeForAutoPowerOff of 300 puts it five minutes from now.
                    gcd.Cradle.EnablePolling = True
					If isAuto Then
						CheckCalibrationDate(gcd, isAuto)
					End If
                    gcd.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                End If
			Next
		Catch ex As Exception
			' An exception ends the loop at the failing cradle, so later cradles are not processed
			' in this call.
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
		Finally
			If doneBump AndAlso mailCount > 0 Then
				myMail.Send()
			End If
			myMail = Nothing
		End Try

	End Sub
	''' <summary>
	''' Returns True when flow is in range and False when it is out of range; errHard starts True
	''' and is cleared on a fault. EAGLE2 fails when the threshold is at or below AD channel 6.
	''' GX-2012 needs channel 0 between BaseFlow plus threshold and FlowUpperLevel. With BaseFlow
	''' 100, threshold 20 and upper level 500, a reading of 110 fails low, 600 fails over, and 300
	''' passes. Models not listed return True.
	''' </summary>
	Private Function FlowCheck(ByVal dev As BaseDevice) As Boolean
		Dim errHard As Boolean = True
		' Used only in the log text.
		Dim cErr As Short = dev.Cradle.CradleErrorCount

		If dev.Model = "EAGLE2" Then
			If dev.FlowValueThreshold.Read <= dev.ADValue.Read.Ch(6) Then
				errHard = False
				g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG_HARD, "Low Flow (" & Trim(dev.SerialNo) & ") [" & cErr & "] " & dev.FlowValueThreshold.Read & "<" & dev.ADValue.Read.Ch(6))
			End If
		ElseIf dev.Model = "GX-2012" Then
			If dev.BaseFlow + dev.FlowValueThreshold.Read > dev.ADValue.Read.Ch(0) Then
				errHard = False
				g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG_HARD, "Low Flow (" & Trim(dev.SerialNo) & ") [" & cErr & "] " & dev.BaseFlow + dev.FlowValueThreshold.Read & " > " & dev.ADValue.Read.Ch(0))
			ElseIf dev.FlowUpperLevel < dev.ADValue.Read.Ch(0) Then
				errHard = False
				g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG_HARD, "Over Flow (" & Trim(dev.SerialNo) & ") [" & cErr & "] " & dev.FlowUpperLevel & " < " & dev.ADValue.Read.Ch(0))
			End If
		Else
			' These models compare the measured FlowVolume against the threshold instead of raw AD
			' channels.
			If (dev.Model = "GX-2009") Or (dev.Model = "CX-2") Or (dev.Model = "GP-03") Or (dev.Model = "HS-03") Or (dev.Model = "CO-03") Or (dev.Model = "OX-03") _
            Or (dev.Model = "GX-3R") Or (dev.Model = "GX-3R Pro") Then
                If dev.FlowVolume.Read < dev.FlowValueThreshold.Read Then
                    errHard = False
                    g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG_HARD, "Low Flow (" & Trim(dev.SerialNo) & ") [" & cErr & "] " & dev.FlowValueThreshold.Read & " > " & dev.FlowVolume.Read)
                End If

            End If
        End If

        FlowCheck = errHard
	End Function
	''' <summary>
	''' Uses the cylinder flag string: character 1 selects the LEL zero-offset pattern and adds 10
	''' to gasF. Character 5 selects the span pattern and adds 100. If neither flag is set, gasF is
	''' overwritten with 1 rather than added to. FlammableNew devices use pattern numbers 3 and 4
	''' instead of 1 and 2. Because gasF is ByRef, callers can accumulate across calls; for example,
	''' 0 becomes 10 for a cylinder whose string starts with "1".
	''' </summary>
	Private Function lelvol(ByRef dev As BaseDevice, ByVal cylinderCnt As Integer, ByRef gasF As Integer) As Integer

		Dim rtn As Integer = 0
		Try

            If Mid(dev.Cylinder(cylinderCnt - 1), 1, 1) = "1" Then ' LEL zero offset
                If rtn = 0 Then
                    If dev.FlammableNew Then
                        rtn = dev.FlammablePatternWrite(3, 0)
                    Else
                        rtn = dev.FlammablePatternWrite(1, 0)
                    End If

                End If

                gasF = gasF + 10

            ElseIf Mid(dev.Cylinder(cylinderCnt - 1), 5, 1) = "1" Then
                If rtn = 0 Then
                    If dev.FlammableNew Then
                        rtn = dev.FlammablePatternWrite(4, 0)
                    Else
                        rtn = dev.FlammablePatternWrite(2, 0) ' vol span
                    End If

                End If
                gasF = gasF + 100
            Else
                gasF = 1
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        ' Returns the pattern write's result, or 0 when no write happened or an exception was
        ' thrown before the write returned.
        lelvol = rtn
    End Function

    ''' <summary>
    ''' Targets GX-2012 devices in Calibration or Bump with no error, where sensor slot 3 is an IR
    ''' ppm sensor and the cylinder flag character 4 is "1". booleanTmp is cleared first for each
    ''' docked device, so afterwards it marks exactly the devices whose ppm range write succeeded.
    ''' </summary>
    Private Function ppmOn(ByVal cylinderCnt As Integer, ByVal onoff As Integer, ByVal DryFlag As Integer) As Integer

		Dim rtn As Integer
		Dim dev As BaseDevice = Nothing
		Dim gcr As BaseCradle
		Dim cnt As Integer = 0 ' count of power on GX-2012

		For Each gcr In g_Cradles
			dev = gcr.Device
			If dev Is Nothing = False Then
				dev.booleanTmp = False
				If (dev.Status = BaseDevice.EnumStatus.Calibration Or dev.Status = BaseDevice.EnumStatus.Bump) AndAlso _
			   dev.err = BaseDevice.EnumError.OK AndAlso _
			   dev.Model = "GX-2012" Then


                    If dev.SensorType.Read.Type(3) = BaseDevice.ENUM_SCHEM_SENSOR.IR_PPM_SENSOR AndAlso
                        Mid(dev.Cylinder(cylinderCnt - 1), 4, 1) = "1" Then

						' Time is taken before the write, so any elapsed time measured later
						' counts from the attempt.
						dev.datetimeTmp = Now 'get time
                        rtn = dev.ppmRangeWrite(onoff) ' ppm ch3 ngas

						If Not rtn = 0 Then
							dev.err = BaseDevice.EnumError.NO_RESPONSE
						Else
							dev.booleanTmp = True
							cnt = cnt + 1
						End If
						' The dry flag is written only when switching on. A failure here sets
						' NO_RESPONSE even if the range write succeeded.
						If onoff = 1 Then
							rtn = dev.ShDryWrite(DryFlag)
							If Not rtn = 0 Then
								dev.err = BaseDevice.EnumError.NO_RESPONSE
							End If
						End If

					End If

				End If
			End If

		Next

	End Function

	''' <summary>
	''' Uses the same device selection as ppmOn but writes only the dry flag. Write failures show up
	''' only in dev.err, because the result returned is rtn2, which stays 0.
	''' </summary>
	Private Function SHwet_dry(ByVal cylinderCnt As Integer, ByVal DryFlag As Integer) As Integer
		Dim rtn As Integer
		Dim rtn2 As Integer = 0
		Dim dev As BaseDevice = Nothing
		Dim gcr As BaseCradle

		For Each gcr In g_Cradles
			dev = gcr.Device
			If dev Is Nothing = False Then
				dev.booleanTmp = False
				If (dev.Status = BaseDevice.EnumStatus.Calibration Or dev.Status = BaseDevice.EnumStatus.Bump) AndAlso _
			   dev.err = BaseDevice.EnumError.OK AndAlso _
			   dev.Model = "GX-2012" Then
                    If dev.SensorType.Read.Type(3) = BaseDevice.ENUM_SCHEM_SENSOR.IR_PPM_SENSOR AndAlso Mid(dev.Cylinder(cylinderCnt - 1), 4, 1) = "1" Then

                        rtn = dev.ShDryWrite(DryFlag)
                        If Not rtn = 0 Then
                            dev.err = BaseDevice.EnumError.NO_RESPONSE
                        End If

					End If

				End If
			End If

		Next
		SHwet_dry = rtn2

	End Function
	''' <summary>
	''' A catOnOff of -100 leaves the device untouched. With ShowOn the catalytic sensor is forced
	''' on; otherwise it is on only when cylinder flag character 1 is "1". booleanTmp and
	''' datetimeTmp record the on state and when it was switched on.
	''' </summary>
	Private Sub EnableCat(ByVal ShowOn As Boolean, ByRef dev As BaseDevice, Optional ByVal cylinderCnt As Short = 1)
		If dev.catOnOff <> -100 Then
			If ShowOn = False Then
				If Mid(dev.Cylinder(cylinderCnt - 1), 1, 1) = "1" Then ' catalitic
                    dev.catOnOffWrite(1)
                    dev.datetimeTmp = Now
                    dev.booleanTmp = True
                Else
                    dev.catOnOffWrite(0)
                    dev.booleanTmp = False
                End If
			Else
                dev.catOnOffWrite(1)
                dev.datetimeTmp = Now
                dev.booleanTmp = True
            End If
		End If
	End Sub
	''' <summary>
	''' Like EnableCat, but the choice comes from sensor positions 4 through SensorCmdCount-1 whose
	''' cylinder flag is "1". The flag for position cnt is character cnt+1, since Mid is 1-based.
	''' Any flagged IR sensor, or flagged LEL-type CH4, IBU or HC sensor with unit 0, turns the
	''' catalytic sensor off; otherwise it is turned on.
	''' </summary>
	Private Sub CatOnOff(ByVal ShowOn As Boolean, ByRef dev As BaseDevice, Optional ByVal cylinderCnt As Short = 1)
		' GX-2009 only power on when no IR condition

		Dim gascyl As String
		Dim cnt As Integer

		Dim ir As Boolean = False
        Dim pos(6) As Integer

        If dev.catOnOff <> -100 Then ' GAS-230557

            If ShowOn = False Then 'GASBusy.ShowOn 
                gascyl = dev.Cylinder(cylinderCnt - 1)
                For cnt = 4 To dev.SensorCmdCount - 1
                    If Mid(gascyl, cnt + 1, 1) = "1" Then
                        If dev.SensorType.Read.Type(cnt) = BaseDevice.ENUM_SCHEM_SENSOR.IR_SENSOR Then
                            ir = True
                        Else
                            If dev.SensorType.Read.Type(cnt) = BaseDevice.ENUM_SCHEM_SENSOR.LEL Then 'GAS-225976
                                If dev.Name.Read.Data(cnt) = "CH4" Or dev.Name.Read.Data(cnt) = "IBU" Or dev.Name.Read.Data(cnt) = "HC" Then
                                    If dev.Unit.Read.Data(cnt) = 0 Then ' LEL Unit
                                        ir = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                If ir = True Then

                    dev.catOnOffWrite(0)
                    dev.booleanTmp = False
                Else
                    dev.catOnOffWrite(1)
                    dev.datetimeTmp = Now
                    dev.booleanTmp = True
                End If
            Else
                dev.catOnOffWrite(1)
                dev.datetimeTmp = Now
                dev.booleanTmp = True
            End If
        End If
    End Sub
	''' <summary>
	''' When enabling, returns -1 without changing anything if an owned frmConfig is open; otherwise
	''' CommandEnable is called with zero. Disabling does nothing and returns 0.
	''' </summary>
	Public Function PollingEnable(ByVal IsEnable As Boolean) As Integer
		If IsEnable Then
			Dim frmm As Form
			For Each frmm In Me.OwnedForms
				If TypeOf frmm Is frmConfig Then
					Return -1
				End If
			Next frmm
			CommandEnable(&H0)
		End If

		PollingEnable = 0

	End Function
	''' <summary>
	''' Stops at the first docked device with the given status; empty cradles are ignored.
	''' </summary>
	Public Function checkStatus(ByVal sts As BaseDevice.EnumStatus) As Boolean
		Dim gcd As BaseDevice
		Dim gcr As BaseCradle

		checkStatus = False

		For Each gcr In g_Cradles
			gcd = gcr.Device
			If gcd Is Nothing = False Then
				If gcd.Status = sts Then
					checkStatus = True
					Exit For
				End If
			End If
		Next


	End Function
    ''' <summary>
    ''' ComCheck loops forever, so this outer loop re-enters it only after an exception escapes. The
    ''' 100 ms pause and DoEvents keep a repeating failure from spinning the CPU.
    ''' </summary>
    Private Sub ComCheckStart()
        Do

            Try
                ComCheck() ' should keep doing until task end
            Catch ex As System.UnauthorizedAccessException
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "UnauthorizedAccessException") ' para list reconfig
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, " ComCheckStart ")
            End Try
            Application.DoEvents()
            Thread.Sleep(100)
        Loop
    End Sub

    Private Sub ComCheck()
        Dim comportstring As String = Nothing
        Dim oldComCount As Short
        Dim timeoutTime As Date
        Dim msg As String
        ' Each entry, including a restart after an exception, waits 3 seconds before the first
        ' scan.
        Thread.Sleep(3000)

        ' Set to now so the first scan runs as soon as checking is enabled.
        timeoutTime = Now
        Do While True
            ' Nothing is done while checking is disabled or the next scan time has not yet
            ' arrived.
            If Not g_EnableComCheck = True Then
            ElseIf Now < timeoutTime Then
            Else

                Try
                    oldComCount = g_Cradles.Count

                    ' Retries every 10 ms until GetCommPort returns True. There is no limit, so a
                    ' scan that keeps returning False holds this thread here.
                    While True

                        If GetCommPort() Then
                            Exit While
                        End If
                        Application.DoEvents()
                        Thread.Sleep(10)

                    End While
                    ' The next scan is spaced at least one second after this one finished.
                    timeoutTime = Now.AddSeconds(1)

                    ' Only the cradle count is compared, so a change that leaves the count the
                    ' same does not refresh the list.
                    If oldComCount <> g_Cradles.Count Then
                        RefreshDeviceList()
                    End If
                Catch ex As System.UnauthorizedAccessException
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "UnauthorizedAccessException") ' para list reconfig

                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    ' Other failures are also shown in the message list through the Message620
                    ' text, with "?" passed as its first argument.
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), "?", "", "")
                    WriteLogList(1, msg)
                End Try

            End If
            Thread.Sleep(100)
        Loop


    End Sub

End Class
