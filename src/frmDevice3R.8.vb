' Pushes the configuration edited on this form to a connected gas detector and, once it is
' committed, records the device in the log database. The method first confirms that the selected
' unit answers with the expected serial number. It then writes the gas table and per-sensor
' setpoints from the sensor grid, cycles the cradle display for an SDM-3R cradle, and sends each
' remaining option from the form controls one command at a time. Each command's code is checked,
' and the first nonzero code ends the run with -1, so later settings and the final EEPROMWrite are
' never sent. After the EEPROM commit and the optional default saves, limits are read back, a log
' row is inserted under an id taken from g_deviceID, and the database connection is closed in
' Finally.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports CommClassLibrary

Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

#Region "Setting機器情報・機器ログ登録 設定"
    ''' <summary>
    ''' Returns 0 after a full write, -1 when a device command fails, and -2 when the serial number
    ''' read back differs from dev.SerialNo. Model handling depends on txtHeaderModel.Text: "GX-3R"
    ''' uses four sensor rows and forces a fixed value into the fifth channel, while any other text
    ''' uses five rows. The blocking waits call Application.DoEvents, so the form keeps processing
    ''' UI events while this runs.
    ''' </summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As GX3R) As Integer

        Dim ssSQL As String = ""
        Dim DATA() As Single
        Dim umuModeData() As Integer
        Dim onOffData() As Integer
        Dim ErrCode As Integer
        Dim tableNo As Integer
        Dim keta As Integer
        Dim setValue As Integer
        Dim dispTime As Integer
        Dim con As General.OleDbCon = Nothing
        Dim dateData As String()
        Dim idData As String()
        Dim intData() As Integer
        Dim deviceID As Long
        Dim mantedateWrite As Boolean
        Dim cradle As BaseCradle

        ' Start time for the fixed waits below; it is reset to Now before each wait.
        Dim dTimeout As Date


        ' DATA needs at least five slots, because index 4 is written for every model: preset for
        ' the GX-3R and filled from the grid for the others.
        ReDim DATA(dev.SensorCmdCount - 1)
        ReDim umuModeData(dev.SensorCmdCount - 1)
        ' dateData gets one slot more than the sensor count. Indexes 0 to 4 hold sensor dates and
        ' index 5 holds the battery date for PartsDateWrite.
        ReDim dateData(dev.SensorCmdCount)
        con = Nothing
        ' Five entries, reused in turn for the CAL groups, the notice settings and the man-down
        ' settings.
        ReDim intData(4)

        dTimeout = Now


        '通信確認(選択機器とシリアルNo.確認)
        ErrCode = dev.SerialNumberRead()
        ' Communication check: any nonzero code from the serial read aborts before anything is
        ' written.
        If ErrCode <> 0 Then Return -1

        ' -2 separates a device that answered but is not the selected one from a communication
        ' failure (-1).
        If dev.SerialNo <> dev.SerialNumber.Read Then Return -2

        mantedateWrite = False
        If txtSerialNo.Text <> dev.SerialNo Then mantedateWrite = True

        Try
            ' The "start" entry is logged before any write; the matching "end" entry is written
            ' only on the success path.
            g_MainForm.WriteLogList(General.AppLog.EnumLogMode.CONNECT, "Write to " & Trim(txtSerialNo.Text) & " start")

            'テーブル配置を取得
            tableNo = GetTableNo(0)

            ' Only table numbers 1 to 28 are written here. A value of 0, or of 29 and above, skips
            ' the write.
            If tableNo <> 0 AndAlso tableNo < 29 Then
                ErrCode = dev.WriteHcTableNo(tableNo)
                If ErrCode <> 0 Then Return -1
            End If

            ' The GX-3R fills only four grid rows. Its fifth DATA slot is preset to -121 once, and
            ' the per-row loops below never reach it, so every setpoint group sends -121 there.
            If txtHeaderModel.Text = "GX-3R" Then
                keta = 4
                DATA(4) = -121
            Else
                keta = 5
            End If


            'ガスNo送信
            ssSQL = ""
            For idx As Integer = 0 To keta - 1
                If idx <> 0 Then ssSQL &= ","
                ' Rows showing "---(---)" have no gas and send "00". Otherwise the table number
                ' becomes two hex digits, so table numbers 1, 10, 28 and 3 give "01,0A,1C,03".
                If dgvSensor.Item("SensorFullName", idx).Value <> "---(---)" Then
                    ssSQL &= Hex(GetTableNo(idx)).PadLeft(2, "0")
                Else
                    ssSQL &= "00"
                End If
            Next
            ' Pads the GX-3R list to five fields, for example "01,0A,1C,03,00".
            If txtHeaderModel.Text = "GX-3R" Then ssSQL &= ",00"

            ErrCode = dev.AllGasIndexWrite(ssSQL)
            If ErrCode <> 0 Then Return -1

            'ﾌﾟﾛ読み直し
            If txtHeaderModel.Text = "GX-3R Pro" Then
                dTimeout = Now
                ' For the Pro, when the fifth channel's table number is 1, the code waits about
                ' three seconds after the index write before reading the gas data back.
                If GetTableNo(4) = 1 Then
                    ' DateDiff counts whole seconds from dTimeout. The 10 ms sleep with DoEvents
                    ' keeps the UI thread serviced during the wait.
                    Do While DateDiff(DateInterval.Second, dTimeout, Now()) < 3
                        Thread.Sleep(10)
                        Application.DoEvents()
                    Loop
                End If
            End If

            ' Gas data is read after the index write and before any setpoint below is written.
            ErrCode = dev.AllGasDataRead()
            If ErrCode <> 0 Then Return -1

            'DATA  : ワーニング濃度
            'DATA1 : アラーム濃度S
            'DATA2 : アラーム濃度L
            'DATA3 : STEL濃度
            'DATA4 : TWA濃度
            'data6 : AUTOCAL濃度
            Dim isData As Boolean() = New Boolean(5) {}
            ' Makes up to three passes over the six setpoint groups. isData marks a group once its
            ' write returns 0, so later passes resend only the groups that failed. For example, if
            ' only the STEL write fails on pass 1, passes 2 and 3 send STEL alone.
            For idx As Integer = 1 To 3

                If isData(0) = False Then
                    For i As Integer = 0 To keta - 1
                        ' Blank or non-numeric cells are sent as -121. Every group below uses the
                        ' same fill-then-write pattern with its own grid column.
                        If IsNumeric(dgvSensor.Item("Warning", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("Warning", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ' DATA is shared by all six groups, so each group overwrites the slots that
                    ' the previous group filled.
                    ErrCode = dev.FirstAlarmWrite(DATA)
                    If ErrCode = 0 Then isData(0) = True
                End If

                If isData(1) = False Then
                    For i As Integer = 0 To keta - 1
                        If IsNumeric(dgvSensor.Item("Alarm", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("Alarm", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ErrCode = dev.SecondAlarmWrite(DATA)
                    If ErrCode = 0 Then isData(1) = True
                End If

                If isData(2) = False Then
                    For i As Integer = 0 To keta - 1
                        If IsNumeric(dgvSensor.Item("AlarmH", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("AlarmH", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ErrCode = dev.ThirdAlarmWrite(DATA)
                    If ErrCode = 0 Then isData(2) = True
                End If

                If isData(3) = False Then
                    For i As Integer = 0 To keta - 1
                        If IsNumeric(dgvSensor.Item("STEL", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("STEL", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ErrCode = dev.STELAlarmWrite(DATA)
                    If ErrCode = 0 Then isData(3) = True
                End If

                If isData(4) = False Then
                    For i As Integer = 0 To keta - 1
                        If IsNumeric(dgvSensor.Item("TWA", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("TWA", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ErrCode = dev.TWAAlarmWrite(DATA)
                    If ErrCode = 0 Then isData(4) = True
                End If

                If isData(5) = False Then
                    For i As Integer = 0 To keta - 1
                        If IsNumeric(dgvSensor.Item("AUTO_CAL", i).Value) = True Then
                            DATA(i) = CSng(dgvSensor.Item("AUTO_CAL", i).Value)
                        Else
                            DATA(i) = -121
                        End If
                    Next
                    ErrCode = dev.AutoCALDensityWrite(DATA)
                    If ErrCode = 0 Then isData(5) = True
                End If

            Next
            ' Any group still unwritten after the third pass aborts the whole run.
            If isData(0) = False Or _
                isData(1) = False Or _
                   isData(2) = False Or _
                      isData(3) = False Or _
                         isData(4) = False Or _
                            isData(5) = False Then
                Return -1
            End If


            ' Only an SDM-3R cradle gets this sequence: display off, a 100 ms pause, display on,
            ' then ReGet.
            If dev.Cradle.Model = "SDM-3R" Then
                cradle = dev.Cradle
                CType(cradle, CradleGX3R).PCDisp(False)

                If ErrCode <> 0 Then Return -1
                Threading.Thread.Sleep(100)

                CType(cradle, CradleGX3R).PCDisp(True)

                If ErrCode <> 0 Then Return -1
                ErrCode = CType(cradle, CradleGX3R).ReGet()
                If ErrCode <> 0 Then Return -1

                ' Polls every 100 ms until the cradle's connection-confirm value is anything other
                ' than "BUSY". There is no time limit, so a cradle that stays busy keeps the
                ' method in this loop.
                Do
                    cradle.DeviceConnectionConfirmRead()
                    If cradle.DeviceConnectionConfirm.Read <> "BUSY" Then
                        Exit Do
                    End If
                    Threading.Thread.Sleep(100)
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If

            'ステーションID
            ErrCode = dev.StationIDWrite(txtStationID.Text)
            ' This sends the single station ID from the text box. The full list from dgvStation is
            ' written later, and only when m_StationIDRead is set.
            If ErrCode <> 0 Then Return -1

            'ユーザーID
            ErrCode = dev.UserIDWrite(txtUserID.Text)
            If ErrCode <> 0 Then Return -1

            'アラームラッチ
            ErrCode = dev.AlarmPatternWrite(IIf(chkAlarmLatching.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'CALグループ
            For idx As Integer = 0 To keta - 1
                ' Converts the group letter to a number by subtracting the code of "A": "A" gives
                ' 0, "B" gives 1, "C" gives 2. An empty cell makes Asc throw, and control leaves
                ' through the Catch block.
                intData(idx) = Asc(dgvSensor.Item("CAL_GROUP", idx).Value) - &H41
            Next
            ' The GX-3R has no fifth channel, so its group is always sent as 0.
            If txtHeaderModel.Text = "GX-3R" Then intData(4) = 0
            ErrCode = dev.CalGroupWrite(intData)
            If ErrCode <> 0 Then Return -1

            'LCDバックグラウンドカラー : 黒背景でスモークテスト時エラーになる為
            ErrCode = dev.LCDInverseVideoWrite(IIf(chkLCDBackground.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'CALインターバル
            setValue = CInt(nudCalInterval.Value)
            ErrCode = dev.CalibrationIntervalWrite(setValue)

            If ErrCode <> 0 Then Return -1

            'トレンドサンプリング間隔
            ErrCode = dev.IntervalTrendCycleWrite(CInt(nudSamInterval.Value))
            If ErrCode <> 0 Then Return -1

            'CALリマインダー
            ErrCode = dev.CalibrationReminderWrite(IIf(chkCalLimitDisp.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'CAL有効期間判別方法 (ALARM機種対応)
            If rdoCalLimitTypeEnable.Checked = True Then
                ' Enable, Disable and None map to 0, 1 and 2. The bump and notice limit types
                ' below use the same mapping.
                setValue = 0
            ElseIf rdoCalLimitTypeDisable.Checked = True Then
                setValue = 1
            ElseIf rdoCalLimitTypeNone.Checked = True Then
                setValue = 2
            End If
            ErrCode = dev.CalibrationPeriodCheckMethodWrite(setValue)
            If ErrCode <> 0 Then Return -1

            'ログデータ上書き
            setValue = IIf(chkLogOverwirte.Checked = True, 1, 0)
            ErrCode = dev.DataLogOverwriteOnOffWrite(setValue)
            If ErrCode <> 0 Then Return -1

            'LCDバックライト維持時間
            ErrCode = dev.LCDBacklightTimeWrite(CInt(nudBacklight.Value))
            If ErrCode <> 0 Then Return -1

            'テーブル配置
            If tableNo <> 0 AndAlso tableNo < 29 Then
                ' When tableNo is in the 1 to 28 range, any cmbHcAlt choice other than "---(---)"
                ' is written as the combo index. This replaces the table number sent at the start
                ' of the method.
                If cmbHcAlt.SelectedItem <> "---(---)" Then
                    ErrCode = dev.WriteHcTableNo(cmbHcAlt.SelectedIndex)
                    If ErrCode <> 0 Then Return -1
                End If
            End If

            '自動調整ON/OFF
            ErrCode = dev.AutoZeroWrite(IIf(chkAutoZero.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'デマンドゼロスパンFC(初回表示時間表示)
            setValue = IIf(chkDemanZero.Checked = True, 1, 0)
            dispTime = 0
            ' dispTime is always 0 here, so only the on/off flag changes between runs.
            ErrCode = dev.DemandZeroSpanFCDispWrite(setValue, dispTime)
            If ErrCode <> 0 Then Return -1

            'メンテナンスパスワード
            ErrCode = dev.PasswordSetWrite(IIf(chkMaintePassword.Checked = True, 1, 0), txtMaintePassword.Text)
            If ErrCode <> 0 Then Return -1

            'ブリーフィングパスワード
            ErrCode = dev.PasswordProtectWrite(IIf(chkPasswordProtection.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'destination
            ErrCode = dev.LanguageWrite(cmbDestination.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'バンプテストリマインダー ;Bump reminder
            ErrCode = dev.BumpReminderWrite(IIf(chkBumpRemainder.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'バンプ判定 : バンプ有効日数 : IntervalDay (Bump Interval)  ;Interval Day
            ErrCode = dev.BumpIntervalWrite(CInt(nudBumpInterval.Value))
            If ErrCode <> 0 Then Return -1

            '判定モード : BumpPeriodCheckMethod
            ' 1 : Disable (DISABLE)
            ' 2 : None (NONE)
            ' 0 or other value : ENABLE or PANIC
            If rdoBumpLimitTypeEnable.Checked = True Then
                setValue = 0
            ElseIf rdoBumpLimitTypeDisable.Checked = True Then
                setValue = 1
            ElseIf rdoBumpLimitTypeNone.Checked = True Then
                setValue = 2
            End If
            ErrCode = dev.BumpPeriodCheckMethodWrite(setValue)
            If ErrCode <> 0 Then Return -1

            'バンプ条件
            ErrCode = dev.BumpCondWrite(CInt(nudBumpTime.Value), CInt(nudBumpThreshold.Value), CInt(nudCalAfterBump.Value), IIf(chkCalAfterBump.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'ブザーモード
            ErrCode = dev.BuzzerWrite(IIf(rdoBuzzerHigh.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            '応答確認ビープ時間
            ErrCode = dev.SetConfirmationBeepWrite(cmbBeep.SelectedIndex, IIf(CDbl(nudBeepTime.Value) = 0.5, 0, nudBeepTime.Value))
            ' The beep call above sends a time of 0.5 as 0 and passes any other value through
            ' unchanged, so 1.0 is sent as 1.0.
            If ErrCode <> 0 Then Return -1

            'NCI : NCItype
            If dev.NCItype <> -1 Then
                ' An NCItype of -1 is treated as absent and skips this write. The same -1 test
                ' guards HCLongLifeDisp, InitialGo, BLEsuspendON and BuzzerSilence below.
                ErrCode = dev.NCItypeWrite(IIf(chkNCI.Checked = True, 1, 0))
                If ErrCode <> 0 Then Return -1
            End If

            'スパンガスMAX濃度表示
            ErrCode = dev.SpanDispWrite(IIf(chkDispCalMax.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'メンテ実施日
            For idx As Integer = 0 To keta - 1
                ' MAINTE_DATE cells are sent as their string form, without any reformatting.
                dateData(idx) = CStr(dgvSensor.Item("MAINTE_DATE", idx).Value)
            Next
            ' The GX-3R's missing fifth channel gets a fixed date string, both here and in the
            ' sensor date list below.
            If txtHeaderModel.Text = "GX-3R" Then dateData(4) = "180101"
            ErrCode = dev.MainteDateWrite(dateData)
            If ErrCode <> 0 Then Return -1
            '交換日
            For idx As Integer = 0 To keta - 1
                dateData(idx) = CStr(dgvSensor.Item("SENSOR_DATE", idx).Value)
            Next
            If txtHeaderModel.Text = "GX-3R" Then dateData(4) = "180101"
            ' The battery date in slot 5 is formatted from dtpBattery as a two-digit year, then
            ' month, then day.
            dateData(5) = Format(dtpBattery.Value, "yyMMdd")
            ErrCode = dev.PartsDateWrite(dateData)
            If ErrCode <> 0 Then Return -1

            'SPEシリアル番号 BT-IRユニットのシリアルナンバー
            ErrCode = dev.SPENoWrite(CStr(txtSPENo.Text))
            If ErrCode <> 0 Then Return -1


            'アラームファンクション
            ErrCode = dev.AlarmFunctionWrite(IIf(chkAlarmFunction.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'ランチブレイクファンクションOn/Off
            ErrCode = dev.LaunchBreakOnOffWrite(IIf(chkLunchBreak.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'Settingポップアップ
            ErrCode = dev.DispSettingWrite(IIf(chkDModeSetting.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'IDポップアップ
            ErrCode = dev.IDVisibleOnOffWrite(IIf(chkIDDisp.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'バンプテストリマインダー
            ErrCode = dev.BumpLimitChekALLWrite(cmbBmpChk.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'CALリマインダー
            ErrCode = dev.CalLimitChekALLWrite(cmbCalChk.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'ノーティスリマインダー
            intData(0) = CInt(nudNoticeInterval.Value)
            ' Slot order for NoticeWrite is interval, on/off flag, limit type (0/1/2 as for CAL),
            ' then the check selection.
            intData(1) = IIf(chkNotice.Checked = True, 1, 0)
            If rdoNoticeLimitTypeEnable.Checked = True Then
                setValue = 0
            ElseIf rdoNoticeLimitTypeDisable.Checked = True Then
                setValue = 1
            ElseIf rdoNoticeLimitTypeNone.Checked = True Then
                setValue = 2
            End If
            intData(2) = setValue
            intData(3) = cmbNoticeChk.SelectedIndex
            ErrCode = dev.NoticeWrite(intData)
            If ErrCode <> 0 Then Return -1

            'LCDﾋﾞｭｰｺﾝﾄﾗｽﾄ
            ErrCode = dev.LCDContrastWrite(CInt(nudContrast.Value))
            If ErrCode <> 0 Then Return -1

            'ZEROフォロア
            ReDim onOffData(5)
            For idx As Integer = 0 To keta - 1
                onOffData(idx) = IIf(dgvSensor.Item("ZERO_FOLLOWER", idx).Value = "On", 1, 0)
            Next
            ' The GX-3R's fifth channel is always sent as off, in both the follower and suppress
            ' arrays.
            If txtHeaderModel.Text = "GX-3R" Then onOffData(4) = 0
            onOffData(5) = IIf(chkDispFollower.Checked = True, 1, 0)
            ErrCode = dev.ZeroFollowerWrite(onOffData)
            If ErrCode <> 0 Then Return -1

            'ZEROサプレス
            For idx As Integer = 0 To keta - 1
                onOffData(idx) = IIf(dgvSensor.Item("ZERO_SUPPRESS", idx).Value = "On", 1, 0)
            Next
            If txtHeaderModel.Text = "GX-3R" Then onOffData(4) = 0
            onOffData(5) = IIf(chkDispSuppress.Checked = True, 1, 0)
            ErrCode = dev.ZeroSuppressWrite(onOffData)
            If ErrCode <> 0 Then Return -1


            'K・MiniPAK ロングライフ
            ErrCode = dev.HCLongLifeWrite(IIf(chkLongEnagy.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            If dev.HCLongLifeDisp.Read <> -1 Then
                'K・MiniPAK ロングライフ表示
                ErrCode = dev.HCLongLifeDispWrite(IIf(chkLongLifeDisp.Checked = True, 1, 0))
                If ErrCode <> 0 Then Return -1
            End If

            'LELタイプ
            ErrCode = dev.LELTypeWrite(cmbLEL.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'TWA A1H
            ErrCode = dev.TWA_A1HWrite(IIf(rdoA1H.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'ユーザパスワード
            ErrCode = dev.UserPasswordSetWrite(IIf(chkUserPassword.Checked = True, 1, 0), txtUserPassword.Text)
            If ErrCode <> 0 Then Return -1

            'invertOnOff
            ErrCode = dev.LCDInverseUpDownWrite(cmbInvertSelect.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'Auto backlight On/Off
            ErrCode = dev.BackLightWrite(IIf(chkAutoBacklight.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'KeySound
            ErrCode = dev.KeySoundWrite(IIf(chkKeyTone.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1


            'パニックON･OFF,マンダウンON･OFF,マンダウン継続時間
            intData(0) = IIf(chkPanic.Checked = True, 1, 0)
            intData(1) = IIf(chkManDown.Checked = True, 1, 0)
            ' The man-down durations fill slots 2 to 4 from three up-down controls, after the
            ' panic and man-down flags in slots 0 and 1.
            intData(2) = CInt(nudMandown1.Value)
            intData(3) = CInt(nudMandown2.Value)
            intData(4) = CInt(nudMandown3.Value)
            ErrCode = dev.ManDownSettingsWrite(intData)
            If ErrCode <> 0 Then Return -1

            '日付タイプ指定
            ErrCode = dev.DateFormatWrite(cmbDateFormat.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            'ステルスモード ON/OFF
            '振動ユニットON/OFF
            ErrCode = dev.StealthWrite(IIf(chkStealth.Checked = True, 1, 0), _
                                       IIf(chkVibration.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            If Not dev.InitialGo(0) = -1 Then
                ErrCode = dev.InitialGoWrite(
                    IIf(chkBumpInitialGo.Checked = True, 1, 0),
                    IIf(chkCalInitialGo.Checked = True, 1, 0)
                    )
                If ErrCode <> 0 Then Return -1
            End If

            'Bluetooth有効・無効
            ErrCode = dev.BLEWrite(IIf(chkBTFunction.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'Bluetooth STATUS表示
            If chkBTFunction.Checked = True Then
                ' The advertise mode is sent only when Bluetooth is enabled on the form.
                ErrCode = dev.WriteBLEadvertise(cmbBTAdvertise.SelectedIndex)
                If ErrCode <> 0 Then Return -1
            End If

            'Bluetooth起動直後suspend ON/OFF
            If Not dev.BLEsuspendON = -1 Then
                ErrCode = dev.WriteBLEsuspendON(IIf(chkBLEsuspendON.Checked = True, 1, 0))
                If ErrCode <> 0 Then Return -1
            End If

            'buzzer silence On/Off
            If Not dev.BuzzerSilence = -1 Then
                ErrCode = dev.WriteBuzzerSilence(IIf(chkXA.Checked = True, 1, 0))
                If ErrCode <> 0 Then Return -1
            End If

            'IrDA Anytime
            ErrCode = dev.AnyTimeIrDAWrite(IIf(chkIrDAAnytime.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            'IR単位 
            Dim unitCdoe As Integer
            ' Any other unit text leaves unitCdoe at its default of 0, which is the same code as
            ' "vol%".
            Select Case cmbIRUnit.Text
                Case "vol%" : unitCdoe = 0
                Case "%LEL" : unitCdoe = 1
                Case "ppm" : unitCdoe = 2
                Case "ppb" : unitCdoe = 3
            End Select

            ErrCode = dev.IRUnitWrite(unitCdoe)
            If ErrCode <> 0 Then Return -1

            'IR-(-1)
            ErrCode = dev.IRAirWrite(IIf(chkIRAir.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            ' locale(多言語対応)
            ErrCode = dev.LocaleWrite(cmbLanguage.SelectedIndex)
            If ErrCode <> 0 Then Return -1

            ' RadioRule(1) 
            ErrCode = dev.RadioRuleStringWrite(0, txtRadio0.Text)
            ' Six radio rule strings go to slots 0 to 5, from txtRadio0 through txtRadio5. The
            ' icon flags below use slots 0 to 2.
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleStringWrite(1, txtRadio1.Text)
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleStringWrite(2, txtRadio2.Text)
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleStringWrite(3, txtRadio3.Text)
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleStringWrite(4, txtRadio4.Text)
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleStringWrite(5, txtRadio5.Text)
            If ErrCode <> 0 Then Return -1

            ' RadioRule(2) 表示
            ErrCode = dev.RadioRuleIconWrite(0, IIf(chkKC.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleIconWrite(1, IIf(chkRCM.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1
            ErrCode = dev.RadioRuleIconWrite(2, IIf(chkRNZ.Checked = True, 1, 0))
            If ErrCode <> 0 Then Return -1

            ' The station list is written only when m_StationIDRead is set. The array is sized to
            ' the grid's row count and filled from column 1, so a grid with no rows produces an
            ' empty array.
            If m_StationIDRead = True Then
                'ステーションIDの設定読み込み
                ReDim idData(dgvStation.Rows.Count - 1)
                For idx As Integer = 0 To dgvStation.Rows.Count - 1
                    idData(idx) = dgvStation(1, idx).Value
                Next

                ErrCode = dev.StationIDWrite(idData)
                If ErrCode <> 0 Then Return -1
            End If

            ' The user list follows the same rule, gated by m_UserIDRead and taken from column 1
            ' of dgvUser.
            If m_UserIDRead = True Then
                'ユーザーIDの設定読み込み
                ReDim idData(dgvUser.Rows.Count - 1)
                For idx As Integer = 0 To dgvUser.Rows.Count - 1
                    idData(idx) = dgvUser(1, idx).Value
                Next

                ErrCode = dev.UserIDWrite(idData)
                If ErrCode <> 0 Then Return -1
            End If

            'シリアルナンバー
            ErrCode = dev.SerialNumberWrite(CStr(txtSerialNo.Text))
            ' The serial number is written after every other setting and just before the EEPROM
            ' commit.
            If ErrCode <> 0 Then Return -1

            'EEPROM Write Setting
            ErrCode = dev.EEPROMWrite()
            ' A failure at any earlier step returns before this commit is reached.
            If ErrCode <> 0 Then Return -1

            ' A fixed wait of about three seconds follows the commit, before any default save is
            ' requested.
            dTimeout = Now
            Do While (DateDiff(DateInterval.Second, dTimeout, Now()) < 3)
                Thread.Sleep(10)
                Application.DoEvents()
            Loop


            ' Both check boxes are read once here, so the two branches below see the same state.
            Dim mDefault As Boolean = chkSaveDefault.Checked
            Dim mAlarmDefault As Boolean = chkAsAlarmDefault.Checked

            '現在の設定を工場出荷時の初期値とする (EEPROMUserDefaultAll)
            If mDefault = True Then
                ' The factory save is followed by the same three-second wait.
                ErrCode = dev.SaveFactorySettings()
                If ErrCode <> 0 Then Return -1

                dTimeout = Now
                Do While (DateDiff(DateInterval.Second, dTimeout, Now()) < 3)
                    Thread.Sleep(10)
                    Application.DoEvents()
                Loop
            End If

            '前回設定値をアラーム設定とする
            If mDefault = False And mAlarmDefault = True Then
                ' SaveAlarmSettings runs only when the factory save is off, so the factory save
                ' takes precedence when both boxes are checked.
                ErrCode = dev.SaveAlarmSettings()
                If ErrCode <> 0 Then Return -1

                dTimeout = Now
                Do While (DateDiff(DateInterval.Second, dTimeout, Now()) < 3)
                    Thread.Sleep(10)
                    Application.DoEvents()
                Loop
            End If

            'ログイン準備
            con = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            '機器情報(SBTテーブル)登録
            deviceID = g_deviceID
            ' Takes the current global id for this log entry and advances it, so the next run that
            ' reaches this point uses the next number.
            g_deviceID += 1

            ' Limits are read back from the device after the commit and before the log row is
            ' inserted. Any failure still returns -1, even though the settings are already
            ' committed.
            ErrCode = dev.LimitAlarmRead
            If ErrCode <> 0 Then Return -1

            ErrCode = dev.LimitSTELRead
            If ErrCode <> 0 Then Return -1

            ErrCode = dev.LimitTWARead
            If ErrCode <> 0 Then Return -1

            ErrCode = dev.LimitCalConsRead
            If ErrCode <> 0 Then Return -1


            ' Inserts a type 1 log entry with the new id and the current time. Its result is not
            ' checked.
            dev.InsertDeviceLog(1, deviceID, con, Now)

            ' The station and user tables are updated under the same id only when the matching
            ' lists were written above.
            If m_StationIDRead = True Then dev.update_Station(deviceID, con)
            If m_UserIDRead = True Then dev.update_User(deviceID, con)
            ' A cradle previously marked as failed is reset to normal after a successful write,
            ' and the main device list is redrawn.
            If dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                g_MainForm.RefreshDeviceList()
            End If

            g_MainForm.WriteLogList(General.AppLog.EnumLogMode.CONNECT, "Write to " & Trim(txtSerialNo.Text) & " end")

            Return 0

        Catch ex As Exception
            ' Exceptions from any step, including conversions of grid and control values, are
            ' logged with their stack trace at release level.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Finally also runs on every Return inside Try. For returns made before the connection
            ' is created, con is still Nothing, so nothing is closed.
            If Not con Is Nothing Then
                '接続断
                con.Disconnect()
            End If
        End Try

        Return 0

    End Function
#End Region

End Class
