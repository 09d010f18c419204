' Reads a docked device's full parameter set through a long fixed sequence of read calls, each
' followed by the same recovery check. It then writes the PC clock to the device, clears this
' device's rows from three tables and logs it in one transaction, and optionally downloads its
' logs. A failed read only marks the run as erroneous, unless the cradle's connection check also
' fails or answers "NOTUSED"; in that case everything after it is skipped. The reads fill class
' members such as AllGasData, m_InertOnoff and SerialNumber, which later steps inspect. The result
' is 0 on completion or early abandonment, -9 on a database failure or thread abort, and -10 on
' any other exception.
Imports DockingE2.General
Partial Public Class EAGLE2
    Inherits BaseDevice
    Friend Overrides Function getAllParameter() As Integer
        ' iRet holds each read's status and is then overwritten by the connection check. A read's
        ' own error code therefore never leaves the function; only isErr records that something
        ' failed.
        Dim iRet As Integer
        ' isErr becomes True on any failed read or a serial number mismatch. If the run reaches
        ' the database step, it sets the cradle status to failure and logs message 598.
        Dim isErr As Boolean = False
        Dim sTmp As String
        Dim sSQL As String
        Try
            ' The gas name, point, full scale, digit, unit, sensor type, ratio and combination
            ' reads come first. Every read below follows the same shape: on a non-zero status,
            ' mark the error, then ask the cradle whether the device is still connected.
            iRet = GasNameRead()
            If iRet <> 0 Then
                isErr = True
                ' The connection check decides whether to carry on or give up. A non-zero status
                ' from it, or a "NOTUSED" answer, leaves by Exit Try and skips all later reads,
                ' the clock write, the database update and the log download.
                iRet = Cradle.DeviceConnectionConfirmRead()
                ' Exit Try lands after the outer End Try, so the function ends with Integer's
                ' default return of 0 and nothing is written to the log list.
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasPointRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasFullScaleRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasDigitRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasUnitRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasSensorTypeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasRatioRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasCombinationRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' AllGasDataRead fills AllGasData.Read, whose GasName and Unit arrays the loop below
            ' turns into labels, so it has to run before that loop.
            iRet = AllGasDataRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Builds one label per sensor slot, from 0 to SensorCount - 1. A slot with name "O2"
            ' and unit "%" becomes "O2(%)". The loop also runs when AllGasDataRead failed but the
            ' device still answered, in which case it uses whatever AllGasData held.
            For iLoop As Integer = 0 To SensorCount - 1
                ' An empty gas name gives an empty label and the unit is ignored, so unused slots
                ' show nothing.
                If AllGasData.Read.GasName(iLoop) <> "" Then
                    Sensor(iLoop) = AllGasData.Read.GasName(iLoop) & "(" & AllGasData.Read.Unit(iLoop) & ")"
                Else
                    Sensor(iLoop) = ""
                End If
            Next
            ' The following reads each cover one settings group. Their order matters at least
            ' where a later step inspects a field an earlier one filled, as with the inert and
            ' serial number checks further down.
            iRet = RomNumberRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = SUMValueRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = FlowValueThresholdRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If


            ' Like every read here, a failure in the AD or sub-AD value reads only sets isErr. The
            ' sequence stops only when the connection check that follows fails.
            iRet = ADValueRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = SubADValueRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = FlammablePatternRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = AlarmPatternRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CalibrationIntervalRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CalibrationReminderRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CalibrationPeriodCheckMethodRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = IntervalTrendCycleRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = IDVisibleOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LaunchBreakOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = AlarmSilenceOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = ConfirmationBeepRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = DataLogOverwriteOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LCDBacklightTimeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LCDContrastRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = ZeroSuppressRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = ZeroFollowerRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = MEZeroSpanRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = OxyAlarmTypeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = DemandZeroSpanFCDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = MEDispAliveDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CatMeEVRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CatMeH2DARead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = CatMeZeroDARead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LBModeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = ConversionOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = AlrRangeOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If


            ' PasswordOnOffRead and PasswordRead are separate calls. A failure in the first does
            ' not prevent the second while the device stays connected.
            iRet = PasswordOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = PasswordRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = IRAutoRangeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Six long name reads use indexes 0 to 5. An Exit Try inside this or any later loop
            ' leaves both the loop and the whole sequence at once.
            For iLoop As Integer = 0 To 5
                iRet = LongNameRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next

            iRet = CATAlarmRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LoggerPointerRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Five user conversion entries are read, indexes 0 to 4.
            For iLoop As Integer = 0 To 4
                iRet = UserConvRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next

            ' Thirty predefined conversion entries are read, indexes 0 to 29. Next come 35
            ' conversion info entries, indexes 0 to 34, and then the conversion count.
            For iLoop As Integer = 0 To 29
                iRet = PreDefConvRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next
            For iLoop As Integer = 0 To 34
                iRet = ConvInfoRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next
            iRet = ConvCntRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Three passes over the same 17 indexes, 0 to 16, read PID names, then high values,
            ' then low values. If PIDHighRead fails at index 5, the loop still goes on to index 6
            ' as long as the cradle reports the device connected.
            For iLoop As Integer = 0 To 16
                iRet = PIDNameRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next
            For iLoop As Integer = 0 To 16
                iRet = PIDHighRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next
            For iLoop As Integer = 0 To 16
                iRet = PIDLowRead(iLoop)
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next

            iRet = AutoZeroRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            iRet = LanguageRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = BatteryRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = OtherEVRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LogoDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LogaRemainDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = AlarmPointDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = GasNameDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = DateTimeDispRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = UserLogoRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' DateTimeRead runs before DateTimeWrite further down, so the device's own clock is
            ' captured before it is overwritten with the PC time.
            iRet = DateTimeRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' now_time comes from the PC clock here, before the alarm and calibration reads. It is
            ' the timestamp later passed to InsertDeviceLog.
            Dim now_time As Date = Now
            iRet = FirstAlarmRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = SecondAlarmRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = STELAlarmRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = TWAAlarmRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = AutoCALDensityRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = LastCalibrationRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = catOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            iRet = DataLogClearRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' InertOnOffRead has to come before the block below, because m_InertOnoff.Read decides
            ' whether the first and second inert reads run at all.
            iRet = InertOnOffRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Any value other than OFF enables these two reads. When the value is OFF they are
            ' skipped and cannot set isErr.
            If m_InertOnoff.Read <> EnumOnOff.OFF Then
                iRet = Inert1stRead()
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
                iRet = Inert2ndRead()
                If iRet <> 0 Then
                    isErr = True
                    iRet = Cradle.DeviceConnectionConfirmRead()
                    If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            End If
            ' isCATOtherRead and SerialNumberRead are the last parameter reads before the clock
            ' write.
            iRet = isCATOtherRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' SerialNumberRead refreshes SerialNumber.Read for the comparison below.
            iRet = SerialNumberRead()
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' A serial number that differs from the SerialNo this object already holds marks the
            ' run as failed but does not stop it. The database step below still runs under the
            ' same ID.
            If SerialNo <> SerialNumber.Read Then
                isErr = True
            End If

            ' Writes the PC's current time to the device. A failure goes through the same
            ' connection check, and this is the last device call before the database step.
            Dim now_device_date As Date = Now
            iRet = DateTimeWrite(now_device_date)
            If iRet <> 0 Then
                isErr = True
                iRet = Cradle.DeviceConnectionConfirmRead()
                If iRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Declared outside the inner Try so the Finally can disconnect it whether the
            ' transaction commits, rolls back or returns early.
            Dim connAccess As General.OleDbCon = Nothing
            ' The start and end lines around the lock both carry the serial number, so time spent
            ' waiting for the lock shows up per device in the release log.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' String literals with the same text are interned by .NET to one object, so this block
            ' is serialized against any code in the process that locks on the same literal.
            SyncLock "YOUR_DB_PASSWORD"
                Try
                    connAccess = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
                    ' The three deletes, and whatever InsertDeviceLog does through connAccess,
                    ' share this transaction. A failure in any of them rolls back all of them in
                    ' the handler below.
                    connAccess.BeginTrans()

                    Try
                        ' Removes this device's rows from IDS, SETUP and FACTORY, keyed by ID,
                        ' before InsertDeviceLog runs. ID is concatenated directly into each SQL
                        ' string.
                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM IDS"
                        sSQL = sSQL & " WHERE ID = " & ID
                        connAccess.ExecuteSql(sSQL)
                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM SETUP"
                        sSQL = sSQL & " WHERE ID = " & ID
                        connAccess.ExecuteSql(sSQL)
                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM FACTORY"
                        sSQL = sSQL & " WHERE ID = " & ID
                        connAccess.ExecuteSql(sSQL)

                        ' Receives 0, the device ID, the open connection, and now_time, the PC
                        ' time captured before the alarm reads.
                        InsertDeviceLog(0, ID, connAccess, now_time)
                        If isErr = True Then 'isErrで E2標準シーケンスと異なるときにエラー(True:エラー)
                            ' The failure status is set even though the data is still committed
                            ' below. A partly read device is therefore stored and flagged rather
                            ' than discarded.
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            sTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, sTmp)
                        End If

                        ' Message100 with the trimmed serial number is logged on every pass that
                        ' reaches this point, after message 598 when isErr is set.
                        sTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, sTmp)

                        ' The commit comes after the log list messages. If CommitTrans throws, the
                        ' handler below rolls back and reports message 568 after the success
                        ' message has already been shown.
                        connAccess.CommitTrans()

                    Catch ex1 As System.Threading.ThreadAbortException
                    Catch ex2 As Exception
                        ' A ThreadAbortException caught by the empty handler just above is
                        ' rethrown by the .NET Framework runtime at the end of that handler, so it
                        ' reaches the outer handler, which returns -9.
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex2.Message & vbCrLf & ex2.StackTrace)
                        ' Undoes the deletes and anything else done in this transaction, then
                        ' reports message 568. The Finally still disconnects before the -9 return
                        ' completes.
                        connAccess.RollbackTrans()
                        sTmp = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, sTmp)
                        Return -9
                    End Try

                Finally
                    ' connAccess is still Nothing when the OleDbCon constructor itself threw, so
                    ' this check stops Disconnect from being called on nothing.
                    If Not connAccess Is Nothing Then
                        connAccess.Disconnect()
                        connAccess = Nothing
                    End If
                End Try
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

            ' intTmp and datetimeTmp are class members. Logs are downloaded only when intTmp is 1,
            ' and only after the parameters have been stored and the lock released.
            If intTmp = 1 Then
                datetimeTmp = Now

                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & Now)
                ' The status of DownloadLogs lands in iRet but is not checked here, so the
                ' function still returns 0 after the download.
                iRet = DownloadLogs()
                Dim timeNow As DateTime = Now
                ' The elapsed time is logged from the Minutes and Seconds components. A download
                ' of 1 h 2 min 5 s shows as 02:05, because TimeSpan.Minutes excludes whole hours.
                Dim timeDiff As TimeSpan = timeNow.Subtract(datetimeTmp)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & Now)
                g_AppLog.WriteLine(AppLog.EnumLogMode.NORMAL, "Download DM->PC (" & Trim(SerialNo) & ") " & Format(timeDiff.Minutes, "00") & ":" & Format(timeDiff.Seconds, "00"))
            End If

        Catch ex1 As System.Threading.ThreadAbortException
            ' A thread abort during the reads, or one rethrown out of the database block, reports
            ' message 571 filled with String171. It returns -9, the same code as a database
            ' failure.
            sTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, sTmp)
            Return -9
        Catch ex2 As Exception
            ' Any other exception is written with its stack trace to the release log, message000
            ' goes to the log list, and -10 is returned so callers can tell it apart from the
            ' database and abort cases.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex2.Message & vbCrLf & ex2.StackTrace)
            sTmp = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, sTmp)
            Return -10
        End Try
    End Function
End Class
