' Runs a timed purge of one gas line before a bump test or calibration, then hands the user on to
' start that test. Loading the form picks the start button's caption from the first cradle device
' found in bump or calibration standby. The purge button runs Gas2Purge, which switches a
' solenoid, prepares each qualifying device, polls devices for 30 seconds, then restores valves,
' pumps and flammable patterns and waits on EEPROM checks. Each device's intTmp2 carries state
' from the preparation pass to the restore pass. The form closes with Abort if the purge fails, or
' with Ignore when the start button is pressed.
Imports System.Data.OleDb
Imports System.Math
Imports System.Threading
Imports System.Globalization.CultureInfo

Public Class frmGas2Purge

    ''' <summary>
    ''' The loop stops at the first device in either standby state, so with mixed cradles the
    ''' caption follows cradle order. If no device is in standby, the designer's caption stays.
    ''' </summary>
    Private Sub frmGas2Purge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each objCradle As BaseCradle In g_Cradles
            Dim objDevice As BaseDevice = objCradle.Device
            If Not objDevice Is Nothing Then
                If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                    btnStart.Text = "Bump test"
                    Exit For
                ElseIf objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                    btnStart.Text = "Calibration"
                    Exit For
                End If
            End If
        Next
        btnPurge.Visible = True
        lblMessage.Text = g_ClsAppMessage.GetMessage("Message640")
    End Sub

    ''' <summary>
    ''' Any nonzero result from Gas2Purge is turned into an error by Err.Raise. The Catch then sets
    ''' Abort and closes the form, so the caller can tell a failed purge from the Ignore set by the
    ''' start button.
    ''' </summary>
    Private Sub btnPurge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPurge.Click
        Try
            ' The form is disabled during the purge and Refresh draws the new message before the
            ' blocking work starts. Gas2Purge pumps messages itself with DoEvents.
            Enabled = False
            lblMessage.Text = g_ClsAppMessage.GetMessage("Message639")
            Refresh()
            Dim strMessage As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message639"), "", "", "")
            g_MainForm.WriteLogList(1, strMessage)
            g_MainForm.Refresh()
            Dim intReturn As Integer = Gas2Purge()
            If intReturn <> 0 Then
                Err.Raise(vbObjectError + 513, Nothing, Nothing, Nothing, Nothing)
            End If
            Enabled = True
            btnPurge.Visible = False
            ' With the purge button hidden, the start button is centred horizontally and becomes
            ' the only way forward.
            btnStart.Left = CInt(Width / 2 - btnStart.Width / 2)
            lblMessage.Text = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message641"), btnStart.Text, "", "")
        Catch ex As Exception
            DialogResult = DialogResult.Abort
            Close()
            Dispose()
        End Try
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Try
            DialogResult = DialogResult.Ignore
            Close()
            Dispose()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns 0 on success, -2 after logging Message061 when a device or cradle write returns
    ''' nonzero, and -1 when any exception reaches an outer Catch.
    ''' </summary>
    Private Function Gas2Purge() As Integer
        Dim objDevice As BaseDevice = Nothing
        Dim intTmp As Integer
        Try
            g_MainForm.ExclusiveSolenoid("sigSolenoid3")
            Dim strValveControl As String = "2"
            For Each objCradle As BaseCradle In g_Cradles
                objDevice = objCradle.Device
                If Not objDevice Is Nothing Then
                    ' -1 marks a device whose flammable pattern was not changed. The restore pass
                    ' and the EEPROM wait loop both test this value.
                    objDevice.intTmp2 = -1
                    ' Only devices that pass every one of these conditions get their pump switched
                    ' on and their cradle valve set. The restore pass uses the same test.
                    If ((objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) Or (objDevice.Status = BaseDevice.EnumStatus.BumpStandby)) AndAlso (objDevice.err = 0) AndAlso (objDevice.Model = "GX-2012") AndAlso objDevice.SensorType.Read.Type(3) = 7 AndAlso objDevice.GasCombination.Read.Sensor(3) > 0 Then
                        Dim intReturn As Integer = objDevice.BalvePompWrite(1)
                        If intReturn <> 0 Then
                            Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                            g_MainForm.WriteLogList(1, strLog)
                            Return -2
                        End If
                        ' The pattern is changed only when Data1 is 0, so intTmp2 ends up 0 here.
                        ' For example, an old-style device gets pattern 2 now and is given its
                        ' saved value 0 back later, while a FlammableNew device gets 4 now and 5
                        ' later.
                        If objDevice.SensorType.Read.Type(4) > 0 And objDevice.FlammablePattern.Data1 = 0 Then
                            objDevice.intTmp2 = objDevice.FlammablePattern.Data1
                            If objDevice.FlammableNew Then
                                intReturn = objDevice.FlammablePatternWrite(4, 0)
                            Else
                                intReturn = objDevice.FlammablePatternWrite(2, 0)
                            End If
                            If intReturn <> 0 Then
                                Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                                g_MainForm.WriteLogList(1, strLog)
                                Return -2
                            End If
                        End If
                        intReturn = objDevice.Cradle.ElectromagneticValveControlWrite(strValveControl)
                        If intReturn <> 0 Then
                            Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                            g_MainForm.WriteLogList(1, strLog)
                            Return -2
                        End If
                    End If
                End If
            Next
            ' For 30 seconds each standby device's AD value is read, with faults ignored per
            ' device. With four cradles a round takes about 4×100 ms plus 1000 ms, so about 22
            ' rounds run.
            Dim dtmEndTime As DateTime = Now.AddSeconds(30)
            While Now < dtmEndTime
                For Each objCradle As BaseCradle In g_Cradles
                    objDevice = objCradle.Device
                    If Not objDevice Is Nothing Then
                        Try
                            If objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Or objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                                intTmp = objDevice.ADValueRead()
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    ' DoEvents keeps the UI painting and responsive while the loop sleeps on the
                    ' UI thread.
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Next
                Application.DoEvents()
                Threading.Thread.Sleep(1000)
            End While
            ' LastGas is cleared, so the next gas selection starts from no remembered gas.
            g_Setting.LastGas = ""
            Dim intCountDevice As Integer = 0

            strValveControl = "0"
            g_MainForm.ExclusiveSolenoid("sigSolenoid1")
            For Each objCradle As BaseCradle In g_Cradles
                objDevice = objCradle.Device
                If Not objDevice Is Nothing Then
                    ' Every present device's cradle gets valve state "0", even devices the first
                    ' pass skipped.
                    Dim intReturn As Integer = objDevice.Cradle.ElectromagneticValveControlWrite(strValveControl)
                    If intReturn <> 0 Then
                        Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                        g_MainForm.WriteLogList(1, strLog)
                        Return -2
                    End If
                    If ((objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) Or (objDevice.Status = BaseDevice.EnumStatus.BumpStandby)) AndAlso (objDevice.err = 0) AndAlso (objDevice.Model = "GX-2012") AndAlso objDevice.SensorType.Read.Type(3) = 7 AndAlso objDevice.GasCombination.Read.Sensor(3) > 0 Then
                        intReturn = objDevice.BalvePompWrite(0)
                        If intReturn <> 0 Then
                            Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                            g_MainForm.WriteLogList(1, strLog)
                            Return -2
                        End If
                        ' intTmp2 = 0 picks out devices whose pattern was changed above. A device
                        ' still at -1 keeps its current pattern.
                        If objDevice.SensorType.Read.Type(4) > 0 And objDevice.intTmp2 = 0 Then
                            Dim tmpValue As Integer
                            If objDevice.FlammableNew Then
                                tmpValue = 5
                            Else
                                tmpValue = objDevice.intTmp2
                            End If
                            intReturn = objDevice.FlammablePatternWrite(tmpValue, 0)
                            If intReturn <> 0 Then
                                Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                                g_MainForm.WriteLogList(1, strLog)
                                Return -2
                            End If
                            ' Only old-style devices write to EEPROM and add to intCountDevice.
                            ' That count decides whether the wait loop below runs.
                            If Not objDevice.FlammableNew Then
                                intReturn = objDevice.EEPROMWrite()
                                If intReturn <> 0 Then
                                    Dim strLog As String = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, strLog)
                                    Return -2
                                End If
                                intCountDevice += 1
                            End If
                        End If
                    End If
                End If
            Next
            ' The loop repeats until EEPROM_Check has returned True as many times as EEPROM writes
            ' were counted. It checks only GX-2012 devices whose intTmp2 is no longer -1 and
            ' sleeps 100 ms for the other devices.
            While intCountDevice > 0
                For Each objCradle As BaseCradle In g_Cradles
                    Application.DoEvents()
                    objDevice = objCradle.Device
                    If Not objDevice Is Nothing Then
                        Try
                            If objDevice.Model = "GX-2012" AndAlso objDevice.intTmp2 <> -1 Then
                                If g_MainForm.EEPROM_Check(objDevice, True) Then
                                    intCountDevice -= 1
                                End If
                            Else
                                System.Threading.Thread.Sleep(100)
                            End If
                        Catch ex As Threading.ThreadAbortException
                            ' Any exception during the EEPROM wait ends the purge with -1, and the
                            ' caller treats that as failure.
                            Return -1
                        Catch ex As Exception
                            Return -1
                        End Try
                    End If
                Next
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            End While
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

End Class
