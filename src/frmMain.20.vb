' Builds tab-separated text reports of bump-test and calibration results for a gas-sensing device.
' It also handles the menu command that queues selected devices for reload, and probes a serial
' port to see whether an SDM-3R answers on it. The two report builders share one layout. They
' first decide which sensor channels are in use from the device's gas combination and a per-row
' flag string, then emit one line per field, listing used channels first and asterisk placeholders
' for the rest, and end with one timestamp line per channel. The reload handler makes two passes,
' over the list view and then the cradle collection: it marks eligible devices, then, after the
' user confirms, switches them to the Reload status.
Option Infer On
Imports DockingE2.General
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a multi-line bump report built from the device's SDMDataBump entries, one
    ''' tab-separated column per channel. The assignment to gxDevice is a runtime conversion, so dev
    ''' must really be a GX3R or the call throws. The rows are Gas Name, Full Scale, Test Gas, Test
    ''' Result and Pass/Fail?, then one Result Time line per channel and a trailing blank line.
    ''' </summary>
    Private Function SDMResultFormBump(ByRef dev As BaseDevice) As String
        Dim result As String = ""

        Dim gxDevice As GX3R = dev

        Dim gasname As String
        Dim bPassAll As Boolean = False

        ' A GX-3R model has four channels and every other model is treated as five; this count
        ' sizes bUseGas and bounds every loop below.
        Dim gasCount As Integer
        If dev.Model = "GX-3R" Then
            gasCount = 4
        Else
            gasCount = 5
        End If

        Dim bUseGas(gasCount - 1) As Boolean

        ' A channel is in use only when its gas combination Sensor entry is positive and at least
        ' one row index j of dtbSolenoidAndGas gives a flag string dev(j) with "1" at the
        ' channel's position. Mid is 1-based, so channel 0 reads character 1. For example, dev(0)
        ' = "1010" qualifies channels 0 and 2, provided their Sensor entries are positive.
        For i = 0 To gasCount - 1
            bUseGas(i) = False

            If dev.GasCombination.Read.Sensor(i) > 0 Then
                For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                    If Mid(dev(j), i + 1, 1) = "1" Then
                        bUseGas(i) = True
                        Exit For
                    End If
                Next
                ' bPassAll becomes True as soon as any used channel has PassFailZero equal to 1.
                ' Once set, it switches the Test Gas source and the Pass/Fail field for every
                ' channel, not only for that one.
                If bUseGas(i) Then
                    If gxDevice.SDMDataBump(i).PassFailZero = 1 Then
                        bPassAll = True
                    End If
                End If
            End If
        Next

        ' Each row lists used channels in channel order and then one asterisk placeholder per
        ' unused channel. A column's position therefore does not match its channel index when an
        ' unused channel sits between used ones. For a GX-3R using channels 0 and 2, the columns
        ' are channel 0, channel 2, then two placeholders.
        result = result & "Gas Name     :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' The unit is padded to four characters, so a three-letter unit such as ppm prints
                ' as "(ppm )".
                result = result & vbTab & dev.AllGasData.Read.GasName3(i) & "(" & dev.AllGasData.Read.Unit(i).PadRight(4) & ")"
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                result = result & vbTab & "*".PadLeft(9, "*")
            End If
        Next
        result = result & vbCrLf

        result = result & "Full Scale   :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' The formatted value uses the channel's Point setting. An all-asterisk result is
                ' widened to six asterisks, and any other text is right-aligned in six characters,
                ' so every cell in the value rows is at least six characters wide.
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, dev.FullScale.Read.Data(i), dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "Test Gas     :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' When bPassAll is set, every used channel shows its AutoCALDensity sensor value
                ' here instead of its stored Before_TestGas reading.
                If bPassAll Then
                    gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, dev.AutoCALDensity.Read.SensorValue(i), dev.Point.Read.Point(i))
                Else
                    gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, gxDevice.SDMDataBump(i).Before_TestGas, dev.Point.Read.Point(i))
                End If
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "Test Result  :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' Test Result always comes from After_TestResult, whatever bPassAll is.
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, gxDevice.SDMDataBump(i).After_TestResult, dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "Pass/Fail?   :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' A device error code overrides the stored result for every used channel: -4
                ' prints FLOW, and both -5 and -9 print TXER. Otherwise PassFailZero is read when
                ' bPassAll is set and PassFail when it is not. A value of 1 prints FAIL, 0 prints
                ' PASS and any other value prints four asterisks.
                If dev.err = -4 Then
                    result = result & vbTab & "FLOW"
                ElseIf dev.err = -5 Then
                    result = result & vbTab & "TXER"
                ElseIf dev.err = -9 Then
                    result = result & vbTab & "TXER"
                Else
                    If bPassAll Then
                        If gxDevice.SDMDataBump(i).PassFailZero = 1 Then
                            result = result & vbTab & "FAIL"
                        ElseIf gxDevice.SDMDataBump(i).PassFailZero = 0 Then
                            result = result & vbTab & "PASS"
                        Else
                            gasname = "*".PadLeft(4, "*")
                            result = result & vbTab & gasname
                        End If
                    Else
                        If gxDevice.SDMDataBump(i).PassFail = 1 Then
                            result = result & vbTab & "FAIL"
                        ElseIf gxDevice.SDMDataBump(i).PassFail = 0 Then
                            result = result & vbTab & "PASS"
                        Else
                            gasname = "*".PadLeft(4, "*")
                            result = result & vbTab & gasname
                        End If
                    End If
                End If
            End If
        Next
        ' Unused channels get four asterisks, the same width as the status words above.
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(4, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        ' count numbers the timestamp lines from 1 in the same column order as the rows above.
        ' Result Time1 therefore belongs to the first used channel, not necessarily to channel 0.
        Dim count As Integer = 1
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                ' Any negative error code, not only the three handled above, replaces the date and
                ' time with asterisk fields of 10 and 8 characters, the widths of the yyyy/MM/dd
                ' and HH:mm:ss formats.
                If dev.err < 0 Then
                    result = result & "Result Time" & count & " :" & vbTab & "*".PadLeft(10, "*") & vbTab & "*".PadLeft(8, "*") & vbCrLf
                Else
                    result = result & "Result Time" & count & " :" & vbTab & Format(gxDevice.SDMDataBump(i).ResultTime, "yyyy/MM/dd") & vbTab & Format(gxDevice.SDMDataBump(i).ResultTime, "HH:mm:ss") & vbCrLf
                End If
                count = count + 1
            End If

        Next

        ' Unused channels still get numbered lines, so the report always ends with gasCount time
        ' lines.
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                result = result & "Result Time" & count & " :" & vbTab & "*".PadLeft(10, "*") & vbTab & "*".PadLeft(8, "*") & vbCrLf
                count = count + 1
            End If
        Next
        result = result & vbCrLf

        Return result
    End Function

    ''' <summary>
    ''' Builds the calibration counterpart of the bump report from SDMDataCal, with the same channel
    ''' selection, column order, padding, error handling and GX3R requirement on dev. Its value rows
    ''' are Full Scale, Cal Gas, Before Cal and After Cal.
    ''' </summary>
    Private Function SDMResultFormCal(ByRef dev As BaseDevice) As String
        Dim result As String = ""

        Dim gxDevice As GX3R = dev

        Dim gasname As String
        Dim bPassAll As Boolean = False

        Dim gasCount As Integer
        If dev.Model = "GX-3R" Then
            gasCount = 4
        Else
            gasCount = 5
        End If

        Dim bUseGas(gasCount - 1) As Boolean

        For i = 0 To gasCount - 1
            bUseGas(i) = False

            If dev.GasCombination.Read.Sensor(i) > 0 Then
                For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                    If Mid(dev(j), i + 1, 1) = "1" Then
                        bUseGas(i) = True
                        Exit For
                    End If
                Next
                If bUseGas(i) Then
                    ' In this report bPassAll affects only the Pass/Fail row; the Cal Gas row
                    ' always shows AutoCALDensity.
                    If gxDevice.SDMDataCal(i).PassFailZero = 1 Then
                        bPassAll = True
                    End If
                End If
            End If
        Next

        result = result & "Gas Name     :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                result = result & vbTab & dev.AllGasData.Read.GasName3(i) & "(" & dev.AllGasData.Read.Unit(i).PadRight(4) & ")"
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                result = result & vbTab & "*".PadLeft(9, "*")
            End If
        Next
        result = result & vbCrLf

        result = result & "Full Scale   :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, dev.FullScale.Read.Data(i), dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "Cal Gas      :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, dev.AutoCALDensity.Read.SensorValue(i), dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "Before Cal   :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, gxDevice.SDMDataCal(i).Before_TestGas, dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        result = result & "After Cal    :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                gasname = g_ClsOther.GasValueAtFormatSendPointSDM(True, gxDevice.SDMDataCal(i).After_TestResult, dev.Point.Read.Point(i))
                If gasname = "*****" Then
                    gasname = gasname.PadLeft(6, "*")
                Else
                    gasname = gasname.PadLeft(6)
                End If
                result = result & vbTab & gasname
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(6, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        ' Same precedence as the bump report: error codes -4, -5 and -9 win first, then
        ' PassFailZero or PassFail is read depending on bPassAll.
        result = result & "Pass/Fail?   :"
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                If dev.err = -4 Then
                    result = result & vbTab & "FLOW"
                ElseIf dev.err = -5 Then
                    result = result & vbTab & "TXER"
                ElseIf dev.err = -9 Then
                    result = result & vbTab & "TXER"
                Else
                    If bPassAll Then
                        If gxDevice.SDMDataCal(i).PassFailZero = 1 Then
                            result = result & vbTab & "FAIL"
                        ElseIf gxDevice.SDMDataCal(i).PassFailZero = 0 Then
                            result = result & vbTab & "PASS"
                        Else
                            gasname = "*".PadLeft(4, "*")
                            result = result & vbTab & gasname
                        End If
                    Else
                        If gxDevice.SDMDataCal(i).PassFail = 1 Then
                            result = result & vbTab & "FAIL"
                        ElseIf gxDevice.SDMDataCal(i).PassFail = 0 Then
                            result = result & vbTab & "PASS"
                        Else
                            gasname = "*".PadLeft(4, "*")
                            result = result & vbTab & gasname
                        End If
                    End If
                End If
            End If
        Next
        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                gasname = "*".PadLeft(4, "*")
                result = result & vbTab & gasname
            End If
        Next
        result = result & vbCrLf

        Dim count As Integer = 1
        For i = 0 To gasCount - 1
            If bUseGas(i) Then
                If dev.err < 0 Then
                    result = result & "Result Time" & count & " :" & vbTab & "*".PadLeft(10, "*") & vbTab & "*".PadLeft(8, "*") & vbCrLf
                Else
                    result = result & "Result Time" & count & " :" & vbTab & Format(gxDevice.SDMDataCal(i).ResultTime, "yyyy/MM/dd") & vbTab & Format(gxDevice.SDMDataCal(i).ResultTime, "HH:mm:ss") & vbCrLf
                End If
                count = count + 1
            End If
        Next

        For i = 0 To gasCount - 1
            If Not bUseGas(i) Then
                result = result & "Result Time" & count & " :" & vbTab & "*".PadLeft(10, "*") & vbTab & "*".PadLeft(8, "*") & vbCrLf
                count = count + 1
            End If
        Next
        result = result & vbCrLf

        Return result
    End Function

    ''' <summary>
    ''' Queues the selected devices for reload after a confirmation prompt. The first pass looks up
    ''' each row's device by the serial number column and syncs the device's IsSelected flag with
    ''' the row. A selected row is kept only when its device exists and is not in bump or
    ''' calibration standby, clearing logs, reloading or downloading; otherwise the row is
    ''' deselected.
    ''' </summary>
    Private Sub mniReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniReload.Click
        Try
            Dim bSelected As Boolean = False

            Dim item As ListViewItem
            For Each item In lvwDevice.Items
                Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(item.SubItems(chdSerialNo.Index).Text)
                If item.Selected Then
                    If Not dev Is Nothing Then
                        If Not dev.Status = BaseDevice.EnumStatus.BumpStandby And Not dev.Status = BaseDevice.EnumStatus.CalibrationStandby And Not dev.Status = BaseDevice.EnumStatus.ClearLogs And Not dev.Status = BaseDevice.EnumStatus.Reload And Not dev.Status = BaseDevice.EnumStatus.Download Then
                            bSelected = True
                            dev.IsSelected = True
                        Else
                            item.Selected = False
                            dev.IsSelected = False
                        End If
                    Else
                        item.Selected = False
                    End If

                Else
                    If Not dev Is Nothing Then
                        dev.IsSelected = False
                    End If
                End If
            Next

            ' If no row qualified, the handler returns without prompting.
            If bSelected = False Then Return
            Dim msg As String = g_ClsAppMessage.GetMessage("Message683")
            ' Cancelling returns with the IsSelected flags from the first pass still set; device
            ' status changes only in the second pass.
            If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Return

            ' The second pass walks the cradle collection and acts on every docked device whose
            ' IsSelected flag is set. For each one it turns the cradle's EnablePolling off before
            ' setting the status to Reload. The handler starts no transfer itself.
            For Each cra As BaseCradle In g_Cradles
                If Not cra.Device Is Nothing Then
                    If cra.Device.IsSelected Then
                        cra.EnablePolling = False
                        cra.Device.Status = BaseDevice.EnumStatus.Reload
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any exception is logged with its stack trace under the RELEASE log mode and reported
            ' to the user with the generic Message000 text.
            g_AppLog.WriteLine(Global.DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an SDM-3R answers on the named serial port. The port is set to 115200 baud,
    ''' 8 data bits, even parity and one stop bit before opening.
    ''' </summary>
    Private Function FTDIisSDM(ByVal pt As String) As Boolean
        Dim retry As Date = Now.AddSeconds(1)
        Dim conn As Boolean = False
        Dim sp As clsSerial = Nothing
        Dim rc_return As String = ""
        Dim readlogbuffer As String = ""

        Try
            sp = New clsSerial
            sp.PortName = pt
            sp.BaudRate = 115200
            sp.DataBits = 8
            sp.Parity = Parity.Even
            sp.StopBits = IO.Ports.StopBits.One

            ' Retries the open every 10 ms for up to one second from the start of the call,
            ' pumping window messages with DoEvents so the form stays responsive. The loop also
            ' exits on timeout with the port still closed, and the request below is sent either
            ' way.
            While True
                sp.SerialOpen()
                If sp.IsOpen Then
                    Exit While
                End If
                Threading.Thread.Sleep(10)
                Application.DoEvents()
                If Now > retry Then
                    Exit While
                End If
            End While

            ' The request body is framed by the control characters Chr(2), Chr(3) and Chr(4).
            Dim command As String = Chr(2) & "0001RC,R," & Chr(3) & "FB" & Chr(4)

            ' CmdSend fills rc_return with the reply. A match needs exactly four comma-separated
            ' fields with "SDM-3R" as the third, so a reply shaped like "a,b,SDM-3R,c" returns
            ' True and any other shape returns False.
            CmdSend(sp, command, rc_return)
            Dim RC As Array = rc_return.Split(","c)
            If RC.Length = 4 Then
                If RC(2) = "SDM-3R" Then
                    conn = True
                End If
            End If

            Return conn
        Catch ex As Exception
            ' Errors are logged and treated as no SDM-3R present.
            g_AppLog.WriteLine(Global.DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            ' Finally also runs after the Return statements, so the port is closed before the
            ' result reaches the caller.
            sp.Close()
        End Try
    End Function

End Class
