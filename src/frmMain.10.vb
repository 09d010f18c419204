' Runs the timed air-purge stage of calibration for every docked device and, when asked, zeroes
' the devices and confirms the result. AirCal first writes "0" to each cradle's valve control and
' works out how long to stretch the window for GX-3R flash reads. It then loops until the end
' time, either checking flow (CalFlag below 2) or reading logger and flash data (CalFlag 2 or
' more). With CalFlag 0 it then sends zero-calibration commands, polls each device until it
' reports a result, and runs EEPROM checks on GX-2012 units that passed. Per-device state (err,
' ReadFlag, booleanTmp, booleanTmp2, CradleErrorCount) carries results between these phases; a
' device with err not 0 drops out of later phases.
Option Strict Off
Option Explicit On
Option Infer On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Imaging
Imports System.Threading
Imports Microsoft.Win32
Imports DockingE2.General
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Class Module Variable"

#End Region

#Region "Sub Call Functions"

#Region "AirCal function"


    ''' <summary>
    ''' CalFlag chooses the mode: 0 flow-checks every eligible device and then zero-calibrates, 1
    ''' flow-checks only devices with an active solenoid entry, 2 or more reads logger and flash
    ''' data instead. OpenSec is the base window length in seconds, isSHdry = 1 selects the dry
    ''' variant, and calDatePc is passed on to the flash read. The function returns -2 if a valve
    ''' write fails, otherwise 0; each device's outcome is left in its err field.
    ''' </summary>
    Private Function AirCal(ByVal CalFlag As Short, ByVal OpenSec As Integer, ByVal isSHdry As Integer, ByVal calDatePc As Date) As Integer
        '*****************************************************************************
        'Function name:AirCal
        'Function aim: Calibration
        'Input param: CalFlag
        'Return param:
        '*****************************************************************************
        Dim objCradle As BaseCradle
        Dim objDevice As BaseDevice = Nothing
        Dim bolZeroCalibration As Boolean
        Dim strLogValue As String
        Dim intSleepTime As Integer = 0
        ' The exclusive solenoid call with "sigSolenoid1" is made before any logging or device
        ' access.
        ExclusiveSolenoid("sigSolenoid1")
        Dim intRtn As Integer

        ' Dry mode (isSHdry = 1) logs Message118 at the start, and every other value logs
        ' Message086.
        If isSHdry = 1 Then
            strLogValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message118"), "", "", "")
        Else
            strLogValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message086"), "", "", "")
        End If

        WriteLogList(1, strLogValue)
        Dim adv As String = "0"
        Dim timeReadFlash As Date
        ' First pass over the cradles: close all valves, reset the flow-error counters and find
        ' the longest extra wait needed by GX-3R devices under calibration.
        For Each objCradle In g_Cradles
            objDevice = objCradle.Device

            If objDevice Is Nothing = False Then
                'Solenoid total off
                intRtn = objDevice.Cradle.ElectromagneticValveControlWrite(adv)

                ' A single failed valve write ends the whole function with -2. Any remaining
                ' cradles are not processed and no later phase runs.
                If intRtn <> 0 Then
                    strLogValue = g_ClsAppMessage.GetMessage("Message061")
                    WriteLogList(LogMode.Nomal, strLogValue)
                    Return -2
                End If
                ' The counter starts from zero so that only low-flow readings taken in this run
                ' count toward the TimeOutB limit.
                objDevice.Cradle.CradleErrorCount = 0

                Dim timeFlash As Integer = 0
                ' GX-3R units in calibration need 40 seconds from their StartTime before the flash
                ' read. If StartTime was 10:00:00 and it is now 10:00:25, timeFlash is 15.
                ' intSleepTime keeps the largest such value across devices. A negative result,
                ' when the 40 seconds have already passed, never exceeds the initial 0.
                If objDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso (objDevice.Model = "GX-3R Pro" OrElse objDevice.Model = "GX-3R") Then
                    timeReadFlash = CType(objDevice, GX3R).StartTime
                    timeReadFlash = timeReadFlash.AddSeconds(40)
                    Dim tim As TimeSpan = timeReadFlash.Subtract(VB.Now)
                    timeFlash = CInt(tim.TotalSeconds)
                    If timeFlash > intSleepTime Then intSleepTime = timeFlash
                End If
            End If
        Next objCradle
        ' The end time is now plus OpenSec plus the extra wait; for example, OpenSec 30 and
        ' intSleepTime 15 give a 45-second window.
        Dim dtnEndControl As Date = VB.Now
        dtnEndControl = dtnEndControl.AddSeconds(OpenSec + intSleepTime)

        ' The end time is already fixed, so the stabilisation wait for modes 0 and 1 uses up part
        ' of the window instead of extending it.
        If CalFlag < 2 Then stabirizeWait(g_Setting.FlowCheckStartTime)
        Dim strCalibrationMessage As String
        For Each objCradle In g_Cradles

            objDevice = objCradle.Device

            If objDevice Is Nothing = False Then

                ' ReadFlag marks devices that still need their one flash read in the CalFlag 2
                ' branch, where it is cleared after the read.
                If objDevice.Status = BaseDevice.EnumStatus.Calibration OrElse objDevice.BumpToCal Then
                    objDevice.ReadFlag = True
                Else
                    objDevice.ReadFlag = False
                End If
            End If
        Next objCradle

        ' Each pass visits every cradle and then pauses 10 ms. The loop ends only on the clock,
        ' not when devices finish or fail.
        Do Until VB.Now >= dtnEndControl
            If CalFlag < 2 Then

                For Each objCradle In g_Cradles
                    objDevice = objCradle.Device
                    If objDevice Is Nothing = False Then

                        Try
                            ' Only devices in Calibration or Bump with err still 0 are
                            ' flow-checked. A device marked -4 below is skipped for the rest of
                            ' the window.
                            If (objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump) _
                                And objDevice.err = 0 Then

                                'state Flow and air flow
                                bolZeroCalibration = False
                                ' bolZeroCalibration becomes True if any of the device's solenoid
                                ' entries, one per row of dtbSolenoidAndGas, contains "1". In dry
                                ' mode this scan runs only for a GX-2012 whose fourth sensor type
                                ' is unused but whose gas combination uses that slot.
                                If isSHdry <> 1 OrElse (isSHdry = 1 AndAlso objDevice.Model = "GX-2012" AndAlso objDevice.SensorType.Read.Type(3) = BaseDevice.CalGas.NoUsed AndAlso objDevice.GasCombination.Read.Sensor(3) > 0) Then
                                    For intLoop = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                        If VB.InStr(objDevice(intLoop), "1") > 0 Then
                                            bolZeroCalibration = True
                                        End If
                                    Next
                                End If

                                ' Mode 0 checks every eligible device. Mode 1 checks only those
                                ' with an active solenoid entry found above.
                                If CalFlag = 0 OrElse (CalFlag = 1 And bolZeroCalibration) Then

                                    ' The listed models report flow as a volume and the rest
                                    ' through AD channels. FlowCheck then judges whichever reading
                                    ' was just taken.
                                    If objDevice.Model = "GX-2009" Or objDevice.Model = "CX-2" Or objDevice.Model = "GP-03" Or objDevice.Model = "HS-03" Or objDevice.Model = "CO-03" Or objDevice.Model = "OX-03" Or objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                        intRtn = objDevice.FlowVolumeRead
                                    Else
                                        intRtn = objDevice.ADValueRead
                                    End If

                                    ' Each failed flow check adds one to the cradle's counter. The
                                    ' counter is not reset on a good reading, so failures
                                    ' accumulate over the window. With TimeOutB = 3, the fourth
                                    ' failure marks the device -4 and raises the local error.
                                    If Not (FlowCheck(objDevice)) Then

                                        Dim CradleErrCount As Short
                                        CradleErrCount = objDevice.Cradle.CradleErrorCount

                                        If objDevice.Model = "EAGLE2" Then
                                            ' The debug line shows the threshold and the reading
                                            ' that FlowCheck compared, which come from a different
                                            ' source for each model family.
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.DebugMessage, "Low Flow (" & VB.Trim(objDevice.SerialNo) & ") [" & CradleErrCount & "] " & objDevice.FlowValueThreshold.Read & "<" & objDevice.ADValue.Read.Ch(6))
                                        ElseIf objDevice.Model = "GX-2012" Then
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.DebugMessage, "Low Flow (" & VB.Trim(objDevice.SerialNo) & ") [" & CradleErrCount & "] " & objDevice.BaseFlow + objDevice.FlowValueThreshold.Read & " > " & objDevice.ADValue.Read.Ch(0))

                                        ElseIf objDevice.Model = "GX-2009" Or objDevice.Model = "CX-2" Or objDevice.Model = "GP-03" Or objDevice.Model = "OX-03" Or objDevice.Model = "HS-03" Or objDevice.Model = "CO-03" Or objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.DebugMessage, "Low Flow (" & VB.Trim(objDevice.SerialNo) & ") [" & CradleErrCount & "] " & objDevice.FlowValueThreshold.Read & " > " & objDevice.FlowVolume.Read)
                                        End If

                                        objDevice.Cradle.CradleErrorCount += 1
                                        If objDevice.Cradle.CradleErrorCount > g_Setting.TimeOutB Then
                                            strLogValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message050"), VB.Trim(objDevice.SerialNo), "", "")
                                            WriteLogList(LogMode.Nomal, strLogValue)
                                            objDevice.err = -4
                                            objDevice.Cradle.CradleErrorCount = 0
                                            ' The raised error carries the custom number
                                            ' vbObjectError + 513, which the Catch below uses to
                                            ' tell these already-logged failures from unexpected
                                            ' ones.
                                            Err.Raise(vbObjectError + 513, , strLogValue)
                                        End If
                                    End If

                                    'Initialize Area
                                    'state GX-3R Zero
                                    If objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                        ' BeforeZero is overwritten on every pass, so it holds
                                        ' each sensor's concentration from the last pass before
                                        ' the window closes and the zero is written.
                                        With CType(objDevice, GX3R)
                                            objDevice.NowDensityValueRead()
                                            For index As Short = 0 To objDevice.SensorCount - 1
                                                .BeforeZero(index) = objDevice.NowDensityValue.Read.SensorValue(index)
                                            Next
                                        End With
                                    End If
                                    ' A 50 ms pause follows each device's read.
                                    System.Threading.Thread.Sleep(50)
                                    'Initialize Area
                                End If
                            End If
                        Catch ex2 As Threading.ThreadAbortException
                        Catch ex As Exception
                            ' Errors raised on purpose already set err and logged a message. Any
                            ' other exception sets err to -9 and keeps its text tagged with a
                            ' location code.
                            If Err.Number <> vbObjectError + 513 Then
                                objDevice.err = -9
                                objDevice.ErrDescription = "6606:AirCal() " & ex.Message
                            End If
                        End Try
                    End If

                Next objCradle
            Else

                For Each objCradle In g_Cradles
                    objDevice = objCradle.Device
                    If objDevice Is Nothing = False Then

                        Try
                            If objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump Then

                                ' A device that still has ReadFlag set starts its flash read into
                                ' log\<serial>_<model>.DAT under the startup directory, and
                                ' ReadFlag is then cleared so the read is started only once.
                                If objDevice.ReadFlag AndAlso (objDevice.Status = BaseDevice.EnumStatus.Calibration OrElse objDevice.BumpToCal) Then
                                    intRtn = objDevice.LoggerPointerRead
                                    strCalibrationMessage = StartupDirectory & "\log\" & ValideName(objDevice.SerialNo) & "_" & objDevice.Model & ".DAT"
                                    intRtn = objDevice.threadFlashRead(strCalibrationMessage, objDevice.Cradle.SerialNumber.Read, calDatePc)
                                    objDevice.ReadFlag = False
                                ElseIf objDevice.threadFlashMemoryPartRead Is Nothing OrElse objDevice.threadFlashMemoryPartRead.IsAlive = False Then
                                    intRtn = objDevice.ADValueRead
                                End If
                            End If
                        Catch ex As Exception
                            If Err.Number <> vbObjectError + 513 Then
                                objDevice.err = -9
                                objDevice.ErrDescription = "8334:AirCal() " & ex.Message
                            End If
                        End Try
                    End If
                    ' This 100 ms pause runs for every cradle, including empty ones, so a pass
                    ' takes at least 100 ms per cradle.
                    System.Threading.Thread.Sleep(100)
                Next objCradle
            End If

            System.Threading.Thread.Sleep(10)
        Loop

        ' The zero-calibration phase runs only in mode 0.
        If CalFlag = 0 Then
            'Check Zero
            Dim booleanRtnAll As Boolean
            Dim intFailCount As Integer
            ' In dry mode, CheckComplete("LR") is called for each qualifying GX-2012, using the
            ' same sensor-slot condition as the flow check.
            If isSHdry = 1 Then '<- dry
                booleanRtnAll = True
                For Each objCradle In g_Cradles
                    objDevice = objCradle.Device
                    If objDevice Is Nothing = False Then
                        If (objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump) _
                            And objDevice.err = 0 Then
                            'state Flow and air flow
                            If isSHdry = 1 AndAlso objDevice.Model = "GX-2012" AndAlso objDevice.SensorType.Read.Type(3) = BaseDevice.CalGas.NoUsed AndAlso objDevice.GasCombination.Read.Sensor(3) > 0 Then
                                booleanRtnAll = objDevice.CheckComplete("LR")
                            End If
                        End If
                    End If
                    ' DoEvents keeps the form responsive during this pass over the cradles.
                    Application.DoEvents()
                Next
            End If '<- dry

            ' intFailCount counts the devices whose zero command was accepted and whose result is
            ' still to be polled.
            intFailCount = 0
            For Each objCradle In g_Cradles
                objDevice = objCradle.Device
                If objDevice Is Nothing = False Then
                    Try
                        ' booleanTmp is cleared first so that a skipped or failing device is never
                        ' polled in the loop below.
                        objDevice.booleanTmp = False
                        If (objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump) _
                            And objDevice.err = 0 Then
                            'state Flow and air flow
                            If isSHdry = 1 Then
                                If isSHdry = 1 AndAlso objDevice.Model = "GX-2012" AndAlso objDevice.SensorType.Read.Type(3) = BaseDevice.CalGas.NoUsed AndAlso objDevice.GasCombination.Read.Sensor(3) > 0 Then

                                Else
                                    ' In dry mode only the qualifying GX-2012 units are zeroed,
                                    ' and every other device is passed over.
                                    Continue For
                                End If
                            End If
                            strLogValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message085"), VB.Trim(objDevice.SerialNo), "", "")
                            WriteLogList(LogMode.Nomal, strLogValue)
                            ' A rejected zero command marks the device -5 and raises before
                            ' booleanTmp is set, so the device is not counted as pending.
                            intRtn = objDevice.ZeroCalibrationWrite
                            If intRtn <> 0 Then
                                strLogValue = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(LogMode.Nomal, strLogValue)
                                objDevice.err = -5
                                Err.Raise(vbObjectError + 513, , strLogValue)
                            End If
                            ' booleanTmp2 is cleared here and set later if a sensor passes. It is
                            ' used to pick the GX-2012 units for the EEPROM check.
                            objDevice.booleanTmp2 = False
                            objDevice.booleanTmp = True
                            intFailCount += 1
                        End If
                    Catch ex2 As Threading.ThreadAbortException
                    Catch ex As Exception
                        If Err.Number <> vbObjectError + 513 Then
                            objDevice.err = -9
                            objDevice.ErrDescription = "6674:AirCal() " & ex.Message
                        End If
                    End Try
                End If
            Next
            Dim intTime As Integer = 0
            Dim intPassBumpCount As Integer = 0
            ' Polling repeats until every pending device has been removed from the count. Each
            ' device leaves it exactly once: on a result, on a raised error, or on a thread abort.
            While intFailCount > 0
                For Each objCradle In g_Cradles
                    objDevice = objCradle.Device
                    If objDevice Is Nothing = False Then
                        Try
                            If (objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump) _
                                And objDevice.err = 0 And objDevice.booleanTmp Then
                                ' A return of -5 means the zero is still in progress. Any other
                                ' non-zero value is treated as a failure.
                                intRtn = objDevice.ZeroCalibrationCheck
                                If intRtn <> -5 Then
                                    If intRtn <> 0 Then
                                        strLogValue = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(LogMode.Nomal, strLogValue)
                                        objDevice.err = -5
                                        Err.Raise(vbObjectError + 513, , strLogValue)
                                    End If
                                    objDevice.NowDensityValueRead()
                                    ' Sensors are numbered 1 to SensorCount here but indexed from
                                    ' 0, and slots with an empty sensor name are skipped.
                                    For index = 1 To objDevice.SensorCount
                                        If objDevice.Sensor(index - 1) <> "" Then
                                            With objDevice.ZeroCalibration
                                                ' A SensorIsOK value of 0 is a failed zero. The
                                                ' first failing sensor marks the device -6 and
                                                ' raises, so sensors after it are not checked.
                                                If .Write.SensorIsOK(index - 1) = 0 Then 'Zero Fail
                                                    WriteLogList(LogMode.DebugMessage, "Zero Calibration failed")
                                                    strLogValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message581"), VB.Trim(objDevice.SerialNo), "", "")
                                                    If objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                                        With CType(objDevice, GX3R)
                                                            If objDevice.Status = BaseDevice.EnumStatus.Bump Then
                                                                ' For GX-3R units the failure is stored in the bump
                                                                ' or calibration record according to status,
                                                                ' together with the judgement and the concentration
                                                                ' after zeroing.
                                                                .SDMDataBumpZero(index - 1) = WriteZeroStateVariable.Fail
                                                            Else
                                                                .SDMDataCalZero(index - 1) = WriteZeroStateVariable.Fail '1
                                                            End If
                                                            .JudgeZero(index - 1) = WriteZeroJudgeVariable.Fail '1
                                                            .AfterZero(index - 1) = objDevice.NowDensityValue.Read.SensorValue(index - 1)
                                                        End With
                                                    End If
                                                    WriteLogList(LogMode.Nomal, strLogValue)
                                                    objDevice.err = -6
                                                    Err.Raise(vbObjectError + 513, , strLogValue)
                                                Else 'ok
                                                    objDevice.booleanTmp2 = True
                                                    If objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                                        With CType(objDevice, GX3R)
                                                            If objDevice.Status = BaseDevice.EnumStatus.Bump Then
                                                                .SDMDataBumpZero(index - 1) = WriteZeroStateVariable.OK
                                                            Else
                                                                .SDMDataCalZero(index - 1) = WriteZeroStateVariable.OK '0
                                                            End If
                                                            .JudgeZero(index - 1) = WriteZeroJudgeVariable.Pass '2
                                                            .AfterZero(index - 1) = objDevice.NowDensityValue.Read.SensorValue(index - 1)
                                                        End With
                                                    End If
                                                End If
                                            End With
                                        End If
                                    Next
                                    ' The device is no longer pending, and a GX-2012 with at least
                                    ' one passed sensor is queued for the EEPROM check.
                                    objDevice.booleanTmp = False
                                    intFailCount -= 1
                                    If objDevice.Model = "GX-2012" AndAlso objDevice.booleanTmp2 Then intPassBumpCount += 1
                                Else
                                    ' intTime grows by one for each in-progress reply and is
                                    ' shared by all devices. Each such reply also sleeps 1 s, so
                                    ' the timeout comes after 61 in-progress replies in total, not
                                    ' 61 seconds per device.
                                    If intTime > 60 Then
                                        WriteLogList(LogMode.DebugMessage, "Zero Calibration Timeout")
                                        strLogValue = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(LogMode.Nomal, strLogValue)
                                        objDevice.err = -6
                                        Err.Raise(vbObjectError + 513, , strLogValue)
                                    End If
                                    intTime += 1
                                    System.Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Catch ex2 As Threading.ThreadAbortException
                            ' A thread abort still removes the device from the count so that the
                            ' loop can end.
                            intFailCount -= 1
                        Catch ex As Exception
                            If Err.Number <> vbObjectError + 513 Then
                                objDevice.err = -9
                                objDevice.ErrDescription = "6746:AirCal() " & ex.Message
                            End If
                            intFailCount -= 1
                        End Try
                    End If
                Next
            End While

            '++++++GX-2012++++++++++++++++++++++++++++++++++++++++++++++++
            While intPassBumpCount > 0
                For Each objCradle In g_Cradles
                    objDevice = objCradle.Device

                    If objDevice Is Nothing = False Then
                        Try
                            ' Only GX-2012 units that passed and still have err 0 are checked.
                            ' Other cradles just pause 100 ms.
                            If objDevice.Model = "GX-2012" AndAlso (objDevice.Status = BaseDevice.EnumStatus.Calibration Or objDevice.Status = BaseDevice.EnumStatus.Bump) AndAlso objDevice.err = 0 AndAlso objDevice.booleanTmp2 Then
                                ' A failed EEPROM check leaves booleanTmp2 set, so the device is
                                ' checked again on the next pass until it passes or throws.
                                If EEPROM_Check(objDevice, True) Then
                                    objDevice.booleanTmp2 = False
                                    intPassBumpCount -= 1
                                End If
                            Else
                                System.Threading.Thread.Sleep(100)

                            End If
                        Catch ex2 As Threading.ThreadAbortException
                            intPassBumpCount -= 1
                        Catch ex As Exception
                            If Err.Number <> vbObjectError + 513 Then
                                objDevice.err = -9
                                objDevice.ErrDescription = "6790:AirCal() " & ex.Message
                            End If
                            intPassBumpCount -= 1
                        End Try

                    End If
                Next
            End While
            '++++++GX-2012++++++++++++++++++++++++++++++++++++++++++++++++
        End If

        ' Zero is returned even when individual devices failed; callers must read each device's
        ' err to learn its outcome.
        Return 0

    End Function

#End Region

#End Region

End Class
