' Runs one polling pass for a GX3R cradle, checks that the cradle's USB serial port is present,
' and exchanges calibration settings with the unit. CradleCheck asks the cradle which unit is
' docked and builds a temporary GX3R object to read its serial number. It then adopts, replaces or
' keeps the tracked Device, running auto download, log clearing, charge, battery and power-off
' steps for it. Failures raise errors that are counted in CradleErrorCount until the cradle is
' marked STS_ERROR. ConfirmCommPort matches m_CommPort against FTDI port names in the registry.
' The settings readers and writers send "SK" or "T2" commands through MakeCmdStrAndSendCmdStr and
' parse fixed character positions of the reply into backing fields that the properties expose.
Imports DockingE2.DeviceSetting
Imports DockingE2.General
Imports Microsoft.Win32
Imports System.Threading
Imports System.Threading.Thread
Imports System.Management

Partial Public Class CradleGX3R
    Inherits BaseCradle

#Region "CradleCheck"

    ''' <summary>
    ''' Called once per poll cycle and returns nothing. Its results are left in Device,
    ''' CradleStatus, CradleErrorCount and CradleErrString. Each EnablePolling check exits early so
    ''' that a stop request takes effect between device exchanges, and the Finally block below still
    ''' runs on those exits.
    ''' </summary>
    Friend Sub CradleCheck()
        ' The outer handler catches exceptions thrown from inside the inner Catch or Finally
        ' blocks, such as a failing diagnostic query. Such exceptions are logged with the generic
        ' Message000 text instead of escaping the polling thread.
        Try
            Dim strMsg As String
            Dim objDeviceCheck As BaseDevice = Nothing
            Dim objDevice As BaseDevice = Nothing
            Dim objCradle As BaseCradle = Nothing
            Dim strSerialNo As String = ""
            Dim strDeviceSerialNo As String = ""
            Dim strModel As String = ""

            Try

                ' Device is copied once, and later steps compare against this snapshot's serial
                ' number. While the tracked unit is in Download status, its stored model fills
                ' strModel, so the cradle query below is skipped for that pass.
                If Device IsNot Nothing Then
                    objDeviceCheck = Device
                    strSerialNo = objDeviceCheck.SerialNo
                    If objDeviceCheck.Status = BaseDevice.EnumStatus.Download Then
                        strModel = objDeviceCheck.Model
                    Else
                        strModel = ""
                    End If
                Else
                    objDeviceCheck = Nothing
                    strSerialNo = ""
                    strModel = ""
                End If

                ' CradleErrString is reset to Standby at the start of every pass. A
                ' DuplicateSerialNo set later in the same pass therefore lasts only until the next
                ' call.
                Dim errString As EnumErrString = CradleErrString
                CradleErrString = EnumErrString.Standby
                If EnablePolling = False Then Exit Sub

                ' The cradle is asked which unit it holds only when no model came from a
                ' downloading device. A nonzero result raises into the general Catch, which
                ' re-queries the cradle before deciding whether to count the failure.
                If strModel = "" Then
                    ' Cradle Check
                    If DeviceConnectionConfirmRead() <> 0 Then
                        strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        ' Err().Raise with vbObjectError + 513 surfaces as an Exception. Every
                        ' failure in the main path is routed through it to the same Catch and to
                        ' the error counting in Finally.
                        Err().Raise(vbObjectError + 513, , strMsg)
                    End If
                    strModel = DeviceConnectionConfirm.Read
                End If

                ' The comparisons group left to right, as (strModel = "NOTUSED") = False. The
                ' branch is therefore taken for any reported model other than NOTUSED or BUSY,
                ' including an empty string.
                If strModel = EnumTnTsensor.NOTUSED.ToString = False And strModel = EnumTnTsensor.BUSY.ToString = False Then
                    If EnablePolling = False Then Exit Sub
                    ' The temporary object carries ID -1 and the current time. If anything fails
                    ' while objDevice still references it, both Catch blocks remove the ID -1
                    ' entry from g_Cradles.
                    objDevice = New GX3R With {.Cradle = Me, .ID = -1, .datetimeTmp = Now}
                    If objDevice.DeviceConnectionConfirmRead("") <> 0 Then
                        strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(m_Address)), "", "")
                        Err().Raise(vbObjectError + 513, , strMsg)
                    End If
                    'シリアルを読み込む
                    If objDevice.SerialNumberRead() <> 0 Then
                        strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(m_Address)), "", "")
                        Err().Raise(vbObjectError + 513, , strMsg)
                    End If
                    ' A docked unit whose serial number is already tracked by a cradle on another
                    ' port is rejected. Device is cleared and DuplicateSerialNo is set before the
                    ' raise. Because objDevice is Nothing by then, the Catch does not call
                    ' RemoveDeviceByID.
                    objCradle = mdlCalibrationStation.g_Cradles.cradleByDeviceSerialNo(objDevice.SerialNumber.Read)
                    If objCradle IsNot Nothing AndAlso objCradle.PortName <> PortName Then
                        strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message580"), Trim(objDevice.SerialNumber.Read), "", "")
                        mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)
                        objDevice = Nothing
                        Device = objDevice
                        objCradle = Nothing
                        CradleErrString = EnumErrString.DuplicateSerialNo
                        mdlCalibrationStation.g_MainForm.RefreshDeviceList()
                        Err().Raise(vbObjectError + 513, , strMsg)
                    End If
                    objDevice.SerialNo = objDevice.SerialNumber.Read
                    strDeviceSerialNo = objDevice.SerialNumber.Read

                    If EnablePolling = False Then Exit Sub
                    ' There are three cases. With no tracked unit, the new one is adopted and
                    ' Prepare_read is called. With a different serial number, the old object is
                    ' deleted by its serial. With the same serial number, the temporary object is
                    ' dropped and the tracked one is serviced. If the unit returns an empty serial
                    ' number, none of these branches is taken.
                    If strSerialNo = "" And strDeviceSerialNo <> "" Then
                        Device = objDevice
                        objDevice.Prepare_read()
                    ElseIf strSerialNo <> "" And strDeviceSerialNo <> "" And strDeviceSerialNo <> strSerialNo Then
                        Delete_object(strSerialNo)

                        ''Auto Download
                    ElseIf strSerialNo <> "" And strDeviceSerialNo <> "" And strDeviceSerialNo = strSerialNo Then
                        objDevice = Nothing
                        ' The elapsed time uses the TimeSpan Minutes and Seconds components, so
                        ' whole hours are not shown. For example, 1 h 5 min 30 s since datetimeTmp
                        ' logs as "05:30".
                        If m_Polling = True And objDeviceCheck.Status = BaseDevice.EnumStatus.Download Then
                            Dim spWaitTime As TimeSpan = Now.Subtract(objDeviceCheck.datetimeTmp)
                            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.STARTUP, "Download GX->DM (" & objDeviceCheck.SerialNo & ") " & Format(spWaitTime.Minutes, "00") & ":" & Format(spWaitTime.Seconds, "00"))

                            'Active Pomp
                            If objDeviceCheck.BalvePompWrite(0) <> 0 Then
                                strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(m_Address)), "", "")
                                Err().Raise(vbObjectError + 513, , strMsg)
                            End If

                            RefreshDisplay("01")

                            'Auto Download
                            If objDeviceCheck.getAllParameter <> 0 Then
                                strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message570"), strSerialNo, "", "")
                                Err().Raise(vbObjectError + 513, , strMsg)
                            Else
                                ' Logs are cleared only when the unit reports Downloaded and the
                                ' ClearLogAfterStored setting is on. The status stays ClearLogs
                                ' while the clear is running.
                                If objDeviceCheck.Downloaded = True And mdlCalibrationStation.g_Setting.ClearLogAfterStored = True Then
                                    strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message097"), strDeviceSerialNo, "", "")
                                    mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)
                                    objDeviceCheck.Status = BaseDevice.EnumStatus.ClearLogs
                                    If objDeviceCheck.DataLogClearExec() <> 0 Then
                                        strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message578"), objDeviceCheck.SerialNo, "", "")
                                        mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)
                                    Else
                                        ' The wait loop polls CheckComplete("XC") once a second.
                                        ' It leaves only when that call returns True or an
                                        ' exception escapes, and only then is the status set back
                                        ' to Standby.
                                        Do
                                            If objDeviceCheck.CheckComplete("XC") = True Then
                                                strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message096"), objDeviceCheck.SerialNo, "", "")
                                                mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)
                                                Exit Do
                                            End If
                                            Sleep(1000)
                                        Loop
                                        objDeviceCheck.Status = BaseDevice.EnumStatus.Standby
                                    End If
                                End If
                                AutoCheck(objDeviceCheck)    '<-- AutoCalibration Check All
                            End If
                            ' A charge state of 2 switches the tracked unit to Charge status and
                            ' zeroes its intTmp counter.
                            ChargeStateRead()

                            If ChargeState.State = 2 Then
                                objDeviceCheck.Status = BaseDevice.EnumStatus.Charge
                                objDeviceCheck.intTmp = 0
                            End If

                            ' An STS_FAILURE status is kept, and any other status becomes
                            ' STS_NORMAL. The error count restarts from zero after a completed
                            ' download pass.
                            If CradleStatus <> EnumStatus.STS_FAILURE Then

                                CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                            End If
                            CradleErrorCount = 0
                            mdlCalibrationStation.g_MainForm.RefreshDeviceList()
                        Else
                            ' While the same unit sits in the cradle without a download pending,
                            ' each pass runs the battery check and then the auto power-off check.
                            ' Polling is re-checked around both steps.
                            If EnablePolling = False Then Exit Sub
                            BatteryCheck(objDeviceCheck)
                            If EnablePolling = False Then Exit Sub
                            AutoPowerOff(objDeviceCheck)
                            If EnablePolling = False Then Exit Sub
                        End If
                    End If
                Else
                    ' The cradle reports an empty slot or BUSY. A tracked unit is deleted and the
                    ' cradle is treated as healthy. If no unit was tracked, a "Not Used" line is
                    ' logged on every such pass.
                    If strSerialNo <> "" Then
                        Delete_object(strSerialNo)
                        CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        mdlCalibrationStation.g_MainForm.RefreshDeviceList()
                    Else
                        mdlCalibrationStation.g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
                    End If
                    ' Both LEDs are switched off only when the BUMP LED and then the CAL LED each
                    ' read back 2.
                    CradleLEDRead(EnumLEDPosition.BUMP)
                    If CradleLED.Read = 2 Then
                        CradleLEDRead(EnumLEDPosition.CAL)
                        If CradleLED.Read = 2 Then
                            CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                            CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                        End If
                    End If
                End If

                ' A pass that reaches this point without an exception clears an earlier STS_ERROR
                ' and resets the counter.
                If CradleStatus = EnumStatus.STS_ERROR Then
                    CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    mdlCalibrationStation.g_MainForm.RefreshDeviceList()
                    mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX3R")
                End If

            Catch exp As ThreadAbortException

                ' Aborting the polling thread drops the temporary device without logging or
                ' counting an error. The .NET Framework re-raises ThreadAbortException at the end
                ' of each catch, so the outer catch sees it too.
                If objDevice IsNot Nothing Then
                    mdlCalibrationStation.g_Cradles.RemoveDeviceByID(-1)
                    objDevice = Nothing
                End If

            Catch exp As Exception
                ' The cradle is queried again to classify the failure. If it still reports a unit,
                ' the failure counts toward CradleErrorCount. If it reports NOTUSED or BUSY, the
                ' unit is taken as removed, and the tracked object returns to Standby without
                ' counting an error.
                mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
                If objDevice IsNot Nothing Then
                    mdlCalibrationStation.g_Cradles.RemoveDeviceByID(-1)
                    objDevice = Nothing
                End If

                If EnablePolling = False Then
                    Exit Sub
                End If

                ' Cradle が切断された場合の処理
                Dim strLastCommand As String = LastCommand
                ' The return code of this query is ignored, and only DeviceConnectionConfirm.Read
                ' is used. LastCommand is saved and restored around the query so this diagnostic
                ' exchange does not replace the record of the command that failed.
                DeviceConnectionConfirmRead()
                strModel = DeviceConnectionConfirm.Read
                LastCommand = strLastCommand

                If strModel <> EnumTnTsensor.NOTUSED.ToString And strModel <> EnumTnTsensor.BUSY.ToString Then
                    CradleErrorCount += 1
                Else
                    If objDeviceCheck IsNot Nothing Then
                        objDeviceCheck.Status = BaseDevice.EnumStatus.Standby
                    End If
                    If objDevice IsNot Nothing Then
                        objDevice.Status = BaseDevice.EnumStatus.Standby
                    End If
                End If

            Finally
                ' This runs on every path, including the EnablePolling exits. Once the count
                ' exceeds TimeOutB, it is clamped to TimeOutB + 1, and the error message and
                ' STS_ERROR are repeated on each later counted failure. For example, with TimeOutB
                ' = 3, the fourth counted failure gives a count of 4 and sets the error. A fifth
                ' counted failure raises the count to 5, and the clamp brings it back to 4.
                If CradleErrorCount > mdlCalibrationStation.g_Setting.TimeOutB Then
                    CradleErrorCount = mdlCalibrationStation.g_Setting.TimeOutB + 1
                    strMsg = mdlCalibrationStation.g_ClsStringHandler.FormatMessage(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                    mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)
                    CradleStatus = EnumStatus.STS_ERROR
                    mdlCalibrationStation.g_MainForm.RefreshDeviceList()
                    mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX3R")
                End If

            End Try

        Catch exp As ThreadAbortException

        Catch exp As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            Dim strMsg As String = mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message000")
            mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)


        End Try

    End Sub

