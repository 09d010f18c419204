' Runs one calibration step with a single gas cylinder across the devices of all cradles, as a
' method of the main form. doCal first works out how long the gas must flow. In Auto mode this is
' 60 or 120 seconds from each device's sensor types; otherwise it is a per-solenoid setting, and
' in most cases BaseTime is subtracted. It then polls every device until that time passes,
' checking flow and logging readings, and it switches off the pump of devices that do not use this
' cylinder. Next it sends calibration commands, polls their results, and runs an extra N2 step on
' some GX-3R Pro units. It waits for air refresh and EEPROM checks before it re-enables commands.
' The phases share state through each device's err, booleanTmp and booleanTmp2 fields and the
' cradle error counter, and most of them act only on devices whose err is 0.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Data
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Calibration"
    ''' <summary>
    ''' cylinderCnt is 1-based: each device's Item(cylinderCnt - 1) is a string with one character
    ''' per sensor, and "1" marks a sensor that this cylinder feeds. datRow holds the cylinder's
    ''' solenoid number and gas values, and BaseTime is taken off the flow and air wait times. A
    ''' failure on a device is recorded in its err field and does not stop the other devices, except
    ''' in the Auto delay scan.
    ''' </summary>
    Private Sub doCal(ByVal cylinderCnt As Short, ByVal datRow As DataRow, _
                      ByVal logOleDB As OleDbCon, ByVal BaseTime As Short)
        Dim i, delayTime, execorder, n As Integer
        Dim wait_time As Integer
        Dim myCradle As BaseCradle
        Dim myDevice As BaseDevice
        Dim sn As Integer = 0
        Dim cnt As Integer
        Dim strErrorMessage, gasCal As String
        Dim boolean2 As Boolean
        Dim gasConc() As Single
        Dim blnNeedCalibration() As Boolean
        ' Only solenoid numbers 2, 3 and 4 are mapped to a delay in manual mode. Any other value
        ' leaves delayTime at its Integer default of 0, so after BaseTime is subtracted the flow
        ' loop may end at once.
        Dim solenoiNo As Integer = datRow("SolenoidNo")
        Dim waittimeair As Date
        wait_time = g_Setting.ValveOpenTimeAirCalibration

        ' In Auto mode the delay starts at 60 s. It becomes 120 s when any EAGLE2 in Bump status
        ' has a selected sensor at character positions 5 to 7 (indexes 4 to 6) whose sensor type
        ' is 3 or 4.
        If (g_Setting.uniValveOpenTimeCalibration = "Auto") Then
            delayTime = 60
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    If myDevice.Model = "EAGLE2" Then
                        Try
                            ' Not InStr(...) = 0 parses as Not (InStr(...) = 0), so this test
                            ' means "the selection string contains a 1". The same idiom is used
                            ' throughout the method.
                            If myDevice.Status = BaseDevice.EnumStatus.Bump And Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 Then
                                For i = 4 To 6
                                    If myDevice.Item(cylinderCnt - 1).Substring(i, 1) = "1" AndAlso myDevice.SensorType.Read.Type(i) = 3 Then
                                        delayTime = 120
                                        Exit For
                                    ElseIf myDevice.Item(cylinderCnt - 1).Substring(i, 1) = "1" AndAlso myDevice.SensorType.Read.Type(i) = 4 Then
                                        delayTime = 120
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            myDevice.err = -9
                            strErrorMessage = g_ClsAppMessage.GetMessage("Message000")
                            ' This raise is not inside any outer Try, so a failed sensor-type read
                            ' stops doCal and goes to the caller. The device is marked with err -9
                            ' first.
                            Err.Raise(-2147220991, , strErrorMessage)
                        End Try
                    End If
                End If
            Next
        Else
            Select Case solenoiNo
                Case 2
                    delayTime = g_Setting.ValveOpenTimeCalibration.GAS1
                Case 3
                    delayTime = g_Setting.ValveOpenTimeCalibration.GAS2
                Case 4
                    delayTime = g_Setting.ValveOpenTimeCalibration.GAS3
            End Select
        End If
        ' This scan looks for a GX-3R or GX-3R Pro that is calibrating with this cylinder and has
        ' no error. The flag decides whether BaseTime is subtracted from the two wait times.
        Dim anselectGX_2 As Boolean = False
        For Each myCradle In g_Cradles
            myDevice = myCradle.Device
            If Not (myDevice Is Nothing) Then
                If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                    If (myDevice.Model = "GX-3R" Or myDevice.Model = "GX-3R Pro") Then
                        anselectGX_2 = True
                        Exit For
                    End If
                End If
            End If
        Next
        ' With FastBump on and such a device present, the full delays are kept. Otherwise BaseTime
        ' is subtracted from both. For example, an Auto delay of 120 with BaseTime 20 gives a 100
        ' s flow window.
        If g_Setting.FastBump = True AndAlso anselectGX_2 = True Then
        Else
            delayTime = delayTime - BaseTime
            wait_time = wait_time - BaseTime
        End If

        Dim waittimeflow As Date
        ' Both deadlines are taken before stabirizeWait runs. So when BaseTime is 0, the
        ' FlowCheckStartTime wait uses up part of the flow window and of the air wait.
        waittimeflow = Now.AddSeconds(CDbl(delayTime))
        waittimeair = Now.AddSeconds(CDbl(wait_time))
        If BaseTime = 0 Then
            Call stabirizeWait(g_Setting.FlowCheckStartTime)
        End If
        ' readypump records whether some device not using this cylinder still needs its pump or
        ' air refresh handled. The final pump loop runs only while it is True.
        Dim readypump As Boolean = False
        ' Flow phase: it cycles over all cradles until the flow deadline. Devices using this
        ' cylinder have their flow and density checked, devices not using it get pump handling,
        ' and other calibrating devices only have their AD values read.
        Do While Now < waittimeflow
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    Try
                        If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then

                            ' These models report flow through FlowVolumeRead, and all other
                            ' models through ADValueRead. A non-zero return means the device read
                            ' failed.
                            If myDevice.Model = "GX-2009" Or myDevice.Model = "CX-2" Or myDevice.Model = "GP-03" Or myDevice.Model = "HS-03" Or myDevice.Model = "CO-03" Or myDevice.Model = "OX-03" Or myDevice.Model = "GX-3R" Or myDevice.Model = "GX-3R Pro" Then
                                n = myDevice.FlowVolumeRead()
                            Else
                                n = myDevice.ADValueRead()
                            End If

                            If n <> 0 Then
                                strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                Call WriteLogList(1, strErrorMessage)
                                myDevice.err = -5
                                ' Err.Raise throws an exception that the Catch at the end of this
                                ' Try receives. The Catch sees this error number and so does not
                                ' overwrite the err code set here with -9.
                                Err.Raise(-2147220991, , strErrorMessage)
                            End If

                            ' Each failed FlowCheck adds one to the cradle's error counter. The
                            ' log line shows the threshold and the reading that was compared;
                            ' which fields those are depends on the model group.
                            If Not FlowCheck(myDevice) Then

                                Dim scn As Short = myDevice.Cradle.CradleErrorCount
                                If myDevice.Model = "EAGLE2" Then
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Flow (" & Trim(myDevice.SerialNo) & ") [" & scn & "] " & myDevice.FlowValueThreshold.Read & "<" & myDevice.ADValue.Read.Ch(6))
                                ElseIf myDevice.Model = "GX-2012" Or myDevice.Model = "Gas Tracer" Then
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Flow (" & Trim(myDevice.SerialNo) & ") [" & scn & "] " & myDevice.BaseFlow + myDevice.FlowValueThreshold.Read & " > " & myDevice.ADValue.Read.Ch(0))
                                ElseIf myDevice.Model = "GX-2009" Or myDevice.Model = "CX-2" Or myDevice.Model = "GP-03" Or myDevice.Model = "OX-03" Or myDevice.Model = "HS-03" Or myDevice.Model = "CO-03" Or myDevice.Model = "GX-3R" Or myDevice.Model = "GX-3R Pro" Then
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Flow (" & Trim(myDevice.SerialNo) & ") [" & scn & "] " & myDevice.FlowValueThreshold.Read & " > " & myDevice.FlowVolume.Read)
                                End If

                                ' The counter is not reset in this loop when a check passes. With
                                ' TimeOutB = 3, the fourth failure counted here writes 0 to the
                                ' valve, sets err -4 and clears the counter.
                                myDevice.Cradle.CradleErrorCount += 1

                                If myDevice.Cradle.CradleErrorCount > g_Setting.TimeOutB Then
                                    myDevice.Cradle.ElectromagneticValveControlWrite(0)
                                    strErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message050"), Trim(myDevice.SerialNo))

                                    Call WriteLogList(1, strErrorMessage)

                                    myDevice.err = -4
                                    myDevice.Cradle.CradleErrorCount = 0
                                    Err.Raise(-2147220991, , strErrorMessage)
                                End If
                            End If

                            n = myDevice.NowDensityValueRead()

                            If n <> 0 Then
                                strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                Call WriteLogList(1, strErrorMessage)
                                myDevice.err = -5
                                Err.Raise(-2147220991, , strErrorMessage)
                            Else
                                ' strErrorMessage is reused here to build the log line "serial =
                                ' v0 v1 ...". It lists every sensor's current density value and is
                                ' logged at level 2 with a "DN " prefix.
                                strErrorMessage = myDevice.SerialNo + " = "
                                For sensorIdx As Short = 0 To myDevice.NowDensityValue.Read.SensorValue.Length - 1
                                    strErrorMessage = strErrorMessage & myDevice.NowDensityValue.Read.SensorValue(sensorIdx) & " "
                                Next
                                Call WriteLogList(2, "DN " + strErrorMessage)
                            End If

                            ' This short pause per device keeps the polling loop from spinning
                            ' without a break across cradles.
                            Thread.Sleep(10)

                        ElseIf (myDevice.Status = BaseDevice.EnumStatus.Calibration Or myDevice.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                            If myDevice.BalvePomp.Read = 1 Then
                                If Now >= waittimeair Then
                                    n = myDevice.BalvePompWrite(0)

                                    If n <> 0 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                        Call WriteLogList(1, strErrorMessage)
                                        myDevice.err = -5
                                        Err.Raise(-2147220991, , strErrorMessage)
                                    End If
                                    readypump = RemainAirRefresh(cylinderCnt, BaseDevice.EnumStatus.Calibration)
                                Else
                                    readypump = True
                                End If

                            End If
                        Else
                            ' This is for calibrating devices that failed the checks above, such
                            ' as those with a non-zero err. Their AD value is read, and any
                            ' exception is ignored.
                            Try
                                If myDevice.Status = BaseDevice.EnumStatus.Calibration Then
                                    n = myDevice.ADValueRead
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Catch er As Exception
                        ' The Catch tells its own raised errors apart by the number given to
                        ' Err.Raise. Any other exception marks the device with err -9, stores a
                        ' description and logs the stack trace.
                        If Err.Number <> -2147220991 Then
                            myDevice.err = -9
                            myDevice.ErrDescription = "6044:doCal() " + er.Message
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                        End If
                    End Try
                End If

            Next
        Loop

        ' Command phase: sn counts the devices that were sent a calibration command and are
        ' flagged with booleanTmp. The polling loop below waits for each of them.
        sn = 0
        ' CommandEnable(-2) here and CommandEnable(1) at the end of doCal bracket the command,
        ' polling and wait phases.
        CommandEnable(-2)
        For Each myCradle In g_Cradles
            myDevice = myCradle.Device
            If Not (myDevice Is Nothing) Then
                myDevice.booleanTmp = False
                Try
                    If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                        ' The arrays are sized per device from SensorCmdCount. gasConc holds the
                        ' target value per sensor, with -1.0 meaning "do not calibrate", and
                        ' blnNeedCalibration holds the matching flags.
                        ReDim gasConc(myDevice.SensorCmdCount - 1)
                        ReDim blnNeedCalibration(myDevice.SensorCmdCount - 1)

                        For execorder = 1 To myDevice.SensorCmdCount
                            If Mid(myDevice.Item(cylinderCnt - 1), execorder, 1) = "1" Then
                                ' For a selected sensor on a cylinder that is neither an "N2(CO2
                                ' 0ppm)" gas nor "STD=N2(0)", and with no N2 in the standard for
                                ' this sensor, the target is read from datRow. The column name is
                                ' built from the sensor's gas name, unit, auto-cal density and
                                ' decimal point, then passed through sameGasCol.
                                If InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(CO2 0ppm)") = 0 AndAlso dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName") <> "STD=N2(0)" AndAlso Not existN2inSTD(myDevice.Item(cylinderCnt - 1), dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), execorder) Then
                                    gasCal = g_ClsOther.GasNameAndUnitStr(Trim(myDevice.Name.Read.Data(execorder - 1)), g_ClsOther.CodeUnitStr(CInt(myDevice.Unit.Read.Data(execorder - 1))), myDevice.AutoCALDensity.Read.SensorValue(execorder - 1), myDevice.Point.Read.Point(execorder - 1))
                                    gasCal = sameGasCol(datRow, gasCal)

                                    If (myDevice.Model = "GX-3R" OrElse myDevice.Model = "GX-3R Pro") Then
                                        ' GX-3R models scale the cylinder value by the range
                                        ' factor from getRangeFc. The result is then rounded by
                                        ' DigitToFormat to the sensor's digit setting.
                                        gasConc(execorder - 1) = datRow(gasCal) * g_Setting.getRangeFc(myDevice.Name.Read.Data(execorder - 1), g_ClsOther.CodeUnitStr(CInt(myDevice.Unit.Read.Data(execorder - 1))), CSng(datRow(gasCal)))
                                        gasConc(execorder - 1) = g_ClsOther.DigitToFormat(gasConc(execorder - 1), myDevice.Digit.Read.Data(execorder - 1))
                                    Else
                                        gasConc(execorder - 1) = datRow(gasCal)
                                    End If
                                    blnNeedCalibration(execorder - 1) = True
                                ElseIf dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName") = "STD=N2(0)" OrElse existN2inSTD(myDevice.Item(cylinderCnt - 1), dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), execorder) Then
                                    gasConc(execorder - 1) = -1.0
                                    blnNeedCalibration(execorder - 1) = False
                                End If
                            Else
                                gasConc(execorder - 1) = -1.0
                                blnNeedCalibration(execorder - 1) = False
                            End If
                        Next
                        ' These models take a flag per sensor through GasCalibrationWrite. GX-3R
                        ' Pro on an "N2(CO2 0ppm)" cylinder runs ExecN2Cal only when its cradle
                        ' has more than one solenoid, and all other models take the value array.
                        If myDevice.Model = "GX-2009" Or myDevice.Model = "CX-2" Or myDevice.Model = "GP-03" Or myDevice.Model = "HS-03" Or myDevice.Model = "CO-03" Or myDevice.Model = "OX-03" Then
                            strErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message064"), Trim(myDevice.SerialNo))
                            Call WriteLogList(1, strErrorMessage)
                            n = myDevice.GasCalibrationWrite(blnNeedCalibration)
                            If n <> 0 Then
                                strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                Call WriteLogList(1, strErrorMessage)
                                myDevice.err = -5
                                Err.Raise(-2147220991, , strErrorMessage)
                            End If
                        ElseIf myDevice.Model = "GX-3R Pro" AndAlso InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(CO2 0ppm)") > 0 Then
                            If myCradle.SolenoidCount > 1 Then
                                strErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message669"), Trim(myDevice.SerialNo))
                                Call WriteLogList(1, strErrorMessage)
                                n = CType(myDevice, GX3R).ExecN2Cal()
                                If n <> 0 Then
                                    strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                    Call WriteLogList(1, strErrorMessage)
                                    myDevice.err = -5
                                    Err.Raise(-2147220991, , strErrorMessage)
                                End If
                            End If
                        Else
                            ' This finds the first sensor with a real target. If all are -1.0, the
                            ' loop ends with execorder = SensorCmdCount + 1 and no command is
                            ' sent. For example, targets {-1, 50, -1, -1} stop at execorder 2,
                            ' which is 4 or less, so GasCalibrationWrite2 is called.
                            For execorder = 1 To myDevice.SensorCmdCount
                                If gasConc(execorder - 1) <> -1.0 Then
                                    Exit For
                                End If
                            Next

                            If execorder <= myDevice.SensorCmdCount Then
                                strErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message064"), Trim(myDevice.SerialNo))
                                Call WriteLogList(1, strErrorMessage)
                                n = myDevice.GasCalibrationWrite2(gasConc)
                                If n <> 0 Then
                                    strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                    Call WriteLogList(1, strErrorMessage)
                                    myDevice.err = -5
                                    Err.Raise(-2147220991, , strErrorMessage)
                                End If
                            End If
                        End If

                        ' booleanTmp and sn are set even when no write was needed for the device.
                        ' The polling loop will then call a check on it as well.
                        myDevice.booleanTmp = True
                        sn = sn + 1
                    End If
                Catch er As Exception
                    If Err.Number <> -2147220991 Then
                        myDevice.err = -9
                        myDevice.ErrDescription = "4755:ExecuteCalibration() " + er.Message
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                    End If
                End Try
            End If
        Next

        cnt = 0
        boolean2 = False
        ' Result polling: each pass checks every flagged device. A check result of -5 means "not
        ' finished yet" and leads to a 1 s sleep. Any other result or an exception takes the
        ' device out of the count, so the loop ends once sn reaches 0.
        Do While sn > 0
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    Try
                        myDevice.booleanTmp2 = False
                        If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.booleanTmp And myDevice.err = 0 Then

                            ' CX-2 and GX-3R models use GasCalibrationCheck, or the GX3R N2 check
                            ' on an "N2(CO2 0ppm)" cylinder. All other models use
                            ' GasCalibrationCheck2.
                            If ((myDevice.Model = "CX-2") Or (myDevice.Model = "GX-3R") Or (myDevice.Model = "GX-3R Pro")) Then
                                If InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(CO2 0ppm)") > 0 Then
                                    n = CType(myDevice, GX3R).ExecN2CalCheck()
                                Else
                                    n = myDevice.GasCalibrationCheck()
                                End If
                            Else
                                n = myDevice.GasCalibrationCheck2()
                            End If

                            If n <> -5 Then
                                If n <> 0 Then
                                    strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                    Call WriteLogList(1, strErrorMessage)
                                    myDevice.err = -5
                                    Err.Raise(-2147220991, , strErrorMessage)
                                End If

                                If InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(CO2 0ppm)") > 0 Then
                                    ' An N2CalResult of 1 is logged with Message670. For normal
                                    ' gases, each selected sensor's SensorIsOK flag is read
                                    ' instead.
                                    If CType(myDevice, GX3R).N2CalResult = 1 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message670")
                                        Call WriteLogList(1, strErrorMessage)
                                    End If
                                Else
                                    For execorder = 1 To myDevice.SensorCmdCount
                                        If Mid(myDevice.Item(cylinderCnt - 1), execorder, 1) = "1" Then
                                            ' Any selected sensor reported as 0 sets
                                            ' CalibrationIsFail for the whole device. Any sensor
                                            ' that passes sets booleanTmp2, which later decides
                                            ' whether a GX-2012 goes through the EEPROM check.
                                            If myDevice.GasCalibration.Write.SensorIsOK(execorder - 1) = 0 Then
                                                myDevice.CalibrationIsFail = True
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, myDevice.Item(cylinderCnt - 1) & "-" & execorder)
                                            Else
                                                myDevice.booleanTmp2 = True
                                            End If

                                            ' boolean2 is set when a selected sensor beyond the
                                            ' fourth is checked. It adds a 3 s wait before doCal
                                            ' returns.
                                            If (execorder > 4) Then
                                                boolean2 = True
                                            End If
                                        End If
                                    Next

                                    ' cnt counts the GX-2012 devices that have at least one sensor
                                    ' that passed and no -5 error. The EEPROM loop waits for each
                                    ' of them.
                                    If myDevice.Model = "GX-2012" Then
                                        If myDevice.err <> -5 And myDevice.booleanTmp2 Then
                                            cnt = cnt + 1
                                        End If
                                    End If
                                End If
                                ' Clearing booleanTmp stops this device from being polled again on
                                ' later passes while sn counts down.
                                myDevice.booleanTmp = False
                                sn = sn - 1
                            Else
                                Thread.Sleep(1000)
                            End If

                        ElseIf (myDevice.Status = BaseDevice.EnumStatus.Calibration Or myDevice.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                            If myDevice.BalvePomp.Read = 1 Then
                                If Now >= waittimeair Then
                                    n = myDevice.BalvePompWrite(0)
                                    If n <> 0 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                        Call WriteLogList(1, strErrorMessage)
                                        myDevice.err = -5
                                        Err.Raise(-2147220991, , strErrorMessage)
                                    End If
                                    readypump = RemainAirRefresh(cylinderCnt, BaseDevice.EnumStatus.Calibration)
                                Else
                                    readypump = True
                                End If
                            End If
                        End If
                    Catch er As Exception
                        If Err.Number <> -2147220991 Then
                            myDevice.err = -9
                            myDevice.ErrDescription = "6181:doCal() " + er.Message
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                        End If
                        ' A failed device is still taken out of sn here. Otherwise the loop would
                        ' keep waiting for a device that will never report.
                        sn = sn - 1
                    End Try
                End If
            Next
        Loop

        ' Second N2 phase: a GX-3R Pro on a cylinder whose name contains "N2(0)", in a cradle with
        ' more than one solenoid, is sent ExecN2Cal. The name "STD=N2(0)" also matches, and the
        ' first phase set every target for that cylinder to -1.0. booleanTmp is reset first so
        ' that only devices sent the command here are polled.
        sn = 0
        For Each myCradle In g_Cradles
            myDevice = myCradle.Device
            If Not (myDevice Is Nothing) Then
                myDevice.booleanTmp = False
                Try
                    If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                        If myDevice.Model = "GX-3R Pro" AndAlso InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(0)") > 0 AndAlso myCradle.SolenoidCount > 1 Then
                            strErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message669"), Trim(myDevice.SerialNo))
                            Call WriteLogList(1, strErrorMessage)
                            n = CType(myDevice, GX3R).ExecN2Cal()
                            If n <> 0 Then
                                strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                Call WriteLogList(1, strErrorMessage)
                                myDevice.err = -5
                                Err.Raise(-2147220991, , strErrorMessage)
                            End If
                            myDevice.booleanTmp = True
                            sn = sn + 1
                        End If
                    End If
                Catch er As Exception
                    If Err.Number <> -2147220991 Then
                        myDevice.err = -9
                        myDevice.ErrDescription = "4755:ExecuteCalibration() " + er.Message
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                    End If
                End Try
            End If
        Next

        ' This polls the N2 results the same way as the loop above. A result of -5 means still
        ' running, and each device that finishes or fails takes one off sn.
        Do While sn > 0
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    Try
                        myDevice.booleanTmp2 = False
                        If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso Not InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.booleanTmp And myDevice.err = 0 Then
                            If myDevice.Model = "GX-3R Pro" AndAlso InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(0)") > 0 Then
                                n = CType(myDevice, GX3R).ExecN2CalCheck()
                                If n <> -5 Then
                                    If n <> 0 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                        Call WriteLogList(1, strErrorMessage)
                                        myDevice.err = -5
                                        Err.Raise(-2147220991, , strErrorMessage)
                                    End If

                                    If InStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1)("CylinderName"), "N2(0)") > 0 Then
                                        If CType(myDevice, GX3R).N2CalResult = 1 Then
                                            strErrorMessage = g_ClsAppMessage.GetMessage("Message670")
                                            Call WriteLogList(1, strErrorMessage)
                                        End If
                                    Else
                                        For execorder = 1 To myDevice.SensorCmdCount
                                            If Mid(myDevice.Item(cylinderCnt - 1), execorder, 1) = "1" Then
                                                If myDevice.GasCalibration.Write.SensorIsOK(execorder - 1) = 0 Then
                                                    myDevice.CalibrationIsFail = True
                                                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, myDevice.Item(cylinderCnt - 1) & "-" & execorder)
                                                Else
                                                    myDevice.booleanTmp2 = True
                                                End If

                                                If (execorder > 4) Then
                                                    boolean2 = True
                                                End If
                                            End If
                                        Next
                                    End If
                                    myDevice.booleanTmp = False
                                    sn = sn - 1
                                Else
                                    Thread.Sleep(1000)
                                End If
                            Else
                                ' A flagged device that does not match the GX-3R Pro "N2(0)" test
                                ' is not counted down here, so each pass only sleeps for it.
                                Thread.Sleep(1000)
                            End If

                        ElseIf (myDevice.Status = BaseDevice.EnumStatus.Calibration Or myDevice.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                            If myDevice.BalvePomp.Read = 1 Then
                                If Now >= waittimeair Then
                                    n = myDevice.BalvePompWrite(0)
                                    If n <> 0 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                        Call WriteLogList(1, strErrorMessage)
                                        myDevice.err = -5
                                        Err.Raise(-2147220991, , strErrorMessage)
                                    End If
                                    readypump = RemainAirRefresh(cylinderCnt, BaseDevice.EnumStatus.Calibration)
                                Else
                                    readypump = True
                                End If
                            End If
                        End If
                    Catch er As Exception
                        If Err.Number <> -2147220991 Then
                            myDevice.err = -9
                            myDevice.ErrDescription = "6181:doCal() " + er.Message
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                        End If
                        sn = sn - 1
                    End Try
                End If
            Next
        Loop

        ' Air refresh wait: readypump changes only through RemainAirRefresh in this loop, so the
        ' loop ends only when RemainAirRefresh returns False for a device whose pump is switched
        ' off here. Exceptions on a device are ignored.
        Do While readypump
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    Try
                        If myDevice.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(myDevice.Item(cylinderCnt - 1), "1") = 0 And myDevice.err = 0 Then
                            If myDevice.BalvePomp.Read = 1 Then
                                If Now >= waittimeair Then
                                    n = myDevice.BalvePompWrite(0)
                                    If n <> 0 Then
                                        strErrorMessage = g_ClsAppMessage.GetMessage("Message061")
                                        Call WriteLogList(1, strErrorMessage)
                                        myDevice.err = -5
                                        Err.Raise(-2147220991, , strErrorMessage)
                                    End If
                                    readypump = RemainAirRefresh(cylinderCnt, BaseDevice.EnumStatus.Calibration)
                                    If Not readypump Then
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next
        Loop

        ' EEPROM wait: each counted GX-2012 is polled with EEPROM_Check until it returns True.
        ' Then its booleanTmp2 is cleared so it is not counted twice. Any other device makes the
        ' pass sleep 100 ms.
        Do While cnt > 0
            For Each myCradle In g_Cradles
                myDevice = myCradle.Device
                If Not (myDevice Is Nothing) Then
                    Try
                        If myDevice.Model = "GX-2012" And myDevice.Status = BaseDevice.EnumStatus.Calibration And myDevice.booleanTmp2 And myDevice.err = 0 Then
                            If EEPROM_Check(myDevice, True) Then
                                myDevice.booleanTmp2 = False
                                cnt = cnt - 1
                            End If
                        Else
                            Thread.Sleep(100)
                        End If
                    Catch ex As ThreadAbortException
                        ' A thread abort on a device, or any other exception, also takes one off
                        ' cnt so the loop can end.
                        cnt = cnt - 1
                    Catch er As Exception
                        If Err.Number <> -2147220991 Then
                            myDevice.err = -9
                            myDevice.ErrDescription = "6224:doCal() " + er.Message
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, er.Message & vbCrLf & er.StackTrace)
                        End If
                        cnt = cnt - 1
                    End Try
                End If
            Next
        Loop

        ' The extra 3 s pause happens only when a sensor past the fourth was checked, and it comes
        ' before commands are re-enabled.
        If boolean2 Then
            Thread.Sleep(3000)
        End If
        CommandEnable(1)
    End Sub

#End Region
End Class
