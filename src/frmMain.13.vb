' Runs one bump (concentration check) step for a docked device against the gas cylinder at index
' cylinderCnt. The cylinder's gas map in dev.Item holds one '1' or '0' character per sensor. When
' any sensor uses the cylinder, Bump does one of two things. With UseBumpFunc it has the device
' run its own bump; otherwise it reads the current concentrations. It then judges each sensor,
' stores the results in the device buffers and writes history and PORT records through logOleDB.
' When no sensor uses the cylinder, it only waits for timeoutDTAir before switching the valve pump
' off and asking RemainAirRefresh whether air flushing remains.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.Data.OleDb


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region "基本動作関連"

    '**********************************************
    '機能：濃度チェックを行う
    '返り値：なし    
    '**********************************************
    Public Sub Bump(ByVal dev As BaseDevice, ByVal cylinderCnt As Short, ByVal datRow As DataRow, ByVal logOleDB As OleDbCon, ByVal calDatePc As Date, ByVal testDate As Date, ByVal timeoutDTAir As Date, ByRef doneBump As Boolean, ByRef remain As Boolean)
        ' Return code of each device command; any non-zero value is treated as a command failure
        ' and raised.
        Dim fncret As Integer
        Dim Messe As String
        ' Per-sensor target concentrations passed to a GX-3R bump; -1 marks a sensor that is not
        ' tested with this cylinder.
        Dim RangeH() As Single
        Dim BumpExecFlag() As Boolean
        Dim scn As Integer
        Dim s_tmpBumpGas As String
        Dim judge As Integer
        Dim range As Single
        Dim tmpBumpGas As String
        Dim BumpPass As Single
        Dim BumpLimit As Single
        Dim m_after As Single
        Dim Lower As Single
        Dim Upper As Single
        Dim ORACMSRs As System.Data.Common.DbDataReader
        Dim SQL As String
        Dim dt As Date
        Try
            ' IsFail is cleared on each call and set again only when a sensor fails in this call,
            ' whereas BumpIsFail is never cleared here and so accumulates across cylinders.
            dev.IsFail = False
            ' Works only while the device is in Bump status with err = 0 and at least one '1' in
            ' this cylinder's gas map, so a device whose err was set by an earlier failed step is
            ' skipped on later calls.
            If dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev.Item(cylinderCnt - 1), "1") <> 0 And dev.err = 0 Then
                '濃度チェック用ボンベを接続
                If UseBumpFunc(dev) Then
                    ' Arrays are zero-based per sensor while scn runs from 1 to SensorCmdCount,
                    ' hence the scn - 1 indexing throughout.
                    ReDim RangeH(dev.SensorCmdCount - 1)
                    ReDim BumpExecFlag(dev.SensorCmdCount - 1)
                    For scn = 1 To dev.SensorCmdCount
                        If Mid(dev.Item(cylinderCnt - 1), scn, 1) = "1" Then
                            ' A sensor gets a target only when the cylinder is neither 'N2(CO2
                            ' 0ppm)' nor 'STD=N2(0)' and existN2inSTD finds no nitrogen for it;
                            ' for an 'N2(CO2 0ppm)' cylinder without STD nitrogen, RangeH keeps
                            ' its default 0.
                            If InStr(CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), "N2(CO2 0ppm)") = 0 AndAlso dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName") <> "STD=N2(0)" AndAlso Not existN2inSTD(dev.Item(cylinderCnt - 1), CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), scn) Then
                                ' Builds a column name from the sensor's gas name, unit code,
                                ' auto-calibration concentration and point, then sameGasCol maps
                                ' it to the matching column in datRow.
                                s_tmpBumpGas = g_ClsOther.GasNameAndUnitStr(Trim(dev.Name.Read.Data(scn - 1)) _
                                                                            , g_ClsOther.CodeUnitStr(dev.Unit.Read.Data(scn - 1)) _
                                                                            , dev.AutoCALDensity.Read.SensorValue(scn - 1) _
                                                                            , dev.Point.Read.Point(scn - 1))
                                s_tmpBumpGas = sameGasCol(datRow, s_tmpBumpGas)
                                If dev.Model = "GX-3R" OrElse dev.Model = "GX-3R Pro" Then
                                    ' For GX-3R models the cylinder concentration is multiplied by
                                    ' the getRangeFc factor for this gas and unit, then
                                    ' DigitToFormat applies the digit setting the device reports
                                    ' for the sensor.
                                    RangeH(scn - 1) = CSng(datRow(s_tmpBumpGas) * g_Setting.getRangeFc(dev.Name.Read.Data(scn - 1), g_ClsOther.CodeUnitStr(dev.Unit.Read.Data(scn - 1)), datRow(s_tmpBumpGas)))
                                    RangeH(scn - 1) = g_ClsOther.DigitToFormat(RangeH(scn - 1), dev.Digit.Read.Data(scn - 1), False)
                                Else
                                    RangeH(scn - 1) = CSng(datRow(s_tmpBumpGas))
                                End If
                                BumpExecFlag(scn - 1) = True
                            Else
                                If dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName") = "STD=N2(0)" OrElse existN2inSTD(dev.Item(cylinderCnt - 1), CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), scn) Then
                                    RangeH(scn - 1) = -1
                                    BumpExecFlag(scn - 1) = False
                                End If
                            End If
                        Else
                            RangeH(scn - 1) = -1
                            BumpExecFlag(scn - 1) = False
                        End If
                    Next scn
                    ' A GX-3R on a cradle with more than one solenoid runs no bump for a nitrogen
                    ' zero cylinder ('N2(CO2 0ppm)', or 'N2(0)' with gas map '00001'); only a
                    ' debug line is printed and fncret stays 0.
                    If dev.Model = "GX-3R" OrElse dev.Model = "GX-3R Pro" Then
                        If (InStr(CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), "N2(CO2 0ppm)") > 0 OrElse (InStr(CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), "N2(0)") > 0 AndAlso dev.Item(cylinderCnt - 1) = "00001")) AndAlso dev.Cradle.SolenoidCount > 1 Then
                            Debug.Print("bump ExecN2Cal GASMAP=" & dev.Item(cylinderCnt - 1))
                        Else
                            '通常の濃度チェック動作実行
                            Messe = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message067"), Trim(dev.SerialNo), "", "")
                            'ログ取込
                            WriteLogList(LOG1, Messe)
                            ' The GX-3R overload receives the target array so the instrument can
                            ' judge each sensor against RangeH itself; other models run BumpExec
                            ' without targets.
                            fncret = CType(dev, GX3R).BumpExec(RangeH)
                        End If
                    Else
                        Messe = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message067"), Trim(dev.SerialNo), "", "")
                        'ログ取込
                        WriteLogList(LOG1, Messe)
                        fncret = dev.BumpExec
                    End If
                    ' Setting dev.err before raising lets the Catch below recognise
                    ' ERR_DEVICE_COMMAND and leave err as ERR_COMMAND instead of ERR_BUMP.
                    If fncret <> 0 Then
                        Messe = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(LOG1, Messe)
                        'エラーフラグをセットし終了する
                        dev.err = ERR_COMMAND
                        Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                    End If
                    dev.setHeaderBuffer()
                    ' History is stamped with the execution date the device returned for its first
                    ' sensor, not with the PC test date.
                    dev.setHistBuffer(dev.BumpResult.Read.execDate(0))
                Else
                    ' Without an on-device bump function, only the current concentrations are read
                    ' here and the PC judges them in the loop below; 'N2(CO2 0ppm)' cylinders are
                    ' not read.
                    If InStr(CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), "N2(CO2 0ppm)") = 0 Then
                        '校正前濃度を取得
                        Messe = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message067"), Trim(dev.SerialNo), "", "")
                        'ログ取込
                        WriteLogList(LOG1, Messe)
                        fncret = dev.NowDensityValueRead
                        If fncret <> 0 Then
                            Messe = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(LOG1, Messe)
                            'エラーフラグをセットし終了する
                            dev.err = ERR_COMMAND
                            Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                        End If
                        dev.setHeaderBuffer()
                        ' History on this path uses the testDate passed in by the caller.
                        dev.setHistBuffer(testDate)
                    End If
                End If
                ' Judging and record keeping are skipped for 'N2(CO2 0ppm)' cylinders; for GX-3R
                ' models that case goes to the ElseIf below, which only makes sure the valve pump
                ' is on.
                If InStr(CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), "N2(CO2 0ppm)") = 0 Then
                    ' Did is set before any sensor is judged, so it stays true even if a later
                    ' device command raises.
                    dev.Did = True
                    For scn = 1 To dev.SensorCmdCount
                        If Mid(dev.Item(cylinderCnt - 1), scn, 1) = "1" Then
                            If Not existN2inSTD(dev.Item(cylinderCnt - 1), CStr(dtbSolenoidAndGas.Rows(cylinderCnt - 1).Item("CylinderName")), scn) Then
                                If UseBumpFunc(dev) Then
                                    '判定
                                    If dev.BumpResult.Read.judge(scn - 1) = PASS Then
                                        judge = SUCCESS
                                        If Not dev.BumpIsFail Then dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                    Else
                                        judge = FAIL
                                        dev.BumpIsFail = True
                                        dev.IsFail = True
                                        dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                    End If
                                    dev.setBumpBuffer(scn - 1, dev.BumpResult.Read.result(scn - 1), dev.BumpResult.Read.test(scn - 1), judge)
                                Else
                                    ' The target for PC-side judging is recomputed as for RangeH,
                                    ' but without digit formatting and for this sensor only.
                                    tmpBumpGas = g_ClsOther.GasNameAndUnitStr(Trim(dev.Name.Read.Data(scn - 1)) _
                                                                              , g_ClsOther.CodeUnitStr(dev.Unit.Read.Data(scn - 1)) _
                                                                              , dev.AutoCALDensity.Read.SensorValue(scn - 1) _
                                                                              , dev.Point.Read.Point(scn - 1))
                                    tmpBumpGas = sameGasCol(datRow, tmpBumpGas)
                                    If dev.Model = "GX-3R" OrElse dev.Model = "GX-3R Pro" Then
                                        range = CSng(datRow(tmpBumpGas) * g_Setting.getRangeFc(dev.Name.Read.Data(scn - 1), g_ClsOther.CodeUnitStr(dev.Unit.Read.Data(scn - 1)), datRow(tmpBumpGas)))
                                    Else
                                        range = CSng(datRow(tmpBumpGas))
                                    End If

                                    ' m_after is tested before this sensor's reading is taken, so
                                    ' it holds the previous sensor's reading, or zero for the
                                    ' first one; a match with 56797 marks the sensor FAIL and
                                    ' skips its buffer and LastBump updates.
                                    If m_after = 56797 Then
                                        judge = FAIL
                                        dev.BumpIsFail = True
                                        dev.IsFail = True
                                        dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                    Else
                                        ' Fast bump on a GX-3R uses the value the device kept
                                        ' (KeepValue) and a fixed 50 percent tolerance instead of
                                        ' the configured threshold.
                                        If g_Setting.FastBump AndAlso (dev.Model = "GX-3R" Or dev.Model = "GX-3R Pro") Then
                                            m_after = dev.KeepValue.Read.SensorValue(scn - 1)

                                            BumpPass = 50
                                            ' For non-PPM sensors the tolerance is half the
                                            ' cylinder value: range 50 gives Lower 25, so a
                                            ' reading of 30 (difference 20) passes and 20
                                            ' (difference 30) fails.
                                            If dev.SensorType.Read.Type(scn - 1) <> PPM Then
                                                'Bump用酸素判定値算出(LEL) 正常値時ガス校正
                                                Lower = CSng(range * (BumpPass / 100))
                                                Upper = CSng(range * (BumpPass / 100))

                                                If Math.Abs(range - m_after) <= Lower Then
                                                    judge = SUCCESS
                                                    If Not dev.BumpIsFail Then dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                                Else
                                                    judge = FAIL
                                                    dev.BumpIsFail = True
                                                    dev.IsFail = True
                                                    dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                                End If
                                            Else
                                                'Bump用酸素判定値算出(ppm) 正常値時大気中の酸素含有量
                                                Lower = CSng((20.9 - range) * (BumpPass / 100))
                                                Upper = CSng(20.9 - (20.9 - range) * (BumpPass / 100))

                                                ' For PPM-type sensors the tolerance is half the
                                                ' distance from 20.9 down to the cylinder value:
                                                ' range 18 gives Lower 1.45, so a reading of 17
                                                ' passes and 16 fails.
                                                If Math.Abs(range - m_after) <= Lower Then
                                                    judge = SUCCESS
                                                    If Not dev.BumpIsFail Then dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                                Else
                                                    judge = FAIL
                                                    dev.BumpIsFail = True
                                                    dev.IsFail = True
                                                    dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                                End If
                                            End If

                                            ' After a fast-bump judgement the valve pump is
                                            ' switched on, but only if the device reports no state
                                            ' for it (NODATA).
                                            If dev.BalvePomp.Read = NODATA Then
                                                fncret = dev.BalvePompWrite([ON])
                                                If fncret <> 0 Then
                                                    Messe = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(LOG1, Messe)
                                                    'エラーフラグをセットし終了する
                                                    dev.err = ERR_COMMAND
                                                    Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                                                End If
                                            End If
                                        Else
                                            ' The normal path judges the concentration read by
                                            ' NowDensityValueRead above; the tolerance comes from
                                            ' the device's bump condition when its bump function
                                            ' is ON, otherwise from the global BumpTestThreshold.
                                            m_after = dev.NowDensityValue.Read.SensorValue(scn - 1)
                                            If dev.BumpFunc.Read = [ON] Then
                                                BumpPass = dev.BumpCond.threshold
                                            Else
                                                BumpPass = g_Setting.BumpTestThreshold
                                            End If
                                            If dev.SensorType.Read.Type(scn - 1) <> PPM Then
                                                ' With BumpPass 30 and range 100 the limit is 30, so
                                                ' readings from 70 to 130 pass; PPM-type sensors use
                                                ' the same distance-from-20.9 rule as the fast path.
                                                BumpLimit = range * (BumpPass / 100)
                                            Else
                                                BumpLimit = CSng((20.9 - range) * (BumpPass / 100))
                                            End If

                                            If Math.Abs(range - m_after) <= BumpLimit Then
                                                '判定PASS
                                                judge = SUCCESS
                                                If Not dev.BumpIsFail Then dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                            Else
                                                'フェール判定
                                                judge = FAIL
                                                dev.BumpIsFail = True
                                                dev.IsFail = True
                                                dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                            End If
                                        End If

                                        ' The reading and the cylinder value are stored with the
                                        ' judgement for this sensor.
                                        dev.setBumpBuffer(scn - 1, m_after, range, judge)

                                        ' A pass records calDatePc, the reading as Before and the
                                        ' cylinder value as After as this sensor's latest bump.
                                        If judge = SUCCESS Then
                                            '次回濃度校正日時に保存
                                            dev.LastBump.Read.CalDate(scn - 1) = calDatePc
                                            dev.LastBump.Read.Before(scn - 1) = m_after
                                            dev.LastBump.Read.After(scn - 1) = range
                                        ElseIf judge = FAIL Then
                                            ' A fail restores the sensor's previous latest-bump
                                            ' values from this device's PORT row, using the
                                            ' BUMP_DATE, BUMP_RESULT and BUMP_CONCENTRATION
                                            ' columns numbered by scn.
                                            SQL = "SELECT "
                                            SQL = SQL & "BUMP_DATE" & CStr(scn) & ","
                                            SQL = SQL & "BUMP_RESULT" & CStr(scn) & ","
                                            SQL = SQL & "BUMP_CONCENTRATION" & CStr(scn)
                                            SQL = SQL & " FROM PORT"
                                            SQL = SQL & "  WHERE ID = " & CStr(dev.ID)
                                            ORACMSRs = logOleDB.SelectSql(SQL)
                                            Call ORACMSRs.Read()
                                            ' DBNull values become the initial date or zero, so a
                                            ' sensor with no earlier bump gets empty values rather
                                            ' than an error.
                                            dev.LastBump.Read.CalDate(scn - 1) = g_ClsStringHandler.DBNull2InitialDate(ORACMSRs.GetValue(0))
                                            dev.LastBump.Read.Before(scn - 1) = g_ClsStringHandler.DBNull2Zero(ORACMSRs.GetValue(1))
                                            dev.LastBump.Read.After(scn - 1) = g_ClsStringHandler.DBNull2Zero(ORACMSRs.GetValue(2))
                                            ORACMSRs.Close()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' Fast-bump results are recorded on the GX-3R once, after every sensor has
                    ' been judged.
                    If g_Setting.FastBump AndAlso (dev.Model = "GX-3R" Or dev.Model = "GX-3R Pro") Then
                        CType(dev, GX3R).FastBumpRecord(dt)
                    End If

                    ' One history insert covers all sensors of this cylinder, keyed by the cradle
                    ' serial number and calDatePc.
                    dev.InsertBumpHist(logOleDB, dev.Cradle.SerialNumber.Read, calDatePc)

                    ' For these models with an on-device bump, the latest bump results are read
                    ' back from the device so its buffers match what the device stored.
                    If (dev.Model = "GX-2012" Or dev.Model = "GX-2009" Or dev.Model = "GP-03" Or dev.Model = "HS-03" Or dev.Model = "CO-03" Or dev.Model = "OX-03" Or dev.Model = "GX-3R" Or dev.Model = "GX-3R Pro") AndAlso UseBumpFunc(dev) Then        '<----Bump結果をDPに取得可能---
                        'ポートNo11,12,13のバッファに書き込む処理
                        fncret = dev.LastBumpRead
                        If fncret <> 0 Then
                            Messe = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(LOG1, Messe)
                            'エラーフラグをセットし終了する
                            dev.err = ERR_COMMAND
                            Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                        End If
                    Else

                    End If

                    ' PORT is updated after every sensor's LastBump values are final, and only
                    ' then is doneBump reported to the caller.
                    dev.UpdatePortBump(logOleDB)
                    doneBump = True
                ElseIf dev.Model = "GX-3R" Or dev.Model = "GX-3R Pro" Then
                    ' For a GX-3R with an 'N2(CO2 0ppm)' cylinder nothing is judged; the valve
                    ' pump is switched on only when its state reads NODATA, and doneBump is left
                    ' unchanged.
                    If dev.BalvePomp.Read = NODATA Then
                        fncret = dev.BalvePompWrite([ON])
                        If fncret <> 0 Then
                            Messe = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(LOG1, Messe)
                            'エラーフラグをセットし終了する
                            dev.err = ERR_COMMAND
                            Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                        End If
                    End If
                End If
            ElseIf dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev.Item(cylinderCnt - 1), "1") = 0 And dev.err = 0 Then
                ' A valve pump that is on keeps running until timeoutDTAir. remain is True while
                ' waiting, and after switch-off RemainAirRefresh sets it. If the pump is not on,
                ' remain keeps the caller's value.
                If dev.BalvePomp.Read = 1 Then
                    If Now >= timeoutDTAir Then
                        fncret = dev.BalvePompWrite(OFF)
                        If fncret <> 0 Then
                            Messe = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(LOG1, Messe)
                            'エラーフラグをセットし終了する
                            dev.err = ERR_COMMAND
                            Err.Raise(ERR_DEVICE_COMMAND, , Messe)
                        End If
                        remain = RemainAirRefresh(cylinderCnt, BaseDevice.EnumStatus.Bump)
                    Else
                        remain = True
                    End If
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            ' Device command errors have already set dev.err and logged Message061, so only other
            ' exceptions are written to the app log and mark the device ERR_BUMP; a
            ' ThreadAbortException is caught above without any action.
            If Err.Number <> ERR_DEVICE_COMMAND Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                dev.err = ERR_BUMP
                dev.ErrDescription = "6973:ExecuteBump() " & ex.Message
            End If
        End Try
    End Sub
#End Region
End Class