#End Region

#Region "Cradle Open Check"

    '   Purpose     :   Cradle Open Check
    '   Variable    :   none
    '   Returns     :   Boolean     True - Cradle Exists / False - No Cradel
    '------------------------------------------------------------------------------------------------
    Friend Function ConfirmCommPort() As Boolean
        Dim strMsg As String
        Dim hit As Boolean = False
        Dim PortKey As String = ""
        Dim hObject As ManagementObject
        Dim work As String
        Dim AA As Integer
        Dim keyRegistry As RegistryKey
        Dim strArray As String()
        Dim i As Integer

        Try
            Dim strPortName As String
            ' Registry lookups over UsbDependents run under UsbRegistryLock, so they are
            ' serialized with any other code that takes the same lock.
            SyncLock UsbRegistryLock
                For Each dependent As String In UsbDependents()
                    work = dependent.ToUpper
                    ' InStr returns a 1-based position, or 0 when the text is absent, and a
                    ' nonzero Integer counts as True. The binary compare is case-sensitive, which
                    ' is why the dependent string is upper-cased first. The text is cut from the
                    ' match onward and loses its final character before it forms the FTDIBUS key
                    ' path.
                    AA = InStr(work, "\VID_0403+PID_6001+", vbBinaryCompare)
                    If AA Then
                        work = Mid(work, AA)
                        work = Mid(work, 1, Len(work) - 1)
                        PortKey = "SYSTEM\CurrentControlSet\Enum\FTDIBUS" & "\" & work & "\Device Parameters"
                        keyRegistry = Registry.LocalMachine.OpenSubKey(PortKey)
                        If keyRegistry IsNot Nothing Then
                            strArray = keyRegistry.GetValueNames()
                            ' Every value name is scanned, and all dependents are visited even
                            ' after a match. hit stays True once any PortName equals m_CommPort
                            ' exactly.
                            For i = 0 To strArray.GetUpperBound(0)
                                If strArray(i) = "PortName" Then
                                    strPortName = keyRegistry.GetValue(strArray(i))
                                    If m_CommPort = strPortName Then
                                        hit = True
                                    End If
                                End If
                            Next
                            keyRegistry.Close()
                        End If
                    End If
                Next
            End SyncLock

        Catch exp As System.UnauthorizedAccessException
            'アクセス許可が拒否されました。
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")

        Catch exp As System.Management.ManagementException
            'オペレーティング システムは、この要求を処理中にエラーを返しました。
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)
            strMsg = mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message000")
            mdlCalibrationStation.g_MainForm.WriteLogList(1, strMsg)

        Catch exp As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf & exp.StackTrace)

        End Try

        ' If an exception interrupted the scan, hit keeps whatever was found before it. The result
        ' is False unless a match was already seen.
        If hit = False Then mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★" & "Cradle " & CStr(CInt(m_Address)) & " Not found ???")

        Return hit
    End Function


