' Abstract base for a serial-port cradle that holds one instrument (a BaseDevice). Subclasses
' implement the cradle's command set, and the shared routines here act on the docked instrument
' through those commands. ReadCradle reads the cradle's ROM number, sum value and serial number,
' then maps the serial to a display order in the M_CRADLE table; that order becomes Address.
' AutoCheck arms the instrument's auto power-off deadline and lights the cradle LEDs, and
' AutoPowerOff later powers the instrument off once that deadline passes. BatteryCheck compares
' model-specific A/D readings with battery thresholds to mark a battery failure or to start and
' stop charging. In BatteryCheck, AutoCheck and AutoPowerOff a non-zero command result raises
' error -2147220991 with Message573, so their callers must handle it, while ReadCradle catches and
' logs its own exceptions.
Imports DockingE2.General

Public MustInherit Class BaseCradle
    Inherits BaseCommunication

#Region "Enum"
    Public Enum EnumChargeState
        Off
        NoConnection
        Charge
        ChargeOk
        Fail
    End Enum
    ''' <summary>
    ''' CommError and NoError are aliases, so CommError equals DuplicateSerialNo (-1) and NoError
    ''' equals Standby (0). Comparisons cannot tell an alias from its original, and converting such
    ''' a value to text may give either name.
    ''' </summary>
    Public Enum EnumErrString
        DuplicateSerialNo = -1
        Standby
        ' The names frmMain's device list reads these two states under.
        CommError = DuplicateSerialNo
        NoError = Standby
    End Enum

    ''' <summary>
    ''' Implicit values run from STS_NORMAL = 0 to STS_FAILURE = 4, and CradleStatus holds one of
    ''' them.
    ''' </summary>
    Public Enum EnumStatus
        STS_NORMAL = 0
        STS_ERROR
        STS_RESET
        STS_COPY
        STS_FAILURE
    End Enum

    ''' <summary>
    ''' Colours and blink modes run from OFF = 0 to BLINK_RED = 6, and CradleLEDWrite takes one of
    ''' them together with an EnumLEDPosition.
    ''' </summary>
    Public Enum EnumLED
        OFF
        ORANGE
        BLINK_ORANGE
        GREEN
        BLINK_GREEN
        RED
        BLINK_RED
    End Enum

    ''' <summary>
    ''' Positions start at 1, so the values run from POWER = 1 to ALARM = 5; AutoCheck uses only CAL
    ''' and BUMP.
    ''' </summary>
    Public Enum EnumLEDPosition
        POWER = 1
        COPY
        CAL
        BUMP
        ALARM
    End Enum

    ''' <summary>
    ''' Results of the instrument reads here (0 is success) and the err a low battery leaves on the
    ''' instrument (apart from the -4, -5, -6, -9 the jobs set).
    ''' </summary>
    Protected Enum ErrorCode
        SUCCESS = 0
        BATTERY_ERROR = -7
    End Enum

    Protected Shared m_Cnt As Integer = 0

    ' Threading Properties
    Protected m_PollingThread As Threading.Thread

#End Region 'Enum

#Region "Variables"
    ' Instrument Properties
    Protected m_Polling As Boolean

    ''' <summary>
    ''' Display order that ReadCradle takes from M_CRADLE. It is 0 until that lookup succeeds, and
    ''' BatteryCheck and AutoPowerOff put it in their Message573 errors.
    ''' </summary>
    Protected m_Address As Short
    Protected m_DeviceId As String
    ''' <summary>
    ''' Copy of the port name that log and message text use. The constructors that take a port fill
    ''' it, as does the CommPort setter; the parameterless constructor leaves it Nothing.
    ''' </summary>
    Protected m_CommPort As String
    Protected m_Confirm As Boolean

    Protected m_SolenoidCount As Short

    ' Instrument Current Status 
    Protected m_CradleStatus As EnumStatus
    Protected m_CradleErrString As EnumErrString
    Protected m_Model As String
    Protected m_CradleErrorCount As Short

    ''' <summary>
    ''' The docked instrument. Delete_object clears it, whereas BatteryCheck, AutoCheck and
    ''' AutoPowerOff act on the instrument passed to them as a parameter.
    ''' </summary>
    Protected m_Devices As BaseDevice
#End Region 'Variables

#Region "Command Structures"
    ' Cradle Commands and Properties
    Protected m_ElectromagneticValveControl As StructureCommandResponse3
    Protected m_DeviceConnectionConfirm As StructureCommandResponse9
    Protected m_CradleLED As StructureCommandResponse4
    Protected m_BalvePompCradle As StructureCommandResponse4
    Protected m_SerialNumber As StructureCommandResponse9
    Protected m_RomNumber As StructureCommandResponse9
    Protected m_SUMValue As StructureCommandResponse9
    Protected m_ChargeState As StructureCommandResponse37

#End Region 'Command Structures

#Region "Command Variables and Properties"
    ' Instrument Command
    Protected m_InstrumentDisplayData As String

#End Region 'Command Variables and Properties

#Region "Constructor"
    ''' <summary>
    ''' Leaves m_CommPort unset; set CommPort afterwards so that messages can name the port.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the port to the base class and keeps a copy in m_CommPort for AbortPolling's log line
    ''' and Delete_object's message.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_CommPort = pt
    End Sub

    Public Sub New(ByVal pt As String, ByVal BaudRate As Integer, ByVal parity As String)
        MyBase.New(pt, BaudRate, parity)
        m_CommPort = pt
    End Sub
