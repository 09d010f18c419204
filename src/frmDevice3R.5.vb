' Loads the record m_ID into the device form and hides the controls that this device's model or
' stored values do not support. RefreshDevice opens one OleDb connection and runs a query that
' joins IDS with three settings tables. It copies each column onto a control by the column's
' position in the select list. A second query finds the newest IDS record for the same serial
' number, whose note and operator then replace the loaded ones. Optional values stored as DBNull
' or -1 hide their controls, the model "GX-3R" hides a further set, and the modification flags are
' cleared at the end.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class frmDevice3R
    Inherits Form

#Region "Method & Function"
    ''' <summary>
    ''' Fills every control from one joined row, then takes the note and operator from the newest
    ''' record for the serial number. Any exception is logged and shown as a message, which leaves
    ''' the form only partly filled. The connection is closed in Finally whenever it was created.
    ''' </summary>
    Private Sub RefreshDevice()
        Dim drData As System.Data.Common.DbDataReader
        Dim oleC As General.OleDbCon = Nothing
        Dim strErrMsg As String, sqlFROM As String
        Dim nGTV As Integer
        Dim Model As String

        Dim nNotice As Integer

        Dim i As Integer

        Dim bIsNullgg As Boolean

        Try
            ' One connection is used for both queries and is closed only in the Finally block, so
            ' any early exit still releases it.
            oleC = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            ' Every later GetValue index is the column's zero-based position in this list, so
            ' inserting or removing a column shifts every index after it. For example, DESTINATION
            ' is index 28, BUMP_LIMIT is 46 and LANG_FLAG is 99.
            sqlFROM = "SELECT "
            sqlFROM += " MODEL, SERIALNO, CRADLE_SERIALNO, STATION, [USER],"
            sqlFROM += " DATE_TIME, KEY_TONE, ALARM_PATTERN, CAL_LIMIT, TREND_CYCLE,"
            sqlFROM += " ID_DISP, CAL_REMINDER, CAL_PAST_DUE_ACT, LUNCH_BREAK, DMODE_SET,"
            sqlFROM += " CONFIRMATION_BEEP, OVERWRITE, BACKLIGHT_TIME, LCD_CONTRAST, ROMNO,"
            sqlFROM += " [SUM], LOAD_DATE, [NOTE], DEMAND_ZERO, OPERATOR, CRADLE_ROMNO, CRADLE_SUM, DATE_FORMAT,"
            sqlFROM += " DESTINATION, AUTO_ZERO, PASSWORD_PROTECT, PASSWORD_ONOFF, [PASSWORD],"
            sqlFROM += " BACKLIGHT_TIME, DISP_SUPPRESS, DISP_FOLLOWER, USE_USER_PASSWORD, PPM_AUTO, USER_PASSWORD,"
            sqlFROM += " IR_ROMNO, IR_SUM, BATTERY, BATTERY_DATE, ALARM_FUNC, IR_UNIT,"
            sqlFROM += " BACKLIGHT_AUTO, BUMP_LIMIT, BUMP_REMINDER, BUMP_PAST_DUE_ACT, BUMP_TIME, BUMP_TOLERANCE, BUMP_CAL_TIME, BUMP_FAIL_CAL,"
            sqlFROM += " BUMP_REMINDER_GAS, CAL_REMINDER_GAS, NOTICE_REMINDER_GAS, "
            sqlFROM += " NOTICE_REMINDER, NOTICE_LIMIT, NOTICE_PAST_DUE_ACT, "
            sqlFROM += " PANIC, MANDOWN, MANDOWN1, MANDOWN2, MANDOWN3, BEEP_TIME, [LANGUAGE], "
            sqlFROM += " BLE_ONOFF, BLE_ADVERTISE, IRDA_ANYTIME, TWA_A1H, SPEC_NO, LCD_INVERT, LCD_BACKGROUND, LONG_LIFE, BUZZER_HI, "
            sqlFROM += " LEL_BASE, SPAN_MAX_DISP, STEALTH, STEALTH_MOTER, BLE_ROMNO, IR_FACTORY_SNO, "
            ' The loop adds RADIO_RULE_STRING0 to 5 as indexes 81 to 86, each followed by a comma
            ' because more columns come after it.
            For i = 0 To 5
                sqlFROM += " RADIO_RULE_STRING" & i & ","
            Next
            ' RADIO_RULE_ICON0 to 2 become indexes 87 to 89, which places IR_AIR at 90 and keeps
            ' the fixed indexes used below correct.
            For i = 0 To 2
                sqlFROM += " RADIO_RULE_ICON" & i & ","
            Next
            sqlFROM += " IR_AIR, NCI_TYPE, LONG_LIFE_DISP, BUMP_INITIAL_GO, CAL_INITIAL_GO, BLE_SUSPEND_ON, "
            sqlFROM += " GAS_TABLE_VER, GAS_TABLE_SUM, BUZZER_SILENCE, LANG_FLAG "

            ' The implicit join needs a row with the same ID in all four tables, or the query
            ' returns no row.
            sqlFROM += " FROM IDS,"
            sqlFROM += " SETUP2012,"
            sqlFROM += " FACTORY2012,"
            sqlFROM += " OTHER2012"
            sqlFROM += "  WHERE "
            ' m_ID is placed straight into the SQL as a number, so it must hold an ID that exists
            ' in IDS.
            sqlFROM += "      IDS.ID = " & m_ID
            sqlFROM += "  AND IDS.ID = SETUP2012.ID"
            sqlFROM += "  AND IDS.ID = FACTORY2012.ID"
            sqlFROM += "  AND IDS.ID = OTHER2012.ID"

            drData = oleC.SelectSql(sqlFROM)

            ' The result of Read is not checked, so a missing row makes the first GetValue throw
            ' and sends control to the Catch block.
            drData.Read()

            ' DESTINATION, index 28, is kept because it drives several steps: the language list,
            ' the choice between the calibration panels and the notice panel, and the Destination
            ' combo index.
            nNotice = CInt(drData.GetValue(28))
            ' Model is checked against "GX-3R" many times below to hide settings for that model.
            Model = drData.GetValue(0)

            txtHeaderModel.Text = Model
            '--Model------------------------------------------
            txtHeaderSerialNo.Text = drData.GetValue(1)
            '--Serial No.-------------------------------------
            cmbStationID.SelectedItem = drData.GetValue(3)
            cmbUserID.SelectedItem = drData.GetValue(4)
            '--Station ID-------------------------------------
            txtHeaderStationID.Text = drData.GetValue(3)
            '--User ID---------------------------------------
            txtHeaderUserID.Text = drData.GetValue(4)
            '--Date Time-------------------------------------
            txtHeaderDateTime.Text = Format(drData.GetValue(5), "G")
            '--Load Date-------------------------------------
            txtHeaderLoadDate.Text = Format(drData.GetValue(21), "G")
            '--S/N Sub---------------------------------------
            txtHeaderSNO.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(2))

            ' The body fields repeat the header values, so the serial number, station and user
            ' appear in both places.
            txtSerialNo.Text = drData.GetValue(1)
            '--Serial No.-------------------------------------

            txtStationID.Text = drData.GetValue(3)
            '--Station ID-------------------------------------
            txtUserID.Text = drData.GetValue(4)
            '--User ID-----------------------------------------
            nudCalInterval.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(8))      'Cal Interval
            ' DBNull2Zero turns an empty interval into 0, and 0 must lie inside the control's
            ' Minimum to Maximum range.
            nudSamInterval.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(9))      'Sampling Interval
            '--Rom No.----------------------------------------
            txtRomNo.Text = drData.GetValue(19)
            '--SUM---------------------------------------------
            txtSUM.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(20))
            '--Memo-------------------------------------------
            txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(22))
            '--Operator--------------------------------------
            txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(24))
            txtCradleRomNo.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(25))
            '--Cradle SUM --------------------------------
            txtCradleSUM.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(26))

            ' A gas table version that is DBNull or an empty string means there is no gas table,
            ' so the label and both gas fields are hidden.
            If (drData.GetValue(96) Is DBNull.Value OrElse drData.GetValue(96) = "") Then
                bIsNullgg = True
            Else
                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                Label27.Visible = False
                txtGasVer.Visible = False
                txtGasSUM.Visible = False
            Else
                Label27.Visible = True
                txtGasVer.Visible = True
                txtGasSUM.Visible = True
                ' The version comes from index 96 and the checksum from index 97, and both are
                ' shown only on this branch.
                txtGasVer.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(96))   '--GX-2012ADD
                txtGasSUM.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(97))   '--GX-2012ADD
            End If

            lblBLEPno.Visible = False
            txtBLEPno.Visible = False

            ' BLE_SUSPEND_ON uses DBNull or -1 to mean not supported, which hides the checkbox.
            ' Any other value sets the check, with a nonzero value meaning checked.
            If drData.GetValue(95) Is DBNull.Value OrElse drData.GetValue(95) = -1 Then

                bIsNullgg = True
            Else

                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                chkBLEsuspendON.Visible = False
            Else
                chkBLEsuspendON.Visible = True
                chkBLEsuspendON.Checked = drData.GetValue(95)
            End If

            ' BUZZER_SILENCE at index 98 controls chkXA here, and it is read again below to set
            ' the bump interval limit.
            If drData.GetValue(98) Is DBNull.Value OrElse drData.GetValue(98) = -1 Then

                bIsNullgg = True
            Else

                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                chkXA.Visible = False
            Else
                chkXA.Visible = True
                chkXA.Checked = drData.GetValue(98)
            End If

            chkPanic.Checked = drData.GetValue(59)
            '--Panic--------------------------------------------
            chkManDown.Checked = drData.GetValue(60)
            '--ManDown Alarm------------------------------------
            nudMandown1.Value = drData.GetValue(61)
            '-- ManDown
            nudMandown2.Value = drData.GetValue(62)
            '-- ManDown
            nudMandown3.Value = drData.GetValue(63)
            '-- ManDown
            If Model = "GX-3R" Then
                ' Man-down values are still loaded for "GX-3R", but the whole panel is hidden.
                pnlMandown.Visible = False
            End If


            chkCalLimitDisp.Checked = drData.GetValue(11)
            cmbCalChk.SelectedIndex = drData.GetValue(54)
            If Model = "GX-3R" Then
                cmbCalChk.Visible = False
                lblCalChk.Visible = False
            End If

            ' The past-due action code maps 0 to Enable, 1 to Disable and 2 to None. Any other
            ' code falls back to Enable, so exactly one radio button is always checked.
            nGTV = drData.GetValue(12)
            If nGTV = 0 Then                                                        'Cal Limit Type
                rdoCalLimitTypeEnable.Checked = True
            ElseIf nGTV = 1 Then
                rdoCalLimitTypeDisable.Checked = True
            ElseIf nGTV = 2 Then
                rdoCalLimitTypeNone.Checked = True
            Else
                rdoCalLimitTypeEnable.Checked = True
            End If

            chkAutoBacklight.Checked = drData.GetValue(45)
            If Model = "GX-3R" Then
                chkAutoBacklight.Visible = False
            End If
            nudBacklight.Value = drData.GetValue(17)

            chkLunchBreak.Checked = drData.GetValue(13)                         'Lunch Break Mode
            chkDModeSetting.Checked = drData.GetValue(14)                       'D Mode Setting
            chkKeyTone.Checked = drData.GetValue(6)                             'Key Tone

            chkUserPassword.Checked = drData.GetValue(36)
            ' USER_PASSWORD is assigned as it is, so a DBNull value would throw here, unlike the
            ' fields passed through DBNull2NullStr.
            txtUserPassword.Text = drData.GetValue(38)

            cmbDateFormat.SelectedIndex = drData.GetValue(27)                    'Date Format
            cmbIRUnit.SelectedIndex = drData.GetValue(44)                        'IrDA unit
            chkIRAir.Checked = drData.GetValue(90)

            If Model = "GX-3R" Then
                lblDateFormat.Visible = False
                cmbDateFormat.Visible = False
                lblIRUnit.Visible = False
                cmbIRUnit.Visible = False
                chkIRAir.Visible = False
            End If
            ' An IR ROM number of "*****" hides the IR unit and IR air controls for any model, not
            ' only "GX-3R".
            If drData.GetValue(39) = "*****" Then
                lblIRUnit.Visible = False
                cmbIRUnit.Visible = False
                chkIRAir.Visible = False
            End If

            nudBeepTime.Value = drData.GetValue(64)
            ' A stored beep time of 0 is shown as 0.5. m_nudBeepTime keeps the adjusted value, so
            ' 0 loads as 0.5 in both places.
            nudBeepTime.Value = IIf(nudBeepTime.Value = 0, 0.5, nudBeepTime.Value)
            m_nudBeepTime = nudBeepTime.Value

            ' The list is rebuilt on every refresh so that the optional items are not added twice.
            ' Items 0 to 4 are always present.
            cmbBeep.Items.Clear()
            cmbBeep.Items.Add("Off")
            cmbBeep.Items.Add("LED")
            cmbBeep.Items.Add("Buzzer")
            cmbBeep.Items.Add("LED+Buzzer")
            cmbBeep.Items.Add("BUMP/CAL")

            ' Only when NCI_TYPE holds a real value are "ALARM ALERT" and "BUMP/CAL/ALARM" added,
            ' as indexes 5 and 6. chkNCI is checked only when the value is exactly 1.
            If IsDBNull(drData.GetValue(91)) OrElse drData.GetValue(91) = -1 Then
                bIsNullgg = True
            Else
                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                chkNCI.Visible = False
            Else
                cmbBeep.Items.Add("ALARM ALERT")
                cmbBeep.Items.Add("BUMP/CAL/ALARM")
                chkNCI.Visible = True
                chkNCI.Checked = IIf(drData.GetValue(91) = 1, True, False)
            End If

            ' The index is set after the list is complete, so a stored beep value of 5 or 6 needs
            ' the NCI items to be present.
            cmbBeep.SelectedIndex = drData.GetValue(15)                          'Confirmation Beep

            ' A null LANG_FLAG falls back to a fixed default. m_LangFlag is assigned before
            ' setcmbLang is called.
            If drData.GetValue(99) Is System.DBNull.Value Then
                m_LangFlag = "1111111111100000"
            Else
                m_LangFlag = drData.GetValue(99)
            End If

            ' setcmbLang receives the stored language and the destination code read earlier.
            setcmbLang(drData.GetValue(65), nNotice)
            If Model = "GX-3R" Then
                lblLanguage.Visible = False
                cmbLanguage.Visible = False
            End If

            ' The bump interval maximum depends on BUZZER_SILENCE, 30 when it is absent and 365
            ' when it is present. It is set before Value because a NumericUpDown throws when Value
            ' exceeds Maximum; for example, a stored 200 loads only when the maximum is 365.
            If drData.GetValue(98) Is DBNull.Value OrElse drData.GetValue(98) = -1 Then

                bIsNullgg = True
            Else

                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                nudBumpInterval.Maximum = CInt(30)
            Else
                nudBumpInterval.Maximum = 365

            End If

            nudBumpInterval.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(46))      'Bump Interval
            ' Any nonzero reminder value counts as checked.
            chkBumpRemainder.Checked = IIf(drData.GetValue(47) <> 0, True, False)            'Bump Reminder
            cmbBmpChk.SelectedIndex = drData.GetValue(53)
            If Model = "GX-3R" Then
                lblBmpChk.Visible = False
                cmbBmpChk.Visible = False
            End If

            ' BUMP_PAST_DUE_ACT uses the same 0, 1, 2 codes as the calibration limit type, and any
            ' other code also falls back to Enable.
            nGTV = drData.GetValue(48)
            If nGTV = 0 Then                                                        'Bump Limit Type
                rdoBumpLimitTypeEnable.Checked = True
            ElseIf nGTV = 1 Then
                rdoBumpLimitTypeDisable.Checked = True
            ElseIf nGTV = 2 Then
                rdoBumpLimitTypeNone.Checked = True
            Else
                rdoBumpLimitTypeEnable.Checked = True
            End If

            nudBumpTime.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(49))          'Bump Time
            nudBumpThreshold.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(50))     'Bump Threshold
            nudCalAfterBump.Value = g_ClsStringHandler.DBNull2Zero(drData.GetValue(51))      'Calibration After Bump
            chkCalAfterBump.Checked = IIf(drData.GetValue(52) <> 0, True, False)

            chkIDDisp.Checked = drData.GetValue(10)                                  'ID Display
            chkDispSuppress.Checked = drData.GetValue(34)                            'Display Suppress
            chkDispFollower.Checked = drData.GetValue(35)
            chkAlarmLatching.Checked = drData.GetValue(7)                            'Alarm Latching
            chkAutoZero.Checked = drData.GetValue(29)                                'Auto Zero
            chkDemanZero.Checked = drData.GetValue(23)                               'Demand Zero
            chkPasswordProtection.Checked = drData.GetValue(30)                      'Password Protection
            chkMaintePassword.Checked = drData.GetValue(31)
            ' The maintenance password is assigned directly, with no DBNull conversion.
            txtMaintePassword.Text = drData.GetValue(32)

            nudContrast.Value = drData.GetValue(18)                                  'LCD Contrast

            If Model = "GX-3R" Then
                lblContrast.Visible = False
                nudContrast.Visible = False
            End If

            ' BATTERY_DATE is read as six characters: characters 1-2 follow "20" as the year, then
            ' 3-4 and 5-6 are joined with slashes. The resulting text is converted implicitly to
            ' the picker's date.
            dtpBattery.Value = "20" & Mid(drData.GetValue(42), 1, 2) & "/" & Mid(drData.GetValue(42), 3, 2) & _
                                "/" & Mid(drData.GetValue(42), 5, 2)

            chkNotice.Checked = drData.GetValue(56)
            nudNoticeInterval.Value = drData.GetValue(57)
            'NOTICE CHK
            cmbNoticeChk.SelectedIndex = drData.GetValue(55)
            If Model = "GX-3R" Then
                lblNoticeChk.Visible = False
                cmbNoticeChk.Visible = False
            End If

            ' NOTICE_PAST_DUE_ACT uses the same code mapping, with Enable as the fallback.
            nGTV = drData.GetValue(58)                                              'Notice Limit Type
            If nGTV = 0 Then
                rdoNoticeLimitTypeEnable.Checked = True
            ElseIf nGTV = 1 Then
                rdoNoticeLimitTypeDisable.Checked = True
            ElseIf nGTV = 2 Then
                rdoNoticeLimitTypeNone.Checked = True
            Else
                rdoNoticeLimitTypeEnable.Checked = True
            End If

            ' Destination code 0 shows only the notice panel. Any other code hides the notice
            ' panel and keeps the calibration interval and reminder panels.
            If nNotice = 0 Then
                pnlCalInterval.Visible = False
                pnlCalRemainder.Visible = False
            Else
                pnlNotice.Visible = False
            End If


            ' BUMP_INITIAL_GO and CAL_INITIAL_GO, indexes 93 and 94, are hidden when DBNull or -1.
            ' When shown, they are checked only for the value 1.
            If drData.GetValue(93) Is DBNull.Value OrElse drData.GetValue(93) = -1 Then

                bIsNullgg = True
            Else

                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                chkBumpInitialGo.Visible = False
            Else
                chkBumpInitialGo.Checked = IIf(drData.GetValue(93) = 1, True, False)
            End If

            If drData.GetValue(94) Is DBNull.Value OrElse drData.GetValue(94) = -1 Then

                bIsNullgg = True
            Else

                bIsNullgg = False
            End If

            If bIsNullgg = True Then
                chkCalInitialGo.Visible = False
            Else
                chkCalInitialGo.Checked = IIf(drData.GetValue(94) = 1, True, False)
            End If

            chkBTFunction.Checked = drData.GetValue(66)                             'BlueTooth function
            cmbBTAdvertise.SelectedIndex = drData.GetValue(67)                      'BlueTooth advertise

            txtIRRom.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(39))
            txtIRSum.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(40))
            ' IR_FACTORY_SNO is index 80.
            txtIRSno.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(80))

            If Model = "GX-3R" Then
                lblIRROM.Visible = False
                txtIRRom.Visible = False
                txtIRSum.Visible = False
                txtIRSno.Visible = False
            End If
            chkIrDAAnytime.Checked = drData.GetValue(68)
            ' A TWA_A1H value of 1 selects A1H, and any other value selects TWA.
            If drData.GetValue(69) = 1 Then
                rdoA1H.Checked = True
            Else
                rdoTWA.Checked = True
            End If

            ' A battery code of 0 shows "Li-ion", and any other code shows "Alkaline".
            txtBattery.Text = IIf(drData.GetValue(41) = 0, "Li-ion", "Alkaline")

            cmbDestination.Items.Clear()
            cmbDestination.Items.Add("Domestic")                                    'Destination
            cmbDestination.Items.Add("Foreign")
            cmbDestination.Items.Add("OEM")
            cmbDestination.Items.Add("JG license")

            ' The Destination combo is rebuilt with four items, so the destination code must be 0
            ' to 3 to be a valid index.
            cmbDestination.SelectedIndex = nNotice

            chkAlarmFunction.Checked = drData.GetValue(43)                          'Alarm Function

            txtSPENo.Text = drData.GetValue(70)                                     'Spe No

            txtRadio0.Text = drData.GetValue(81)
            txtRadio1.Text = drData.GetValue(82)
            txtRadio2.Text = drData.GetValue(83)
            txtRadio3.Text = drData.GetValue(84)
            txtRadio4.Text = drData.GetValue(85)
            txtRadio5.Text = drData.GetValue(86)
            chkKC.Checked = drData.GetValue(87)
            chkRCM.Checked = drData.GetValue(88)
            chkRNZ.Checked = drData.GetValue(89)

            ' For "GX-3R" the radio panel stays visible only when BLE_SUSPEND_ON holds a real
            ' value.
            If (Model = "GX-3R") And ((drData.GetValue(95) Is DBNull.Value) OrElse (drData.GetValue(95) = -1)) Then
                pnlRadio.Visible = False
            End If

            cmbInvertSelect.Items.Clear()
            cmbInvertSelect.Items.Add("Off")
            cmbInvertSelect.Items.Add("On")
            cmbInvertSelect.Items.Add("Auto")
            ' The invert list is rebuilt before its index is set, so a stored LCD_INVERT value
            ' must be 0, 1 or 2.
            cmbInvertSelect.SelectedIndex = drData.GetValue(71)                     'Invert Select

            chkLCDBackground.Checked = drData.GetValue(72)

            ' A BUZZER_HI value of 1 selects high, and any other value selects low.
            If drData.GetValue(74) = 1 Then
                rdoBuzzerHigh.Checked = True
            Else
                rdoBuzzerLow.Checked = True
            End If
            If Model = "GX-3R" Then
                lblInvertSelect.Visible = False
                cmbInvertSelect.Visible = False
                chkLCDBackground.Visible = False
                grpBuzzer.Visible = False
            End If

            chkLogOverwirte.Checked = drData.GetValue(16)
            ' A LONG_LIFE_DISP value of 0 unchecks and hides the long-life checkbox. DBNull, -1 or
            ' any other value loads that checkbox from LONG_LIFE at index 73.
            If drData.GetValue(92) IsNot DBNull.Value AndAlso drData.GetValue(92) = 0 Then
                chkLongEnagy.Checked = False                                                    'LongEnagy
                chkLongEnagy.Visible = False
            Else
                chkLongEnagy.Checked = drData.GetValue(73)                                      'LongEnagy
            End If


            cmbLEL.SelectedIndex = drData.GetValue(75)                              'LEL Base
            chkDispCalMax.Checked = drData.GetValue(76)                             'Span Max Display
            chkStealth.Checked = drData.GetValue(77)
            chkVibration.Checked = drData.GetValue(78)

            ' The same column then sets chkLongLifeDisp. It is hidden for DBNull or -1 and checked
            ' for any other nonzero value, so a value of 0 leaves it visible but unchecked.
            If drData.GetValue(92) Is DBNull.Value OrElse drData.GetValue(92) = -1 Then
                chkLongLifeDisp.Visible = False
            Else
                chkLongLifeDisp.Checked = drData.GetValue(92)
            End If

            ' The reader is closed before the second query runs on the same connection.
            drData.Close()

            'メーカーの入力がない場合はメーカー欄およびコメント（履歴）を前回記録から引っ張ってきて表示する
            strErrMsg = ""
            sqlFROM = ""
            ' This query looks only at IDS by serial number, newest LOAD_DATE first, so the first
            ' row read is the latest record for this device, which may not be m_ID.
            sqlFROM = "SELECT ID, [NOTE], OPERATOR"
            sqlFROM += " FROM IDS "
            ' The serial number is taken from the header textbox that was filled above, so the two
            ' queries must keep this order.
            sqlFROM += " WHERE SERIALNO = " & oleC.Val2SqlStr(txtHeaderSerialNo.Text)
            sqlFROM += " ORDER BY LOAD_DATE DESC "

            drData = oleC.SelectSql(sqlFROM)

            ' If no record matches, the memo and operator from the first query are kept. A null
            ' note or operator in the newest record also leaves that field unchanged.
            If drData.Read() Then
                '機番で検索した結果、最初に引っかかった日付のレコードを拾ってくる
                'MODELで検索しても結局はSERIALNOだけで判断しないとダメなので当該機番でもっとも最新のレコードのみのメーカー表示とコメントを残す
                If drData.GetValue(1) IsNot DBNull.Value Then
                    txtMemo.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(1))
                End If
                If drData.GetValue(2) IsNot DBNull.Value Then
                    txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(drData.GetValue(2))
                End If
            End If
            drData.Close()

            ' The original memo is captured after any replacement, so it matches the text the user
            ' actually sees.
            m_OrgMemo = txtMemo.Text

        Catch ex As Exception
            ' The full exception and stack trace go to the log, while the user sees only the
            ' general Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strErrMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' oleC stays Nothing if the constructor failed, so Disconnect is called only on a
            ' connection that was created.
            If oleC IsNot Nothing Then
                oleC.Disconnect()
            End If
        End Try

        ' Both flags are cleared after the Try block, even after a caught error, so the values
        ' just loaded start out as unmodified.
        m_IsModify = False
        m_IsModifyComment = False
    End Sub
#End Region

End Class