#End Region

#Region "Auto Download"



    ''' <summary>
    ''' The auto download and alarm-check properties only read or write their backing fields. No
    ''' device command is sent from them, and no value is range-checked.
    ''' </summary>
    Public Property AutoPowerOffTime() As Integer
        Get
            AutoPowerOffTime = m_AutoPowerOffTime
        End Get
        Set(ByVal Value As Integer)
            m_AutoPowerOffTime = Value
        End Set
    End Property
    Public Property PassPowerOffTime() As Integer
        Get
            PassPowerOffTime = m_PassPowerOffTime
        End Get
        Set(ByVal Value As Integer)
            m_PassPowerOffTime = Value
        End Set
    End Property
    Public Property AutoDownload() As Integer
        Get
            AutoDownload = m_AutoDownload
        End Get
        Set(ByVal Value As Integer)
            m_AutoDownload = Value
        End Set
    End Property
    Public Property ManualDownload() As Boolean
        Get
            ManualDownload = m_ManualDownload
        End Get
        Set(ByVal Value As Boolean)
            m_ManualDownload = Value
        End Set
    End Property
    Public Property DownloadCycle() As Integer
        Get
            DownloadCycle = m_DownloadCycle
        End Get
        Set(ByVal Value As Integer)
            m_DownloadCycle = Value
        End Set
    End Property
    Public Property AutoType() As Integer
        Get
            AutoType = m_AutoType
        End Get
        Set(ByVal Value As Integer)
            m_AutoType = Value
        End Set
    End Property
    ''' <summary>
    ''' AutoTime and AlarmCheckThreshold hold whole StructureCommandResponse29 values, so assigning
    ''' one replaces the stored structure at once.
    ''' </summary>
    Public Property AutoTime() As BaseCommunication.StructureCommandResponse29
        Get
            AutoTime = m_AutoTime
        End Get
        Set(ByVal Value As BaseCommunication.StructureCommandResponse29)
            m_AutoTime = Value
        End Set
    End Property
    Public Property AutoWeekly() As String
        Get
            AutoWeekly = m_AutoWeekly
        End Get
        Set(ByVal Value As String)
            m_AutoWeekly = Value
        End Set
    End Property
    Public Property AlarmCheckThreshold() As BaseCommunication.StructureCommandResponse29
        Get
            AlarmCheckThreshold = m_AlarmCheckThreshold
        End Get
        Set(ByVal Value As BaseCommunication.StructureCommandResponse29)
            m_AlarmCheckThreshold = Value
        End Set
    End Property