#End Region 'Constructor

#Region "Property"
    Public Property DeviceID() As String
        Get
            Return m_DeviceId
        End Get
        Set(ByVal Value As String)
            m_DeviceId = Value
        End Set
    End Property

    Public Property CommPort() As String
        Get
            Return m_CommPort
        End Get
        Set(ByVal Value As String)
            ' Writes both the local copy and the inherited PortName, so the two names stay in
            ' step.
            m_CommPort = Value
            PortName = Value
        End Set
    End Property

    Public Property Confirm() As Boolean
        Get
            Return m_Confirm
        End Get
        Set(ByVal Value As Boolean)
            m_Confirm = Value
        End Set
    End Property

    Public Property Device() As BaseDevice
        Get
            Return m_Devices
        End Get
        Set(ByVal Value As BaseDevice)
            m_Devices = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside; within this class only ReadCradle sets the backing field.
    ''' </summary>
    Public ReadOnly Property Address() As Short
        Get
            Return m_Address
        End Get
    End Property

    Public ReadOnly Property SolenoidCount() As Short
        Get
            Return m_SolenoidCount
        End Get
    End Property

    Public Property CradleErrorCount() As Short
        Get
            Return m_CradleErrorCount
        End Get
        Set(ByVal Value As Short)
            m_CradleErrorCount = Value
        End Set
    End Property

    Public Property CradleStatus() As EnumStatus
        Get
            Return m_CradleStatus
        End Get
        Set(ByVal Value As EnumStatus)
            m_CradleStatus = Value
        End Set
    End Property

    Public Property CradleErrString() As EnumErrString
        Get
            Return m_CradleErrString
        End Get
        Set(ByVal Value As EnumErrString)
            m_CradleErrString = Value
        End Set
    End Property

    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property

    Public Property EnablePolling() As Boolean
        Get
            Return m_Polling
        End Get
        Set(ByVal Value As Boolean)
            m_Polling = Value
        End Set
    End Property

    Public ReadOnly Property PolingThread() As Threading.Thread
        Get
            Return m_PollingThread
        End Get
    End Property

#Region "Command Structures"
    Public ReadOnly Property ElectromagneticValveControl() As StructureCommandResponse3
        Get
            Return m_ElectromagneticValveControl
        End Get
    End Property
    Public ReadOnly Property DeviceConnectionConfirm() As StructureCommandResponse9
        Get
            Return m_DeviceConnectionConfirm
        End Get
    End Property
    Public ReadOnly Property CradleLED() As StructureCommandResponse4
        Get
            Return m_CradleLED
        End Get
    End Property
    Public ReadOnly Property BalvePompCradle() As StructureCommandResponse4
        Get
            Return m_BalvePompCradle
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As StructureCommandResponse9
        Get
            Return m_SerialNumber
        End Get
    End Property
    Public ReadOnly Property RomNumber() As StructureCommandResponse9
        Get
            Return m_RomNumber
        End Get
    End Property
    Public ReadOnly Property SUMValue() As StructureCommandResponse9
        Get
            Return m_SUMValue
        End Get
    End Property

    Public ReadOnly Property ChargeState() As StructureCommandResponse37
        Get
            Return m_ChargeState
        End Get
    End Property

#End Region 'Command Structures
#End Region 'Property

#Region "Abstract Command Member"
    ''' <summary>
    ''' Each command returns a status that the shared routines compare with ErrorCode.SUCCESS (0),
    ''' and any other value is treated as a failed exchange.
    ''' </summary>
    Public MustOverride Function ElectromagneticValveControlRead() As Integer
    Public MustOverride Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
    Public MustOverride Function DeviceConnectionConfirmRead() As Integer
    Public MustOverride Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
    Public MustOverride Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
    Public MustOverride Function BalvePompCradleRead() As Integer
    Public MustOverride Function BalvePompCradleWrite(ByVal value As Integer) As Integer
    Public MustOverride Function SerialNumberRead() As Integer
    Public MustOverride Function SerialNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function RomNumberRead() As Integer
    Public MustOverride Function SUMValueRead() As Integer
    ''' <summary>
    ''' BatteryCheck reads ChargeState.State, Sec and LastState straight after this call.
    ''' </summary>
    Public MustOverride Function ChargeStateRead() As Integer
    Public MustOverride Function ChargeStart() As Integer
    Public MustOverride Function ChargeStop() As Integer
    Friend MustOverride Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
