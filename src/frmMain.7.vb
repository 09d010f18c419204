' Two form members handle the end of a calibration run for devices sitting in cradles.
' EEPROM_Check polls one device until its "DW" check reports complete, giving up after a minute
' and recording an error code on the device. CalResult walks g_Cradles, restores each calibrating
' device's status and sets the cradle's CAL LED to show pass, fail or error. For GX-3R and GX-3R
' Pro devices after a completed calibration, it also queues a result mail built by
' SDMResultFormHead and SDMResultFormCal. All queued mails go out in one Send after the loop.
Imports System.Threading
Imports DockingE2.CalibrationData
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Function EEPROM_Check(ByVal dev As BaseDevice, ByVal checkOnly As Boolean) As Boolean
        Dim DoneCheck As Boolean = False
        Dim msg1 As String
        Try
            ' The loop polls about once a second, so roughly 60 checks fit before the deadline,
            ' and DoEvents keeps the form responsive while it waits.
            Dim dt As DateTime = Now.AddMinutes(1) 'time out 1 minute
            While Now < dt
                DoneCheck = dev.CheckComplete("DW")
                If DoneCheck Then Exit While
                Thread.Sleep(1000)
                Application.DoEvents()
            End While

            ' On timeout the raised error lands in the Catch below, which skips logging for this
            ' number, so the function returns its default False and dev.err stays -7.
            If Now > dt Then
                dev.err = -7
                msg1 = g_ClsAppMessage.GetMessage("Message576")
                Err.Raise(vbObjectError + 513, , msg1)
            End If

            EEPROM_Check = DoneCheck
        Catch ex As Exception
            ' Any other exception marks the device with -9 and logs the stack trace; the result is
            ' again False.
            If Err.Number <> vbObjectError + 513 Then
                dev.err = -9
                dev.ErrDescription = "EEPROM_Check()" & ex.Message
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End If

        End Try

    End Function

    Private Sub CalResult(ByVal calDatePc As DateTime, ByVal doneCal As Boolean)
        ' th counts the mails queued, and the Finally block sends only when it is above zero.
        Dim th As Integer = 0
        Dim Mail As New modMail
        Try
            Dim cradleobj As Object
            Dim Dev As BaseDevice
            Dim LED_Result As Integer
            Dim sdmBody As String = ""
            Dim SerialNumberReadString As BaseCommunication.StructureCommandResponse3
            For Each cradleobj In g_Cradles
                Dev = cradleobj.Device
                If Dev Is Nothing Then Continue For
                If Dev.Status = BaseDevice.EnumStatus.Calibration Then
                    ' Restoring LastStatus first means the check further down sees Calibration
                    ' only when the previous status was itself Calibration.
                    Dev.Status = Dev.LastStatus

                    ' sdmBody is rebuilt here under the same model and doneCal conditions that
                    ' guard every addMailData call, so a mail never carries another device's text.
                    If doneCal AndAlso (Dev.Model = "GX-3R" OrElse Dev.Model = "GX-3R Pro") Then
                        sdmBody = SDMResultFormHead(Dev, calDatePc, "CALIBRATION")
                        sdmBody &= SDMResultFormCal(Dev)
                    End If

                    If Dev.CalibrationIsFail Then
                        LED_Result = Dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.CAL)
                        If doneCal AndAlso (Dev.Model = "GX-3R" OrElse Dev.Model = "GX-3R Pro") AndAlso g_Setting.SendEmail Then
                            Mail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
                            SerialNumberReadString = Dev.SerialNumber
                            Mail.addMailData("Result of " & SerialNumberReadString.Read, sdmBody)
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sdmBody)
                            th += 1
                        End If
                    Else
                        LED_Result = Dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.CAL)
                        ' Passing devices are mailed only when SendOnlyFail is False, while
                        ' failures are always mailed if SendEmail is on.
                        If doneCal AndAlso (Dev.Model = "GX-3R" OrElse Dev.Model = "GX-3R Pro") AndAlso g_Setting.SendEmail AndAlso g_Setting.SendOnlyFail = False Then
                            Mail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
                            SerialNumberReadString = Dev.SerialNumber
                            Mail.addMailData("Result of " & SerialNumberReadString.Read, sdmBody)
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sdmBody)
                            th += 1
                        End If
                    End If

                    ' Such a device is forced to Standby and its CAL LED is rewritten to orange,
                    ' replacing the red or green just set.
                    If Dev.Status = BaseDevice.EnumStatus.Calibration Then
                        Dev.Status = BaseDevice.EnumStatus.Standby
                        LED_Result = Dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                    End If
                ElseIf Dev.Status = BaseDevice.EnumStatus.CalibrationError And Dev.err <> 0 Then
                    If doneCal AndAlso (Dev.Model = "GX-3R" OrElse Dev.Model = "GX-3R Pro") Then
                        sdmBody = SDMResultFormHead(Dev, calDatePc, "CALIBRATION")
                        sdmBody &= SDMResultFormCal(Dev)
                    End If

                    ' Error code -4 blinks green, and every other nonzero code blinks red.
                    Select Case Dev.err
                        Case -4
                            LED_Result = Dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_GREEN, BaseCradle.EnumLEDPosition.CAL)
                        Case Else
                            LED_Result = Dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_RED, BaseCradle.EnumLEDPosition.CAL)
                    End Select
                    If doneCal AndAlso (Dev.Model = "GX-3R" OrElse Dev.Model = "GX-3R Pro") AndAlso g_Setting.SendEmail Then
                        Mail.Init(g_Setting.SendFrom, g_Setting.SendTo, g_Setting.EmailServerIP.Replace(" ", ""), g_Setting.EmailSeverDomain, g_Setting.TimeZone)
                        SerialNumberReadString = Dev.SerialNumber
                        Mail.addMailData("Result of " & SerialNumberReadString.Read, sdmBody)
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sdmBody)
                        th += 1
                    End If
                End If
                ' These three steps run for every device with a cradle, whatever its status. For
                ' example, with WaitingTimeForAutoPowerOff of 300, the power-off time becomes five
                ' minutes from now.
                Dev.err = 0 'avoid send LED_Result again
                Dev.Cradle.EnablePolling = True 'Allow polling
                Dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Because this runs in Finally, mails queued before an exception in the loop are still
            ' sent.
            If doneCal AndAlso th > 0 Then Mail.Send()
            Mail = Nothing
        End Try
    End Sub
End Class
