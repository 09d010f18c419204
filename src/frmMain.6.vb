Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
    Inherits Form

#Region "Calibration"
    ''' <summary>
    ''' 校正実施
    ''' </summary>
    Private Function ExecuteCalibration(ByRef calDatePc As Date) As Integer

        ' Returns 0 when no device is waiting for calibration or when the run ends, including runs
        ' whose failure the inner handler absorbed. Returns -2 when getSolenoid reports DO_ERROR
        ' and -1 when an error reaches the outermost handler. calDatePc comes back holding the
        ' start time, which keys every log and history record written for this run.
        Dim dev As BaseDevice
        Dim retc As Integer
        ' Set when an EAGLE2 unit has its CAT switched off for a gas row, so the cleanup code
        ' knows to call CatOnOff(True, ...) again.
        Dim isEagle2AutoProcess As Boolean = False
        ' Set once a solenoid valve has been opened successfully for a gas row; the abort and
        ' error handlers purge with air only when this is True.
        Dim isCatOnFromAutoProcess As Boolean = False
        ' True once at least one device has finished a gas row with no error. It decides whether
        ' getCalResult runs, feeds AirTime, and decides whether a later logging failure aborts the
        ' run or only ends the row loop.
        Dim isCalOK As Boolean = False
        ' Stays 0 throughout this method; it is passed to lelvol and AirTime as is.
        Dim solenoidNo As Integer = 0
        Dim airOpenTime As Integer
        Dim purgeTime As Integer
        Dim connect As OleDbCon = Nothing
        Dim myCradle As BaseCradle
        ' Passed to ChangeGASPause. When it is True, the inner error handler skips error logging
        ' and the final air purge.
        Dim Flag_AirPumpStop As Boolean = False
        Dim Message As String
        ' Counts the GX-2012 devices whose EEPROM write still waits for confirmation by
        ' EEPROM_Check; each wait loop below runs until it reaches 0.
        Dim countEagleCradle As Integer

        ' The timestamp is taken first so that the early returns, the step logs and the history
        ' rows all share one key.
        calDatePc = Now

        Try
            'それぞれのデバイスのONOFF切り替え
            For index As Integer = 0 To g_Cradles.Count - 1
                dev = g_Cradles(index).Device
                If dev Is Nothing = False Then
                    ' -1 in intTmp2 means "no flammable pattern saved". Every later restore of the
                    ' pattern tests for it, so devices that never join the run are left alone.
                    dev.intTmp2 = -1
                    dev.err = 0
                    dev.Did = False

                    'On or off
                    If dev.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        ' Only devices in CalibrationStandby join this run. All others get
                        ' IsSelected = False, which keeps them out of the history step in the
                        ' Finally block.
                        dev.Status = BaseDevice.EnumStatus.Calibration
                        'ポーリング停止
                        dev.Cradle.EnablePolling = False
                        ' Polling of this cradle is switched off before the first calibration
                        ' command is sent. On the normal path this method never switches it back
                        ' on; only the DO_ERROR exit, the no-row exit and the outermost error
                        ' handler re-enable it.
                        Thread.Sleep(500)
                        dev.LastStatus = dev.Status
                        dev.BumpToCal = False
                        dev.BumpIsFail = False
                        ' The device's current flammable pattern is saved in intTmp2 next, so the
                        ' same value can be written back after the gas rows.
                        dev.CalibrationIsFail = False

                        'Flammable
                        dev.intTmp2 = dev.FlammablePattern.Data1

                        'Turn on the CAL_Mode ORANGE/ YELLOW LED(Calibration)
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                        'ガスアラーム LED OFF
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)

                        ' SDM-3R cradles additionally get their ALARM-position LED turned off,
                        ' while the CAL LED blinks orange for the whole run.
                        If dev.Cradle.Model = "SDM-3R" Then
                            'OFF SDM-3R STANDBY LED
                            retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.ALARM)
                        End If

                        'チェックされている and 校正を実施する場合
                        dev.IsSelected = True

                        ' GX-3R and GX-3R Pro units also clear N2CalResult to -1 and reset their
                        ' SDM calibration data before any gas flows.
                        If dev.Model = "GX-3R" OrElse dev.Model = "GX-3R Pro" Then
                            Dim gx3r As GX3R = dev
                            gx3r.N2CalResult = -1
                            gx3r.initSDMDataCal()
                            gx3r.debugCommanIn("校正開始")
                        End If

                    Else
                        dev.IsSelected = False
                    End If
                End If
            Next

            ' The device list is redrawn so the new Calibration states show before the slower
            ' hardware steps begin.
            RefreshDeviceListStatus()
            m_EnableAutoProcess = True

            ' strSerialNo collects the serial numbers of the calibrating devices, comma-separated
            ' (two devices give "S1,S2"). The list serves both as the "anything to do" test and as
            ' the input to getSolenoid.
            Dim strSerialNo As String = ""
            Dim sep As String = ""
            'check how many device is turn on
            For Each cradle As BaseCradle In g_Cradles
                dev = cradle.Device
                If dev Is Nothing = False Then
                    If dev.Status = BaseDevice.EnumStatus.Calibration Then
                        strSerialNo &= sep & dev.SerialNo
                        sep = ","
                    End If
                End If
            Next

            '校正対象がない
            If strSerialNo = "" Then
                ' Nothing to calibrate: return before any database connection is opened or any
                ' valve is touched.
                Return 0
            End If

            'ログ登録
            Message = g_ClsAppMessage.GetMessage("Message062")
            WriteLogList(1, Message)


            'ソレノイドとガスのVIEW
            Dim currentOrDatarow As DataRow = Nothing
            Dim oldrordata As DataRow = Nothing

            ' ''ソレノイドが選択されないときの処理
            retc = getSolenoid(strSerialNo, dtbSolenoidAndGas, False)
            ' ''エラー処理
            If retc < 0 Then
                ' getSolenoid checks the solenoid and gas selection for these serials and fills
                ' dtbSolenoidAndGas; a negative result is an error code.
                Select Case retc
                    ' DO_ERROR undoes the setup. Every device that was just moved into Calibration
                    ' goes back to Standby with polling resumed and a steady orange CAL LED, and
                    ' the method returns -2 without opening the database.
                    Case EnumSolenoid.DO_ERROR
                        ''selected voltage is zero
                        ''turn off the device
                        ''do cal signal 切替
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                If dev.Status = BaseDevice.EnumStatus.Calibration Then
                                    dev.Status = BaseDevice.EnumStatus.Standby
                                    dev.Cradle.EnablePolling = True
                                    'Turn off the CAL_Mode ORANGE/ YELLOW LED(Calibration)
                                    retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                End If
                            End If
                        Next

                        ''アラートメッセージ
                        Message = g_ClsAppMessage.GetMessage("Message048")
                        WriteLogList(1, Message)

                        Return -2

                    ' NO_GAS is only logged; the run continues with whatever rows getSolenoid
                    ' produced.
                    Case EnumSolenoid.NO_GAS
                        ''ソレノイドは選択されていないが、GAS入力をしてる場合
                        Message = g_ClsAppMessage.GetMessage("Message049")
                        ''アラートメッセージ
                        WriteLogList(1, Message)
                End Select
            End If

            'ソレノイドなしのCALレスをチェック
            For Each cradle As BaseCradle In g_Cradles
                ' Drops devices that use none of the gas rows, so later loops only see devices
                ' that will really receive gas.
                dev = cradle.Device
                If dev Is Nothing = False Then
                    'Cheak it have solenoid or no
                    Dim flag_NoSolenoid As Boolean = False
                    ' The flag is True when the device's entry for any row contains "1". For
                    ' example, entries "0","1","0" for three rows set it, so the device stays in
                    ' Calibration.
                    For i As Integer = 0 To dtbSolenoidAndGas.Rows.Count - 1
                        ' dev(i) is the device's default indexed value for row i; throughout this
                        ' method a "1" in it means the device takes gas from that row.
                        If InStr(dev(i), "1") > 0 Then flag_NoSolenoid = True
                    Next

                    'Set the cal request is no
                    If dev.Status = BaseDevice.EnumStatus.Calibration And flag_NoSolenoid = False Then
                        ' A calibrating device with no row at all is returned to Standby with
                        ' polling on, and Message579 names it by serial number.
                        dev.Status = BaseDevice.EnumStatus.Standby
                        dev.Cradle.EnablePolling = True
                        'Turn off the CAL_Mode ORANGE/ YELLOW LED(Calibration)
                        retc = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)

                        'アラートメッセージ
                        Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message579"), Trim(dev.SerialNo), "", "")
                        WriteLogList(1, Message)
                    End If
                End If
            Next

            'ステータス更新
            RefreshDeviceListStatus()

            ' These are the valve-open times for the air calibration and for the final purge; the
            ' purge time reaches AirTime after the row loop.
            airOpenTime = g_Setting.ValveOpenTimeAirCalibration
            purgeTime = g_Setting.ValveOpenTimePurgeCalibration

            Dim OldRowDataId As String = ""
            Dim Solenoid As Integer = 0

            Try 'connect to database
                ' This single connection serves every setProcErrorLog call, getCalResult and the
                ' history inserts; the Finally block below closes it on every path through the
                ' inner Try.
                connect = New OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)

                Try 'constraint TransmissionPermission
                    'Enable the CAT(Eagle)
                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        If dev Is Nothing = False Then
                            'Eagleの場合はcat on
                            If dev.Model = "EAGLE2" Then
                                ' EnableCat(True, ...) is sent to every docked EAGLE2, whether or
                                ' not it is calibrating in this run.
                                EnableCat(True, dev, 1)
                            End If
                            ' The value read into GasCombination.Sensor(0) is copied to keep
                            ' before the pump is started.
                            If dev.Status = BaseDevice.EnumStatus.Calibration Then

                                '#10684 アラームリセットは全てのセンサに対して行うためここでは行わない
                                dev.GasCombination.keep.Sensor(0) = dev.GasCombination.Read.Sensor(0)

                                'Flammable ZeroはGX-2012で行う
                                If g_SHisDryGasZero = EnumSensivity.Low Then
                                    ' When dry-gas zero sensitivity is Low, only a GX-2012 whose
                                    ' flammable sensor type reads NO_SENSOR while its flammable
                                    ' gas combination is above 0 reaches the pump-on step below;
                                    ' every other device skips to the next cradle. When the
                                    ' setting is not Low, every calibrating device has its pump
                                    ' switched on.
                                    If g_SHisDryGasZero = EnumSensivity.Low AndAlso dev.Model = "GX-2012" Then
                                        If dev.SensorType.Read.Type(EnumSensor.Flammable) = EnumSubstance.NO_SENSOR Then
                                            If dev.GasCombination.Read.Sensor(EnumSensor.Flammable) > 0 Then
                                            Else
                                                Continue For
                                            End If
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        Continue For
                                    End If
                                End If

                                'Exha OFF
                                retc = dev.BalvePompWrite([ON])
                                ' A pump failure is logged and stored in dev.err, but the loop
                                ' goes on to the next cradle; the error surfaces when results are
                                ' written.
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                End If
                            End If
                        End If
                    Next

                    ' With dry-gas zero enabled, ppmOn is called with 1 as its second argument
                    ' here. The zero-gas step inside the row loop and the final cleanup call it
                    ' with 0.
                    If Not g_SHisDryGasZero = EnumSensivity.Disable Then
                        retc = ppmOn(EnumSensivity.Low, 1, g_SHisDryGasZero)
                        If retc <> 0 Then
                            ''アラートメッセージ
                            Message = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(1, Message)
                        End If
                    End If


                    'For each cradle isn't in error delete all row which cradle that status is error
                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, 0)
                    ' A nonzero setProcErrorLog result is turned into the vbObjectError + 513
                    ' error. The inner Catch below then marks the remaining devices as failed,
                    ' purges and restores them.
                    If retc <> 0 Then Err.Raise(vbObjectError + 513)

                    'AirCalの実行
                    retc = AirCal(EnumAirCal.Begin, airOpenTime, g_SHisDryGasZero, calDatePc)


                    ' AirCal's own return value is overwritten here, so after the air zero only
                    ' the logging result can stop the run.
                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, 0)
                    If retc <> 0 Then Err.Raise(vbObjectError + 513)


                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        If dev Is Nothing = False Then
                            ' After the air zero, devices that do not use the first gas row have
                            ' their pump stopped. Devices that do use it keep pumping straight
                            ' into that row.
                            If dev.Status = BaseDevice.EnumStatus.Calibration _
                                AndAlso InStr(dev(0), "1") = 0 Then
                                retc = dev.BalvePompWrite(False)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                End If
                            End If
                        End If
                    Next

                    'Flammables Zeroを処理
                    ''''---turn on SP51 to send zero gas to sensors
                    If Not g_SHisDryGasSpan = EnumSensivity.Disable Then
                        SHwet_dry(EnumSensivity.Low, g_SHisDryGasSpan)
                        If retc <> 0 Then
                            'アラートメッセージ
                            Message = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(1, Message)
                        End If
                    End If

                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, 0)
                    If retc <> 0 Then Err.Raise(vbObjectError + 513)

                    ''''---: begin run test with no value
                    'ガス入れ替え時間Zero
                    Dim gasChangeTime As Integer = 0
                    'ループ初回
                    Dim firstRounds As Boolean = True
                    'オートプロセス中ソレノイド番号=1
                    Dim autoSolenoidNo As Short = 1
                    ' These flags record whether an earlier row has already used solenoid 3 or 4;
                    ' a second row on the same solenoid triggers ChangeGASPause.
                    Dim flag_SoleNo_3 As Boolean = False
                    Dim flag_SoleNo_4 As Boolean = False

                    ' autoSolenoidNo is the 1-based position of the row, so dev(autoSolenoidNo -
                    ' 1) is this row's entry and dev(autoSolenoidNo - 2) the previous row's. On
                    ' the third row, for example, dev(2) is current and dev(1) previous. Rows
                    ' whose Application is 0 are skipped but still advance the counter.
                    For Each currentOrDatarow In dtbSolenoidAndGas.Rows

                        '2012/8/22 ガスのないときはスキップする
                        If currentOrDatarow("Application") > 0 Then

                            '２回目からCalibration(CaliVARIABLE)をONで 校正を行う
                            ''''---calibration and change gas

                            If firstRounds = False Then
                                ' From the second processed row onward, the devices are first
                                ' switched over from the previous gas before the new one is
                                ' opened.
                                countEagleCradle = 0
                                For Each cradle As BaseCradle In g_Cradles
                                    dev = cradle.Device
                                    If dev Is Nothing = False Then
                                        Try
                                            dev.booleanTmp2 = False

                                            ' Devices that used the previous row: a GX-2012 with a
                                            ' saved pattern gets it written back (5 when
                                            ' FlammableNew, otherwise intTmp2). When not
                                            ' FlammableNew it also gets an EEPROM write and is
                                            ' flagged for confirmation. Devices that did not use
                                            ' the previous row but use this one have their pump
                                            ' switched on instead.
                                            If dev.Status = BaseDevice.EnumStatus.Calibration _
                                                AndAlso InStr(dev(autoSolenoidNo - 2), "1") <> 0 Then
                                                If dev.Model = "GX-2012" AndAlso dev.intTmp2 <> -1 Then
                                                    Dim Test5 As Integer
                                                    If dev.FlammableNew = True Then
                                                        Test5 = 5
                                                    Else
                                                        Test5 = dev.intTmp2
                                                    End If
                                                    retc = dev.FlammablePatternWrite(Test5, 0)
                                                    If retc <> 0 Then
                                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(1, Message)
                                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                                        Err.Raise(vbObjectError + 513, , Message)
                                                    End If
                                                    If dev.FlammableNew = False Then
                                                        retc = dev.EEPROMWrite()
                                                        If retc <> 0 Then
                                                            Message = g_ClsAppMessage.GetMessage("Message061")
                                                            WriteLogList(1, Message)
                                                            dev.err = EnumErrCode.BAVLE_ON_ERR
                                                            Err.Raise(vbObjectError + 513, , Message)
                                                        End If
                                                        dev.booleanTmp2 = True
                                                        countEagleCradle += 1
                                                    End If
                                                End If
                                            Else
                                                If dev.Status = BaseDevice.EnumStatus.Calibration _
                                                    AndAlso InStr(dev(autoSolenoidNo - 1), "1") <> 0 Then
                                                    retc = dev.BalvePompWrite([ON])
                                                    If retc <> 0 Then
                                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(1, Message)
                                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                                        Err.Raise(vbObjectError + 513, , Message)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' VB sets Err.Number on entry to the Catch. The +513
                                            ' code means the failure was already logged. Any other
                                            ' exception is recorded on this device alone, so the
                                            ' loop continues with the next cradle.
                                            If Err.Number <> vbObjectError + 513 Then
                                                dev.err = EnumErrCode.UNHANDLE_EXP
                                                dev.ErrDescription = "4517:ExecuteCalibration() " & ex.Message
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                            End If
                                        End Try
                                    End If
                                Next

                                ' Polls EEPROM_Check for every flagged GX-2012 until each has
                                ' confirmed. A confirmation or any exception lowers the count, so
                                ' with two flagged devices the loop ends after two such events.
                                ' Unflagged devices add a 100 ms sleep per pass, which paces the
                                ' polling.
                                While countEagleCradle > 0
                                    For Each cradle As BaseCradle In g_Cradles
                                        dev = cradle.Device
                                        If dev Is Nothing = False Then
                                            Try
                                                If dev.Model = "GX-2012" AndAlso dev.intTmp2 <> -1 AndAlso dev.booleanTmp2 = True Then
                                                    If EEPROM_Check(dev, True) Then
                                                        dev.booleanTmp2 = False
                                                        countEagleCradle -= 1
                                                    End If
                                                Else
                                                    Thread.Sleep(100)
                                                End If
                                            Catch ex As System.Threading.ThreadAbortException
                                                countEagleCradle -= 1
                                            Catch ex As Exception
                                                If Err.Number <> vbObjectError + 513 Then
                                                    dev.err = EnumErrCode.UNHANDLE_EXP
                                                    dev.ErrDescription = "5187:ExecuteCalibration() " & ex.Message
                                                End If
                                                countEagleCradle -= 1

                                            End Try
                                        End If
                                    Next
                                End While



                                ' With dry-gas zero enabled, a row on solenoid 2 first gets a
                                ' zero-gas step: ppmOn with 0, a second air calibration with
                                ' sensitivity Disable, and a step log under this row's number.
                                If g_SHisDryGasZero <> EnumSensivity.Disable And currentOrDatarow!SolenoidNo = 2 Then
                                    'GXｰ2012 Zero ガスON
                                    retc = ppmOn(EnumSensivity.Low, 0, g_SHisDryGasZero)
                                    If retc <> 0 Then
                                        'アラートメッセージ
                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, Message)
                                    End If

                                    retc = AirCal(EnumAirCal.Begin, airOpenTime, EnumSensivity.Disable, calDatePc)

                                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, autoSolenoidNo)
                                    If retc <> 0 Then Err.Raise(vbObjectError + 513)

                                End If


                                ' Devices that used the previous row but not this one get their
                                ' valve closed by writing 0, and the solenoid 1 indicator turns
                                ' green.
                                For Each cradle As BaseCradle In g_Cradles
                                    dev = cradle.Device
                                    If dev Is Nothing = False Then
                                        Try
                                            If dev.Status = BaseDevice.EnumStatus.Calibration _
                                                AndAlso InStr(dev(autoSolenoidNo - 2), "1") <> 0 Then
                                                If InStr(dev(autoSolenoidNo - 1), "1") = 0 Then
                                                    retc = dev.Cradle.ElectromagneticValveControlWrite(0)
                                                    If retc <> 0 Then
                                                        'アラートメッセージ
                                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(1, Message)
                                                        Err.Raise(vbObjectError + 513, , Message)
                                                    End If
                                                    SolenoidSignal("sigSolenoid1", Signal.EnumSignal.GREEN)
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next

                            End If


                            ' Only outside automatic processing, and only when solenoid 3 or 4 has
                            ' already served an earlier row, does ChangeGASPause run before this
                            ' row; the first use of each solenoid goes straight on.
                            If g_InAutoProcess = False Then
                                If (flag_SoleNo_3 And currentOrDatarow!SolenoidNo = 3) OrElse
                                    (flag_SoleNo_4 And currentOrDatarow!SolenoidNo = 4) Then
                                    ChangeGASPause(currentOrDatarow, autoSolenoidNo, Flag_AirPumpStop)
                                End If
                            End If

                            'Solenoidがon
                            Solenoid = CInt(currentOrDatarow!SolenoidNo)

                            For Each cradle As BaseCradle In g_Cradles
                                dev = cradle.Device
                                If dev Is Nothing = False Then

                                    Try
                                        If dev.Status = BaseDevice.EnumStatus.Calibration Then
                                            ' Only devices that use this row get gas. An EAGLE2
                                            ' has its CAT switched off for this row, and a GX-2012
                                            ' gets lelvol for this row before its pump starts.
                                            If Not InStr(dev(autoSolenoidNo - 1), "1") = 0 Then
                                                'ガスを出してる時はここを通る
                                                If dev.Model = "EAGLE2" Then
                                                    CatOnOff(False, dev, autoSolenoidNo)
                                                    isEagle2AutoProcess = True
                                                ElseIf dev.Model = "GX-2012" Then
                                                    retc = lelvol(dev, autoSolenoidNo, solenoidNo)
                                                    If retc <> 0 Then
                                                        'アラートメッセージ
                                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(1, Message)
                                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                                        Err.Raise(vbObjectError + 513, , Message)
                                                    End If
                                                End If

                                                ' The pump is switched on before the solenoid opens,
                                                ' so the device is already drawing when gas arrives.
                                                retc = dev.BalvePompWrite([ON])
                                                If retc <> 0 Then
                                                    'アラートメッセージ
                                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(1, Message)
                                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                                    Err.Raise(vbObjectError + 513, , Message)
                                                End If

                                                'Solenoidソースを選択
                                                '' オートプロセス中でソレノイド番号を代入
                                                OldRowDataId = Solenoid - 1
                                                'Solenoid on
                                                retc = dev.Cradle.ElectromagneticValveControlWrite(OldRowDataId)
                                                ' The valve index is SolenoidNo - 1, carried through
                                                ' the String OldRowDataId (solenoid 3 writes "2",
                                                ' converted back to 2). Success sets
                                                ' isCatOnFromAutoProcess, which tells the error
                                                ' handlers that a purge is needed.
                                                If retc <> 0 Then
                                                    'アラートメッセージ
                                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(1, Message)
                                                    Err.Raise(vbObjectError + 513, , Message)
                                                Else
                                                    isCatOnFromAutoProcess = True
                                                End If
                                            End If

                                        End If

                                    Catch ex As Exception
                                        ' A failure here marks only this device; the rest still
                                        ' get their valve opened and the row goes on to warm-up
                                        ' and doCal.
                                        If Err.Number <> vbObjectError + 513 Then
                                            dev.err = EnumErrCode.UNHANDLE_EXP
                                            dev.ErrDescription = "4580:ExecuteCalibration() " & ex.Message
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                        End If
                                    End Try
                                End If
                            Next


                            'ウォームアップ待機
                            WarmUpWait(autoSolenoidNo, BaseDevice.EnumStatus.Calibration)
                            'ウォームアップ残り時間をゼロクリア
                            RemainAirRefresh(autoSolenoidNo, BaseDevice.EnumStatus.Calibration)

                            ' After WarmUpWait and RemainAirRefresh, the indicators for solenoids
                            ' 2 to 4 are made exclusive: solenoid 3 turns 2 and 4 OFF and 3 GREEN.
                            ' Only solenoid 3 stores its cylinder name in g_Setting.LastGas.
                            If Solenoid = 2 Then
                                SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
                                SolenoidSignal("sigSolenoid4", Signal.EnumSignal.OFF)

                            ElseIf Solenoid = 3 Then
                                SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
                                SolenoidSignal("sigSolenoid4", Signal.EnumSignal.OFF)
                                g_Setting.LastGas = currentOrDatarow!CylinderName
                            ElseIf Solenoid = 4 Then
                                SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
                                SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
                            End If
                            SolenoidSignal("sigSolenoid" & Solenoid, Signal.EnumSignal.GREEN)
                            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), currentOrDatarow!CylinderName, "", "")
                            WriteLogList(1, Message)

                            ' Cradle error counters are cleared so that doCal starts counting
                            ' afresh for this gas.
                            For Each cradle As BaseCradle In g_Cradles
                                cradle.CradleErrorCount = 0
                            Next


                            ' 校正実施、途中Logに書き込む。
                            doCal(autoSolenoidNo, currentOrDatarow, connect, 0)

                            ' doCal has run the calibration for this row and written intermediate
                            ' logs. Clearing firstRounds makes the next processed row perform the
                            ' change-over block above.
                            firstRounds = False

                            'Log登録------------------------------------------------
                            retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, autoSolenoidNo)

                            For Each cradle As BaseCradle In g_Cradles
                                dev = cradle.Device
                                If dev Is Nothing = False Then
                                    ' After setProcErrorLog records this row, each device that
                                    ' used it and has no error is set to CalibrationSuccess or
                                    ' CalibrationFail from CalibrationIsFail. The device is also
                                    ' marked Did, and isCalOK becomes True.
                                    If dev.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(dev(autoSolenoidNo - 1), "1") <> 0 Then

                                        If dev.err = EnumErrCode.NO_ERR Then

                                            If dev.CalibrationIsFail = False Then
                                                dev.LastStatus = BaseDevice.EnumStatus.CalibrationSuccess
                                            Else
                                                dev.LastStatus = BaseDevice.EnumStatus.CalibrationFail
                                            End If

                                            isCalOK = True
                                            dev.Did = True
                                        Else
                                            ' The message box blocks this code until it is
                                            ' dismissed; the device keeps its error and is not
                                            ' marked Did.
                                            MsgBox("dev.err<> 0")
                                        End If
                                    End If
                                End If
                            Next

                            ' retc here is the setProcErrorLog result for this row. If it failed
                            ' and no device has succeeded yet, the run aborts into the inner
                            ' Catch; otherwise the remaining rows are skipped and the purge and
                            ' cleanup still run.
                            If retc <> 0 Then
                                If isCalOK = False Then
                                    Err.Raise(vbObjectError + 513)
                                Else
                                    Exit For
                                End If
                            End If
                        End If

                        ' オートプロセス中ソレノイド番号に１加算
                        If Solenoid = 3 Then
                            ' Solenoid still holds the last processed row's number, so a skipped
                            ' row sets the same flag again.
                            flag_SoleNo_3 = True
                        ElseIf Solenoid = 4 Then
                            flag_SoleNo_4 = True
                        End If

                        oldrordata = currentOrDatarow
                        autoSolenoidNo += 1
                    Next

                    ' Final air purge after the last row; AirTime chooses the duration from
                    ' isCalOK, purgeTime and solenoidNo, and a failure aborts into the inner
                    ' Catch.
                    retc = AirCal(EnumAirCal.Start, AirTime(isCalOK, purgeTime, solenoidNo), EnumSensivity.Disable, calDatePc)
                    If retc <> 0 Then Err.Raise(vbObjectError + 513)


                    countEagleCradle = 0

                    '''NEXTSOLENOID:
                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        If dev Is Nothing = False Then
                            Try
                                dev.booleanTmp2 = False

                                TryCast(dev, GX3R)?.debugCommanIn("停止依頼")
                                ' Handshake with the device's flash-memory read thread. Both flags
                                ' are raised, and the loop waits in 1 s steps while both stay True
                                ' and the thread is alive; with no thread, or a finished one, it
                                ' exits at once. DoEvents keeps the window responsive during the
                                ' wait.
                                dev.WaitSendControl = True   '依頼したら待機↓＊＊＊＊
                                dev.WaitSendStatus = True
                                While dev.WaitSendControl And dev.WaitSendStatus  '依頼したら待機↑＊＊
                                    If Not (dev.threadFlashMemoryPartRead IsNot Nothing AndAlso dev.threadFlashMemoryPartRead.IsAlive) Then Exit While
                                    Thread.Sleep(1000)
                                    Application.DoEvents()
                                End While
                                TryCast(dev, GX3R)?.debugCommanIn("依頼完了")

                                ' The pump is stopped only after the handshake, while the read
                                ' thread is held.
                                retc = dev.BalvePompWrite(False)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                    Err.Raise(vbObjectError + 513, , Message)
                                End If
                                TryCast(dev, GX3R)?.debugCommanIn("再開依頼")
                                ' Clearing WaitSendStatus releases the held read thread. The next
                                ' loop waits until that thread has fully ended before any
                                ' flammable-pattern or EEPROM write.
                                dev.WaitSendStatus = False


                                While dev.threadFlashMemoryPartRead IsNot Nothing AndAlso dev.threadFlashMemoryPartRead.IsAlive
                                    Thread.Sleep(1000)
                                    Application.DoEvents()
                                End While

                                ' Only a GX-2012 with a saved pattern (intTmp2 not -1) gets
                                ' ppmOn(Low, 0, 0), its pattern written back (5 when FlammableNew,
                                ' otherwise intTmp2) and, when not FlammableNew, an EEPROM write
                                ' flagged for confirmation.
                                If dev.Model = "GX-2012" And dev.intTmp2 <> -1 Then
                                    retc = ppmOn(EnumSensivity.Low, 0, 0)
                                    If retc <> 0 Then
                                        'アラートメッセージ
                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, Message)
                                        Err.Raise(vbObjectError + 513, , Message)
                                    End If

                                    '2013/3/27 In order to set it back to STEL function berfor Calstation have been closed.
                                    Dim Test4 As Integer
                                    If dev.FlammableNew = True Then
                                        Test4 = 5
                                    Else
                                        Test4 = dev.intTmp2
                                    End If
                                    retc = dev.FlammablePatternWrite(Test4, 0)
                                    If retc <> 0 Then
                                        'アラートメッセージ
                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, Message)
                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                        Err.Raise(vbObjectError + 513, , Message)
                                    End If

                                    '<ZERO MODE>
                                    If dev.FlammableNew = False Then
                                        'EEPROM書き込み
                                        retc = dev.EEPROMWrite()
                                        If retc <> 0 Then
                                            'アラートメッセージ
                                            Message = g_ClsAppMessage.GetMessage("Message061")
                                            WriteLogList(1, Message)
                                            dev.err = EnumErrCode.BAVLE_ON_ERR
                                            Err.Raise(vbObjectError + 513, , Message)
                                        End If

                                        '＊＊＊＊＊フラグ↓
                                        dev.booleanTmp2 = True
                                        countEagleCradle += 1
                                    End If
                                End If
                            Catch ex As Exception
                                If Err.Number <> vbObjectError + 513 Then
                                    dev.err = EnumErrCode.UNHANDLE_EXP
                                    dev.ErrDescription = "4882:ExecuteCalibration() " & ex.Message
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                End If
                            Finally
                                ' CatOnOff(True, dev, 1) runs whether the restore succeeded or
                                ' failed. The flag is cleared straight after, so it is called for
                                ' at most one device.
                                If isEagle2AutoProcess = True Then
                                    CatOnOff(True, dev, 1)
                                    isEagle2AutoProcess = False
                                End If
                            End Try
                        End If
                    Next

                    ' Same EEPROM confirmation wait as inside the row loop. Afterwards
                    ' setProcErrorLog records step Rows.Count + 1, one past the last row (4 rows
                    ' give step 5).
                    While countEagleCradle > 0
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                Try
                                    If dev.Model = "GX-2012" AndAlso dev.intTmp2 <> -1 AndAlso dev.booleanTmp2 = True Then
                                        If EEPROM_Check(dev, True) Then
                                            dev.booleanTmp2 = False
                                            countEagleCradle -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If
                                Catch ex As System.Threading.ThreadAbortException
                                    countEagleCradle -= 1
                                Catch ex As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        dev.err = EnumErrCode.UNHANDLE_EXP
                                        dev.ErrDescription = "5187:ExecuteCalibration() " & ex.Message
                                    End If
                                    countEagleCradle -= 1
                                End Try
                            End If
                        Next
                    End While

                    'Log登録------------------------------------------------
                    retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, dtbSolenoidAndGas.Rows.Count + 1)

                Catch err_ThreadAbort As System.Threading.ThreadAbortException
                    'アラートメッセージ
                    Message = g_ClsAppMessage.GetMessage("Message093")
                    ' Abort path: the CAL-screen commands are re-enabled and a purge is run if any
                    ' valve was opened. The restore matches the normal path but skips the
                    ' flash-memory handshake and ignores pump failures. The runtime raises a
                    ' ThreadAbortException again at the end of this Catch, so the outer abort
                    ' handler also runs after the Finally below.
                    WriteLogList(1, Message)

                    'CAL画面のコマンドON
                    CommandEnable(-1)

                    If isCatOnFromAutoProcess = True Then
                        retc = AirCal(EnumAirCal.Start, AirTime(isCalOK, purgeTime, solenoidNo), EnumSensivity.Disable, calDatePc)
                    End If

                    countEagleCradle = 0
                    '''NEXTSolenoid:
                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        If dev Is Nothing = False Then
                            dev.booleanTmp2 = False

                            ' The pump result is discarded here, so every docked device is stopped
                            ' even if one fails.
                            retc = dev.BalvePompWrite(False)

                            If isEagle2AutoProcess = True Then
                                CatOnOff(True, dev, 1)
                                isEagle2AutoProcess = False
                            End If

                            ' An Err.Raise inside this handler leaves the whole inner Try. Neither
                            ' sibling Catch sees it; it reaches the outermost Catch after the
                            ' Finally has run.
                            If dev.Model = "GX-2012" And dev.intTmp2 <> -1 Then
                                retc = ppmOn(EnumSensivity.Low, 0, 0)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    Err.Raise(vbObjectError + 513, , Message)
                                End If

                                Dim patternNo As Integer
                                If dev.FlammableNew = True Then
                                    patternNo = 5
                                Else
                                    patternNo = dev.intTmp2
                                End If
                                retc = dev.FlammablePatternWrite(patternNo, 0)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                    Err.Raise(vbObjectError + 513, , Message)
                                End If

                                '<ZERO MODE>
                                If dev.FlammableNew = False Then
                                    'EEPROM書き込み
                                    retc = dev.EEPROMWrite()
                                    If retc <> 0 Then
                                        'アラートメッセージ
                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, Message)
                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                        Err.Raise(vbObjectError + 513, , Message)
                                    End If
                                    dev.booleanTmp2 = True
                                    countEagleCradle += 1
                                End If
                            End If
                        End If
                    Next

                    ' The EEPROM confirmation wait is repeated here so that a flagged GX-2012 is
                    ' not left unconfirmed when the run is aborted.
                    While countEagleCradle > 0
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                Try
                                    If dev.Model = "GX-2012" AndAlso dev.intTmp2 <> -1 AndAlso dev.booleanTmp2 = True Then
                                        If EEPROM_Check(dev, True) Then
                                            dev.booleanTmp2 = False
                                            countEagleCradle -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If
                                Catch ex As System.Threading.ThreadAbortException
                                    countEagleCradle -= 1
                                Catch ex As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        dev.err = EnumErrCode.UNHANDLE_EXP
                                        dev.ErrDescription = "5187:ExecuteCalibration() " & ex.Message
                                    End If
                                    countEagleCradle -= 1
                                End Try
                            End If
                        Next
                    End While

                Catch ex As Exception
                    ' Inner error path. When Flag_AirPumpStop is True, the stack trace, the device
                    ' marking, the final log step and the purge are all skipped.
                    If Flag_AirPumpStop = False Then

                        If Err.Number <> vbObjectError + 513 Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        End If

                        'Log登録------------------------------------------------
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                ' Calibrating devices that have no error yet get UNHANDLE_EXP, so
                                ' the final setProcErrorLog step records them as failed and not as
                                ' untouched.
                                If dev.Status = BaseDevice.EnumStatus.Calibration Then
                                    If dev.err = EnumErrCode.NO_ERR Then
                                        dev.err = EnumErrCode.UNHANDLE_EXP
                                        dev.ErrDescription = "5545:ExecuteCalibration()"
                                    End If
                                End If
                            End If
                        Next

                        retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, dtbSolenoidAndGas.Rows.Count + 1)

                    End If

                    'アラートメッセージ
                    Message = g_ClsAppMessage.GetMessage("Message093")
                    ' This handler does not rethrow. Unless the cleanup below raises, the method
                    ' continues after the Finally to CalResult, ShowResult and Message063, and
                    ' returns 0.
                    WriteLogList(1, Message)

                    'CAL画面のコマンドON
                    CommandEnable(-1)


                    If isCatOnFromAutoProcess = True And Flag_AirPumpStop = False Then
                        retc = AirCal(EnumAirCal.Start, AirTime(isCalOK, purgeTime, solenoidNo), EnumSensivity.Disable, calDatePc)
                    End If

                    countEagleCradle = 0
                    '''NEXTSolenoid:
                    For Each cradle As BaseCradle In g_Cradles
                        dev = cradle.Device
                        If dev Is Nothing = False Then
                            dev.booleanTmp2 = False

                            ' The pump result is discarded here as well, so the remaining cradles
                            ' are still stopped.
                            retc = dev.BalvePompWrite(False)

                            If isEagle2AutoProcess = True Then
                                CatOnOff(True, dev, 1)
                                isEagle2AutoProcess = False
                            End If

                            ' Same pattern restore and EEPROM flagging as on the normal path; a
                            ' failure here raises to the outermost Catch.
                            If dev.Model = "GX-2012" And dev.intTmp2 <> -1 Then
                                retc = ppmOn(EnumSensivity.Low, 0, 0)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    Err.Raise(vbObjectError + 513, , Message)
                                End If

                                Dim patternNo As Integer
                                If dev.FlammableNew = True Then
                                    patternNo = 5
                                Else
                                    patternNo = dev.intTmp2
                                End If
                                retc = dev.FlammablePatternWrite(patternNo, 0)
                                If retc <> 0 Then
                                    'アラートメッセージ
                                    Message = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, Message)
                                    dev.err = EnumErrCode.BAVLE_ON_ERR
                                    Err.Raise(vbObjectError + 513, , Message)
                                End If

                                '<ZERO MODE>
                                If dev.FlammableNew = False Then
                                    'EEPROM書き込み
                                    retc = dev.EEPROMWrite()
                                    If retc <> 0 Then
                                        'アラートメッセージ
                                        Message = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, Message)
                                        dev.err = EnumErrCode.BAVLE_ON_ERR
                                        Err.Raise(vbObjectError + 513, , Message)
                                    End If
                                    dev.booleanTmp2 = True
                                    countEagleCradle += 1
                                End If
                            End If
                        End If
                    Next

                    ' The EEPROM confirmation wait is repeated once more; a device whose check
                    ' throws is counted as done so the loop can end.
                    While countEagleCradle > 0
                        For Each cradle As BaseCradle In g_Cradles
                            dev = cradle.Device
                            If dev Is Nothing = False Then
                                Try
                                    If dev.Model = "GX-2012" AndAlso dev.intTmp2 <> -1 AndAlso dev.booleanTmp2 = True Then
                                        If EEPROM_Check(dev, True) Then
                                            dev.booleanTmp2 = False
                                            countEagleCradle -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If
                                Catch abortEx As System.Threading.ThreadAbortException
                                    countEagleCradle -= 1
                                Catch loopEx As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        dev.err = EnumErrCode.UNHANDLE_EXP
                                        dev.ErrDescription = "5187:ExecuteCalibration() " & loopEx.Message
                                    End If
                                    countEagleCradle -= 1
                                End Try
                            End If
                        Next
                    End While

                End Try

            Finally
                'リセットされる可能性があるため、ここで実行する
                If isCalOK = True Then

                    ' Results are fetched only when at least one device succeeded, and through the
                    ' same connection before it is closed below.
                    Message = g_ClsAppMessage.GetMessage("Message577")
                    WriteLogList(1, Message)

                    'Get cal result'
                    getCalResult(calDatePc, connect)

                End If

                'InsertCalHist
                For Each cradle As BaseCradle In g_Cradles
                    dev = cradle.Device
                    ' History is written only for devices selected at the start of this run that
                    ' ended in CalibrationError with an error code; MakeCalErrHeader prepares the
                    ' header that InsertCalHist stores under the cradle's serial number.
                    If dev Is Nothing = False AndAlso dev.IsSelected Then
                        If dev.Status = BaseDevice.EnumStatus.CalibrationError And dev.err <> EnumErrCode.NO_ERR Then
                            dev.MakeCalErrHeader(calDatePc)
                            dev.InsertCalHist(connect, dev.Cradle.SerialNumber.Read, calDatePc)
                        End If

                    End If
                Next

                ' Closing here covers the normal path and both inner handlers; the outermost Catch
                ' opens its own connection if it has to log.
                If connect Is Nothing = False Then
                    connect.Disconnect()
                    connect = Nothing
                End If

            End Try

            'Result（StringTable) mod
            CalResult(calDatePc, isCalOK)

            'SHOW Result
            ShowResult(1)

            'ログ登録、校正成功
            Message = g_ClsAppMessage.GetMessage("Message063")
            ' CalResult and ShowResult(1) have run with isCalOK, and Message063 is logged whenever
            ' the inner Try ended without reaching the outer handlers.
            WriteLogList(1, Message)

        Catch Err_threadAbort As System.Threading.ThreadAbortException
            ' Outer abort: Message571 is logged with String063 filled in, and CalResult runs;
            ' results are shown only if at least one device succeeded.
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String063"), "", "")
            WriteLogList(1, Message)
            CalResult(calDatePc, isCalOK)

            ''ログ登録、校正成功
            If isCalOK = True Then
                'Get cal result'
                ShowResult(1)
            End If
        Catch ex As Exception

            ' Reached by errors outside the inner Try, by errors from the Finally, CalResult or
            ' ShowResult, and by Err.Raise inside the inner handlers. Only errors not already
            ' logged get a stack trace and Message000.
            If Err.Number <> vbObjectError + 513 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Message = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(1, Message)
            End If

            Dim flag_error As Boolean = False
            For Each myCradle In g_Cradles
                dev = myCradle.Device
                If dev Is Nothing = False Then
                    If dev.Status = BaseDevice.EnumStatus.Calibration Then
                        '2012/4/8
                        If dev.err = EnumErrCode.NO_ERR Then
                            ' A device still in Calibration with no recorded error is marked
                            ' UNHANDLE_EXP, so the log below counts it as failed.
                            dev.err = EnumErrCode.UNHANDLE_EXP
                            dev.ErrDescription = "5297:ExecuteCalibration() ?"
                            flag_error = True
                        End If
                    End If
                End If
            Next

            If flag_error = True Then
                ' A fresh connection is needed because the Finally block has already closed the
                ' first one, or it was never opened; the failure is logged as step Rows.Count + 1.
                connect = New OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)
                retc = setProcErrorLog(calDatePc, BaseDevice.EnumStatus.Calibration, connect, calDatePc, dtbSolenoidAndGas.Rows.Count + 1)
                connect.Disconnect()
                connect = Nothing
            End If

            For Each myCradle In g_Cradles
                dev = myCradle.Device
                If dev Is Nothing = False Then
                    If dev.Status = BaseDevice.EnumStatus.CalibrationError And dev.err <> EnumErrCode.NO_ERR Then
                        ' Devices that ended in CalibrationError with an error are scheduled for
                        ' auto power-off WaitingTimeForAutoPowerOff seconds from now (a setting of
                        ' 60 gives one minute later).
                        dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                    End If
                    ' The error code is cleared and polling resumed for every docked device, not
                    ' only the ones calibrated in this run.
                    dev.err = EnumErrCode.NO_ERR

                    'ポーリング再開
                    dev.Cradle.EnablePolling = True
                End If
            Next

            'SHOW Result
            ShowResult(1)

            'CAL開始判断用ログ登録、校正失敗
            Message = g_ClsAppMessage.GetMessage("Message092")

            WriteLogList(1, Message)
            ' -1 tells the caller the run ended in the outermost error handler.
            Return -1

        End Try
        ' Normal completion, including runs whose failure the inner handler absorbed, returns 0.
        Return 0

    End Function
#End Region

End Class