#End Region 'Abstract Command Member

#Region "Command Member"
    Friend MustOverride Function InstrumentDisplayRead() As Integer
#End Region 'Command Member

#Region "Function"
    Friend Sub AbortPolling()
        ' The catch blocks swallow every exception, including the NullReferenceException thrown
        ' when no polling thread was assigned. The log line is therefore written only when Abort
        ' returns normally.
        Try
            m_PollingThread.Abort()
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & m_CommPort & " Polling Aborted")

        Catch ex As UnauthorizedAccessException

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks the docked instrument's battery from its A/D readings and drives charging. When the
    ''' instrument is not charging, a reading under the threshold for its battery type either marks
    ''' it BatteryFail or switches it to Charge and starts the cradle charging. When it is already
    ''' charging, the cradle's charge state decides whether to stop and return it to Standby. In the
    ''' not-charging case, models not named below are logged-through but keep their status.
    ''' </summary>
    Friend Sub BatteryCheck(ByVal oldDev As BaseDevice)
        Dim strErr As String
        Dim intRtn As Integer
        ' Stays 0 for every model except GX-2009, whose derived value is computed once here and
        ' reused in both threshold tests below.
        Dim intBuff As Integer = 0

        ' The read must succeed first, because every later test uses oldDev.ADValue; a failure
        ' raises Message573 with the cradle address.
        intRtn = oldDev.ADValueRead
        If intRtn <> ErrorCode.SUCCESS Then
            strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
            Err.Raise(-2147220991, vbNullString, strErr)
        End If

        ' Each model logs the channel its threshold test uses, scaled the same way, so the logged
        ' figure can be compared directly with the threshold.
        If oldDev.Model = "EAGLE2" Then
            g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch11=" & oldDev.ADValue.Read.Ch(11))
        ElseIf oldDev.Model = "GX-2012" Then
            g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch5 (*4)=" & oldDev.ADValue.Read.Ch(5) * 4)
        ElseIf oldDev.Model = "GX-2009" Then
            ' When Ch(7) is at least 2000, both channels are scaled and each / result is rounded
            ' to Integer on assignment. For example, Ch(6) = 3300 and Ch(7) = 3300 both scale to
            ' 1023, so intBuff = 2500 * 2046 / 1023 = 5000. Otherwise intBuff is Ch(6) * 2, so
            ' Ch(6) = 1200 gives 2400.
            If oldDev.ADValue.Read.Ch(7) >= 2000 Then   ' for GX09B
                Dim powerVoltage As Integer = oldDev.ADValue.Read.Ch(6) * 1023 / 3300
                Dim batteryVoltage As Integer = oldDev.ADValue.Read.Ch(7) * 1023 / 3300

                If batteryVoltage <> 0 Then
                    intBuff = 2500 * (powerVoltage * 2) / batteryVoltage
                Else
                    intBuff = oldDev.ADValue.Read.Ch(6) * 2
                End If
            Else
                intBuff = oldDev.ADValue.Read.Ch(6) * 2
            End If

            g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D mA = " & intBuff)
        ElseIf oldDev.Model = "CX-2" Then
            g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch2 (*2)=" & oldDev.ADValue.Read.Ch(2) * 2)
        ElseIf oldDev.Model = "GP-03" Or oldDev.Model = "HS-03" Or oldDev.Model = "CO-03" Or oldDev.Model = "OX-03" Then
            g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch2 (*2)=" & oldDev.ADValue.Read.Ch(2) * 2)
        ElseIf oldDev.Model = "GX-3R" Or oldDev.Model = "GX-3R Pro" Then
            ' For the GX-3R models, Battery.Read = 1 selects the alkali threshold on Ch(1) and any
            ' other value selects the Li-ion threshold on Ch(0). The same selector picks the
            ' channel that is logged here and tested below.
            If oldDev.Battery.Read = 1 Then
                g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch1 =" & oldDev.ADValue.Read.Ch(1))
            Else
                g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, oldDev.SerialNo & " A/D ch0 =" & oldDev.ADValue.Read.Ch(0))
            End If
        End If

        ' Threshold tests run only while the instrument is not charging; a charging instrument
        ' goes to the charge-state branch at the end instead.
        If oldDev.Status <> BaseDevice.EnumStatus.Charge Then
            If oldDev.Model = "GX-3R" Or oldDev.Model = "GX-3R Pro" Then
                If oldDev.Battery.Read = 1 Then
                    Dim val_batt As Short = oldDev.BatteryErrorAlkali
                    If Val(oldDev.ADValue.Read.Ch(1)) < val_batt Then
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message112"), Trim(oldDev.SerialNo), "", "")
                        g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(1))
                        ' The alkali path sends no charge command: the instrument is only marked
                        ' BatteryFail with err -7 and the list is redrawn.
                        oldDev.Status = BaseDevice.EnumStatus.BatteryFail
                        oldDev.err = ErrorCode.BATTERY_ERROR

                        g_MainForm.RefreshDeviceList()
                    End If
                Else ' for Li-ion
                    Dim val_batt As Short = oldDev.BatteryErrorLi_ion
                    If Val(oldDev.ADValue.Read.Ch(0)) < val_batt Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(0))
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message113"), Trim(oldDev.SerialNo), "", "")
                        g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)

                        ' Status becomes Charge and the list is refreshed before ChargeStart is
                        ' sent. If ChargeStart then fails and raises, the instrument is already
                        ' shown as charging.
                        oldDev.Status = BaseDevice.EnumStatus.Charge
                        g_MainForm.RefreshDeviceList()

                        intRtn = ChargeStart()
                        If intRtn <> ErrorCode.SUCCESS Then
                            strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                            Err.Raise(-2147220991, vbNullString, strErr)
                        End If

                        ' Resetting intTmp clears the marker set by the EAGLE2 state-1 check, so
                        ' Message115 stays silent for this charge until that marker is set again.
                        oldDev.intTmp = 0 ' charge not need to do much
                    End If
                End If
            Else
                ' For the other models the selector is reversed: Battery.Read = 0 means alkali and
                ' anything else means NiMH. Each term pairs a model with its own channel and
                ' scale; for example, GX-2012 tests Ch(5) * 4, so Ch(5) = 600 compares 2400 with
                ' the threshold. AndAlso stops a model's channel from being read for other models,
                ' while the outer Or evaluates every term.
                If oldDev.Battery.Read = 0 Then
                    Dim val_batt As Short = oldDev.BatteryErrorAlkali
                    If (oldDev.Model = "EAGLE2" AndAlso oldDev.ADValue.Read.Ch(11) < val_batt) Or _
                        (oldDev.Model = "GX-2012" AndAlso oldDev.ADValue.Read.Ch(5) * 4 < val_batt) Or _
                        (oldDev.Model = "CX-2" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "GP-03" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "HS-03" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "CO-03" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "OX-03" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "GX-2009" AndAlso intBuff < val_batt) Then

                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message112"), Trim(oldDev.SerialNo), "", "")
                        g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)

                        If oldDev.Model = "EAGLE2" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(11))
                        ElseIf oldDev.Model = "GX-2012" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(5) * 4)
                        ElseIf oldDev.Model = "GX-2009" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & intBuff)
                        ElseIf oldDev.Model = "CX-2" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(2) * 2)
                        ElseIf oldDev.Model = "GP-03" Or oldDev.Model = "HS-03" Or oldDev.Model = "CO-03" Or oldDev.Model = "OX-03" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(2) * 2)
                        End If

                        oldDev.Status = BaseDevice.EnumStatus.BatteryFail
                        oldDev.err = ErrorCode.BATTERY_ERROR

                        g_MainForm.RefreshDeviceList()
                    End If
                Else
                    ' The NiMH test covers only EAGLE2, GX-2012, CX-2 and GX-2009; the -03 models
                    ' never start a charge from here.
                    Dim val_batt As Short = oldDev.BatteryErrorNiMH
                    If (oldDev.Model = "EAGLE2" AndAlso oldDev.ADValue.Read.Ch(11) < val_batt) Or _
                        (oldDev.Model = "GX-2012" AndAlso oldDev.ADValue.Read.Ch(5) * 4 < val_batt) Or _
                        (oldDev.Model = "CX-2" AndAlso oldDev.ADValue.Read.Ch(2) * 2 < val_batt) Or _
                        (oldDev.Model = "GX-2009" AndAlso intBuff < val_batt) Then

                        If oldDev.Model = "EAGLE2" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(11))
                        ElseIf oldDev.Model = "GX-2012" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & oldDev.ADValue.Read.Ch(5) * 4)
                        ElseIf oldDev.Model = "GX-2009" Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Low Battery " & val_batt & ">" & intBuff)
                        End If

                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message113"), Trim(oldDev.SerialNo), "", "")
                        g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)

                        oldDev.Status = BaseDevice.EnumStatus.Charge
                        g_MainForm.RefreshDeviceList()

                        ' Same order as the Li-ion path: the status is already Charge and the list
                        ' refreshed before charging starts, and a failure raises Message573.
                        intRtn = ChargeStart()
                        If intRtn <> ErrorCode.SUCCESS Then
                            strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                            Err.Raise(-2147220991, vbNullString, strErr)
                        End If

                        oldDev.intTmp = 0 ' charge not need to do much
                    End If
                End If
            End If
        Else
            ' Refreshes m_ChargeState from the cradle; State, Sec and LastState below all come
            ' from this reply.
            intRtn = ChargeStateRead()
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                Err.Raise(-2147220991, vbNullString, strErr)
            End If

            ' An EAGLE2 reporting state 1 logs Message111 and sets intTmp to 1, which later allows
            ' Message115. The method then returns without checking the timer.
            If oldDev.Model = "EAGLE2" AndAlso ChargeState.State = 1 Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message111"), Trim(oldDev.SerialNo), "", "")
                g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)

                oldDev.intTmp = 1
                Exit Sub
            ElseIf ChargeState.State = 0 Or ChargeState.State = 2 Or ChargeState.State = 3 Then
                If ChargeState.Sec = 0 Then
                    intRtn = ChargeStop()
                    If intRtn <> ErrorCode.SUCCESS Then
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                        Err.Raise(-2147220991, vbNullString, strErr)
                    End If

                    strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message114"), Trim(oldDev.SerialNo), "", "")
                    g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)

                    oldDev.Status = BaseDevice.EnumStatus.Standby
                    g_MainForm.RefreshDeviceList()
                ElseIf ChargeState.State = 2 Then
                    If ChargeState.LastState <> 2 Then
                        If oldDev.intTmp = 1 Then
                            strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message115"), Trim(oldDev.SerialNo), "", "")
                            g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares a checked instrument for automatic work. The main form first picks the bump or
    ''' calibration mode, then Download moves back to Standby, the power-off deadline is armed and
    ''' the LEDs of the pending jobs are lit. The mode check runs first, so the status tested below
    ''' is the one it leaves.
    ''' </summary>
    Friend Sub AutoCheck(ByVal oldDev As BaseDevice)
        Dim strErr As String
        Dim intRtn As Integer

        ' automatic select calibration mode
        g_MainForm.CheckBumpAndCalibrationDate(oldDev)

        ' Resetting Download to Standby makes the LED step below treat the instrument as idle.
        If oldDev.Status = BaseDevice.EnumStatus.Download Then
            oldDev.Status = BaseDevice.EnumStatus.Standby
        End If

        ' The deadline is now plus the configured seconds, so a setting of 300 gives five minutes
        ' from this call. AutoPowerOff compares the clock against this value, and with a setting
        ' of 0 the deadline is still armed but ignored there.
        oldDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        oldDev.IsAutoPowerOff = True
        ' Standby lights both CAL and BUMP orange, BumpStandby lights only CAL and
        ' CalibrationStandby lights only BUMP; other statuses leave the LEDs as they are. Failures
        ' here name the cradle serial number instead of the address.
        If oldDev.Status = BaseDevice.EnumStatus.Standby Then
            intRtn = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(-2147220991, vbNullString, strErr)
            End If

            intRtn = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(-2147220991, vbNullString, strErr)
            End If
        ElseIf oldDev.Status = BaseDevice.EnumStatus.BumpStandby Then
            intRtn = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(-2147220991, vbNullString, strErr)
            End If
        ElseIf oldDev.Status = BaseDevice.EnumStatus.CalibrationStandby Then
            intRtn = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                Err.Raise(-2147220991, vbNullString, strErr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Powers the instrument off once its armed deadline has passed and it is idle or has finished
    ''' a bump, alarm check or calibration. IsAutoPowerOff and AutoPowerOffTime must already be set,
    ''' as AutoCheck does; until then this routine only logs that it is waiting. A setting of 0 or
    ''' less turns it off entirely.
    ''' </summary>
    Friend Sub AutoPowerOff(ByVal oldDev As BaseDevice)
        Dim strErr As String
        Dim intRtn As Integer

        If g_Setting.WaitingTimeForAutoPowerOff > 0 Then
            ' Date.Compare returns 0 or less when the deadline is at or before the current time.
            If (oldDev.IsAutoPowerOff = True AndAlso Date.Compare(oldDev.AutoPowerOffTime, Now) <= 0) Then
                ' Only these idle and finished statuses allow power-off. An instrument in any
                ' other status, such as charging or waiting for a job, logs Wait PowerOff and
                ' stays on.
                If oldDev.Status = BaseDevice.EnumStatus.Standby Or _
                oldDev.Status = BaseDevice.EnumStatus.BumpSuccess Or _
                oldDev.Status = BaseDevice.EnumStatus.BumpFail Or _
                oldDev.Status = BaseDevice.EnumStatus.BumpError Or _
                oldDev.Status = BaseDevice.EnumStatus.AlarmCheckSuccess Or _
                oldDev.Status = BaseDevice.EnumStatus.AlarmCheckFail Or _
                oldDev.Status = BaseDevice.EnumStatus.AlarmCheckError Or _
                oldDev.Status = BaseDevice.EnumStatus.CalibrationSuccess Or _
                oldDev.Status = BaseDevice.EnumStatus.CalibrationFail Or _
                oldDev.Status = BaseDevice.EnumStatus.CalibrationError Then

                    ' This line is logged before PowerOffWrite, so it appears even when the
                    ' command fails.
                    g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, "GO PowerOff : " & oldDev.SerialNo)
                    intRtn = oldDev.PowerOffWrite()
                    If intRtn <> ErrorCode.SUCCESS Then
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                        Err.Raise(-2147220991, vbNullString, strErr)
                    Else
                        strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message569"), oldDev.SerialNo, "", "")
                        g_MainForm.WriteLogList(LogType.LOG_ERROR, strErr)
                        ' After a successful power-off the instrument is removed from the cradle
                        ' collection by its ID. Setting oldDev to Nothing clears only this ByVal
                        ' parameter, not the caller's reference.
                        g_Cradles.RemoveDeviceByID(oldDev.ID)
                        oldDev = Nothing
                        g_MainForm.RefreshDeviceList()
                    End If
                Else
                    g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, "Wait PowerOff : " & oldDev.SerialNo)
                End If
            Else
                g_MainForm.WriteLogList(LogType.LOG_COMMUNICATION, "until PowerOff : " & oldDev.SerialNo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Device must be set on entry, because its Model is read first. The model is captured before
    ''' Device is cleared because CheckDeviceWin needs it, and Message069 then names the serial and
    ''' the port.
    ''' </summary>
    Friend Sub Delete_object(ByVal oldSerialNo As String)
        Dim strDvcModel As String = Me.Device.Model
        Me.Device = Nothing
        g_MainForm.CheckDeviceWin(oldSerialNo, strDvcModel)

        Dim strTmp As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message069"), Trim(oldSerialNo), Me.m_CommPort, "")
        g_MainForm.WriteLogList(LogType.LOG_ERROR, strTmp)
    End Sub

    ''' <summary>
    ''' アドレスの読込を行います。
    ''' </summary>
    Friend Function ReadCradle() As Integer
        ' Reads the cradle's ROM number, sum value and serial number, then resolves its display
        ' order. The returned status is that of SerialNumberRead, the last command; the earlier
        ' two reads and the database step do not change it. Exceptions are logged and not
        ' rethrown, so on failure Address keeps its previous value.
        Dim strErr As String = ""
        Dim intRtn As Integer

        Try
            intRtn = Me.RomNumberRead()
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Address, "", "")
            End If

            intRtn = Me.SUMValueRead()
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Address, "", "")
            End If

            intRtn = Me.SerialNumberRead()
            If intRtn <> ErrorCode.SUCCESS Then
                strErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Address, "", "")
            End If

            Dim db As OleDbCon = Nothing
            Dim SqlStr As String = ""
            Dim objAdr As Object
            Try
                db = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)
                ' CRADLE_SNO  -->  DISPLAY_ORDER 
                SqlStr = "SELECT"
                SqlStr &= " DISPLAY_ORDER"
                SqlStr &= " FROM M_CRADLE"
                SqlStr &= " WHERE"
                SqlStr &= " CRADLE_SNO = " & db.Val2SqlStr(Me.m_SerialNumber.Read)
                objAdr = db.SelectSqlScalar(SqlStr)
                ' A serial already in M_CRADLE keeps its stored display order, so the same cradle
                ' gets the same Address each time it is read.
                If (objAdr IsNot DBNull.Value And objAdr <> Nothing) Then
                    m_Address = objAdr
                Else
                    ' An unknown serial gets the order after the current maximum, with an empty
                    ' table counting as 0. With orders 1, 2 and 3 stored the new cradle gets 4,
                    ' and an empty table gives 1. m_Address is set before the insert runs.
                    SqlStr = "SELECT"
                    SqlStr &= " MAX(DISPLAY_ORDER)"
                    SqlStr &= " FROM M_CRADLE"
                    objAdr = db.SelectSqlScalar(SqlStr)
                    If (objAdr Is DBNull.Value) Then
                        objAdr = 0
                    End If

                    SqlStr = "INSERT INTO M_CRADLE ("
                    SqlStr &= " DISPLAY_ORDER,"
                    SqlStr &= " CRADLE_SNO"
                    SqlStr &= " )"
                    SqlStr &= " VALUES ("
                    ' CShort throws past 32767, and the outer handler logs that exception.
                    SqlStr &= db.Val2SqlStr(CShort(objAdr) + 1) & ","
                    SqlStr &= db.Val2SqlStr(Me.m_SerialNumber.Read)
                    SqlStr &= " );"
                    m_Address = CShort(objAdr) + 1
                    db.ExecuteSql(SqlStr)
                End If
            Finally
                ' The connection is closed whether the lookup succeeded or threw.
                If db IsNot Nothing Then
                    db.Disconnect()
                End If
            End Try
        Catch ex1 As UnauthorizedAccessException
            ' UnauthorizedAccessException is logged only at DEBUG level, while every other
            ' exception is logged at RELEASE level with its stack trace.
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        ' Returns 0 if an exception occurred before any command returned.
        Return intRtn
    End Function
#End Region 'Function

End Class 'BaseCradle