#End Region


#Region "Calibration Option Setting"

    ''' <summary>
    ''' The calibration option properties are plain field accessors. CalSettingRead and
    ''' CalSettingWrite refresh the same fields from the device.
    ''' </summary>
    Public Property DHCP() As Integer
        Get
            DHCP = m_DHCP
        End Get
        Set(ByVal Value As Integer)
            m_DHCP = Value
        End Set
    End Property

    Public Property PasswordOnOff() As Integer
        Get
            PasswordOnOff = m_PasswordOnOff
        End Get
        Set(ByVal Value As Integer)
            m_PasswordOnOff = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    Public Property CalibrationAirTime1() As Integer
        Get
            CalibrationAirTime1 = m_CalibrationAirTime1
        End Get
        Set(ByVal Value As Integer)
            m_CalibrationAirTime1 = Value
        End Set
    End Property
    Public Property AutoCalibration() As Integer
        Get
            AutoCalibration = m_AutoCalibration
        End Get
        Set(ByVal Value As Integer)
            m_AutoCalibration = Value
        End Set
    End Property

    Public Property CalibrationGasTime() As Integer
        Get
            CalibrationGasTime = m_CalibrationGasTime
        End Get
        Set(ByVal Value As Integer)
            m_CalibrationGasTime = Value
        End Set
    End Property
    Public Property CalibrationAirTime2() As Integer
        Get
            CalibrationAirTime2 = m_CalibrationAirTime2
        End Get
        Set(ByVal Value As Integer)
            m_CalibrationAirTime2 = Value
        End Set
    End Property
    Public Property CheckAlarmAfterCalibration() As Integer
        Get
            CheckAlarmAfterCalibration = m_CheckAlarmAfterCalibration
        End Get
        Set(ByVal Value As Integer)
            m_CheckAlarmAfterCalibration = Value
        End Set
    End Property

    Public Property ManualCal() As Integer
        Get
            ManualCal = m_ManualCal
        End Get
        Set(ByVal Value As Integer)
            m_ManualCal = Value
        End Set
    End Property

    Public Property AutoCalPastDue() As Integer
        Get
            AutoCalPastDue = m_AutoCalPastDue
        End Get
        Set(ByVal Value As Integer)
            m_AutoCalPastDue = Value
        End Set
    End Property

    ''' <summary>
    ''' All seven fields are zeroed first, so a failed read leaves 0 instead of values from an
    ''' earlier unit. It returns 0 on success, the nonzero result of MakeCmdStrAndSendCmdStr on a
    ''' communication failure, or -9 on any exception.
    ''' </summary>
    Friend Function CalSettingRead() As Integer
        Try
            '   Clear variables for preventing remaining value when error occured
            m_CalibrationAirTime1 = 0                   '   Calibration Air Time1 (Sec) for zeroing
            m_CalibrationGasTime = 0                    '   Gas flashing time then span the span gain
            m_CalibrationAirTime2 = 0                   '   Calibration Air Time2 (Sec) after zeroing
            m_CheckAlarmAfterCalibration = 0            '   Do Alarm test after calibration
            m_AutoCalPastDue = 0                    '   Do Calibration even the Bump test passed
            m_AutoCalibration = 0                       '   Enable the auto calibration function
            m_ManualCal = 0                             '   Set if allow manual calibration operation

            Dim strCmd As String
            Dim strOpt As String
            Dim strDat As String
            Dim strRet As String
            Dim intNewAddress As Integer
            ' Reading Calibration parameter

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            strCmd = "SK"
            strOpt = "R"
            strDat = ""
            strRet = ""
            intNewAddress = Me.MakeCmdStrAndSendCmdStr(strCmd, strOpt, strDat, Chr(4), strRet)
            If intNewAddress <> 0 Then
                CalSettingRead = intNewAddress
                Exit Function
            End If

            ' Reply fields start at fixed offsets and match the comma layout that CalSettingWrite
            ' sends. For example, a payload "030,060,030,1,0,1,1" starting at offset 10 gives air
            ' times 30 and 30, gas time 60, and flags 1, 0, 1, 1. A short reply or non-numeric
            ' text throws, and the function returns -9. Fields parsed before the throw keep their
            ' new values, and the rest stay 0.
            m_CalibrationAirTime1 = CInt(strRet.Substring(10, 3))               '   Calibration Air Time1 (Sec) for zeroing
            m_CalibrationGasTime = CInt(strRet.Substring(14, 3))                '   Gas flashing time then span the span gain
            m_CalibrationAirTime2 = CInt(strRet.Substring(18, 3))               '   Calibration Air Time2 (Sec) after zeroing
            m_CheckAlarmAfterCalibration = CInt(strRet.Substring(22, 1))        '   Do Alarm test after calibration
            m_AutoCalPastDue = CInt(strRet.Substring(24, 1))                '   Do Calibration even the Bump test passed
            m_AutoCalibration = CInt(strRet.Substring(26, 1))                   '   Enable the auto calibration function
            m_ManualCal = CInt(strRet.Substring(28, 1))                         '   Set if allow manual calibration operation

            CalSettingRead = 0

        Catch exp As Exception
            ' mdlCradleComm.CalSettingRead() Exception Return = -9
            CalSettingRead = -9
            Exit Function
        End Try
    End Function

    '   Purpose     :   Calibration Setting Write function
    '   Variable    :   Integer dat1 - Calibration Air Time1 (Sec) for zeroing
    '                   Integer dat2 - Gas flashing time then span the span gain
    '                   Integer dat3 - Calibration Air Time2 (Sec) after zeroing
    '                   Integer dat4 - Do Alarm test after calibration
    '                   Integer dat5 - Do Calibration even the Bump test passed
    '                   Integer dat6 - Enable the auto calibration function
    '                   Integer dat7 - Set if allow manual calibration operation
    '   Returns     :   Integer     0 - Success
    '                              -9 - Exception error
    '------------------------------------------------------------------------------------------------
    Friend Function CalSettingWrite(ByVal dat1 As Integer, ByVal dat2 As Integer, ByVal dat3 As Integer, _
                                    ByVal dat4 As Integer, ByVal dat5 As Integer, ByVal dat6 As Integer, _
                                    ByVal dat7 As Integer) As Integer
        ' Time values are zero-padded to at least three digits, and flags are sent as plain
        ' digits. For example, (30, 60, 30, 1, 0, 1, 1) is sent as "030,060,030,1,0,1,1". Longer
        ' numbers are not truncated.
        Dim strCmd As String
        Dim strDat As String
        Dim intNewAddress As Integer
        Dim strRet As String
        Dim strTmp As String

        Try
            '   Write Calibration parameter
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            strCmd = "SK"
            strTmp = "W"
            strDat = CStr(dat1).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat2).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat3).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat4)
            strDat = strDat & "," & CStr(dat5)
            strDat = strDat & "," & CStr(dat6)
            strDat = strDat & "," & CStr(dat7)

            strRet = ""
            intNewAddress = MakeCmdStrAndSendCmdStr(strCmd, strTmp, strDat, Chr(4), strRet)
            If intNewAddress <> 0 Then
                Return intNewAddress
            End If
            ' The cached fields change only when the reply holds ASCII ACK (Chr(6)) at offset 10.
            ' Any other reply still returns 0 but leaves the previous values in place.
            If strRet.Substring(10, 1) = Chr(6) Then
                m_CalibrationAirTime1 = dat1            '   Calibration Air Time1 (Sec) for zeroing
                m_CalibrationGasTime = dat2             '   Gas flashing time then span the span gain
                m_CalibrationAirTime2 = dat3            '   Calibration Air Time2 (Sec) after zeroing
                m_CheckAlarmAfterCalibration = dat4     '   Do Alarm test after calibration
                m_AutoCalPastDue = dat5             '   Do Calibration even the Bump test passed
                m_AutoCalibration = dat6                '   Enable the auto calibration function
                m_ManualCal = dat7                      '   Set if allow manual calibration operation
            End If
            Return 0
        Catch exp As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' This default indexed property reads or writes the m_GasTime23 array directly. GasTime23Read
    ''' and GasTime23Write use indices 0 to 3.
    ''' </summary>
    Default Public Property GasTime23(ByVal Index As Integer) As Integer
        Get
            GasTime23 = m_GasTime23(Index)
        End Get
        Set(ByVal Value As Integer)
            m_GasTime23(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' All four slots are preset to -1, so a failed read can be told apart from a real zero time.
    ''' It returns 0 on success, the communication error code, or -9 on an exception.
    ''' </summary>
    Friend Function GasTime23Read() As Integer
        Try
            For i As Integer = 0 To 3                           '   Clear variables for preventing remaining value when error occured
                m_GasTime23(i) = -1
            Next

            Dim strCmd As String
            Dim strOpt As String
            Dim strDat As String
            Dim strRet As String
            Dim intNewAddress As Integer
            ' Reading Calibration parameter

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            strCmd = "T2"
            strOpt = "R"
            strDat = ""
            strRet = ""
            intNewAddress = Me.MakeCmdStrAndSendCmdStr(strCmd, strOpt, strDat, Chr(4), strRet)
            If intNewAddress <> 0 Then
                Return intNewAddress
            End If

            ' The four three-character fields sit at offsets 10, 14, 18 and 22. Trim lets
            ' space-padded fields convert, so " 45" becomes 45.
            m_GasTime23(0) = CInt(Trim(strRet.Substring(10, 3)))    '   Gas flashing time for span gain 2 and 3 if any
            m_GasTime23(1) = CInt(Trim(strRet.Substring(14, 3)))    '   Gas flashing time for span gain 2 and 3 if any
            m_GasTime23(2) = CInt(Trim(strRet.Substring(18, 3)))    '   Gas flashing time for span gain 2 and 3 if any
            m_GasTime23(3) = CInt(Trim(strRet.Substring(22, 3)))    '   Gas flashing time for span gain 2 and 3 if any

            Return 0
        Catch exp As Exception
            ' mdlCradleComm.GasTime23Read() Exception Return = -9
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Every value is zero-padded to at least three digits. For example, (45, 0, 120, 7) is sent as
    ''' "045,000,120,007". The array is updated only on an ACK reply, and 0 is returned either way.
    ''' </summary>
    Friend Function GasTime23Write(ByVal dat1 As Integer, ByVal dat2 As Integer, _
                                    ByVal dat3 As Integer, ByVal dat4 As Integer) As Integer
        Dim strCmd As String
        Dim strDat As String
        Dim intNewAddress As Integer
        Dim strRet As String
        Dim strTmp As String
        Try
            '   Write Calibration parameter
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            strCmd = "T2"
            strTmp = "W"
            strDat = CStr(dat1).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat2).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat3).PadLeft(3, "0"c)
            strDat = strDat & "," & CStr(dat4).PadLeft(3, "0"c)

            strRet = ""
            intNewAddress = MakeCmdStrAndSendCmdStr(strCmd, strTmp, strDat, Chr(4), strRet)
            If intNewAddress <> 0 Then
                Return intNewAddress
            End If
            If strRet.Substring(10, 1) = Chr(6) Then
                m_GasTime23(0) = dat1               '   Gas flashing time for span gain 2 and 3 if any
                m_GasTime23(1) = dat2               '   Gas flashing time for span gain 2 and 3 if any
                m_GasTime23(2) = dat3               '   Gas flashing time for span gain 2 and 3 if any
                m_GasTime23(3) = dat4               '   Gas flashing time for span gain 2 and 3 if any
            End If
            Return 0
        Catch exp As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "BumpTest & Calibration settings"


    ''' <summary>
    ''' The bump test properties only store and return their backing fields. None of them sends a
    ''' command or checks ranges.
    ''' </summary>
    Public Property BumpTestAirTime1() As Integer
        Get
            BumpTestAirTime1 = m_BumpTestAirTime1
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestAirTime1 = Value
        End Set
    End Property
    Public Property BumpTestGasTime() As Integer
        Get
            BumpTestGasTime = m_BumpTestGasTime
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestGasTime = Value
        End Set
    End Property
    Public Property BumpTestAirTime2() As Integer
        Get
            BumpTestAirTime2 = m_BumpTestAirTime2
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestAirTime2 = Value
        End Set
    End Property
    Public Property BumpTestThreshold() As Integer
        Get
            BumpTestThreshold = m_BumpTestThreshold
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestThreshold = Value
        End Set
    End Property
    Public Property BumpTestFail2Cal() As Integer
        Get
            BumpTestFail2Cal = m_BumpTestFail2Cal
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestFail2Cal = Value
        End Set
    End Property
    Public Property CheckAlarmAfterBumpTest() As Integer
        Get
            CheckAlarmAfterBumpTest = m_CheckAlarmAfterBumpTest
        End Get
        Set(ByVal Value As Integer)
            m_CheckAlarmAfterBumpTest = Value
        End Set
    End Property
    Public Property FastBump() As Integer
        Get
            FastBump = m_FastBump
        End Get
        Set(ByVal Value As Integer)
            m_FastBump = Value
        End Set
    End Property

    Public Property AutoBumpPastDue() As Integer
        Get
            AutoBumpPastDue = m_AutoBumpPastDue
        End Get
        Set(ByVal Value As Integer)
            m_AutoBumpPastDue = Value
        End Set
    End Property
    Public Property AutoBump() As Integer
        Get
            AutoBump = m_AutoBump
        End Get
        Set(ByVal Value As Integer)
            m_AutoBump = Value
        End Set
    End Property

#End Region


End Class
