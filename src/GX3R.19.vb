' Pulls every setting, calibration record, firmware identifier and status value from a GX3R device
' through its cradle, then replaces that device's rows in the local database and, when intTmp is
' 1, downloads its logs. getAllParameter drives the whole run: it calls the read methods one by
' one in a fixed order, and each read fills properties such as AllGasData, Point and SerialNumber
' that later steps use. A failed read sets the shared ErrorOccured flag and checks whether the
' cradle still sees the device. If the device is still there, reading goes on; if not, the rest of
' the run is skipped. ErrorOccured later decides whether the cradle is marked as failed. The
' database update runs inside one transaction, under a lock shared by every caller that locks on
' the same string literal.
Option Strict Off
Option Explicit On

Imports DockingE2.BaseDeclarations
Imports DockingE2.General
Imports DockingE2.Log

Partial Public Class GX3R
    Inherits BaseDevice
#Region "1. Variable Area"

#End Region


    ''' <summary>
    ''' Returns 0 when the run finishes and also when a lost connection cuts it short; returns -9 on
    ''' a thread abort or a database exception and -10 on any other exception. Problems with single
    ''' reads are reported only through ErrorOccured, the cradle status and the log list, never
    ''' through the return value.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        Dim intRet As Integer
        Dim msg As String
        Dim intObjectID As Integer
        Dim datSyncNext As Date
        Dim datNow As Date
        Dim strGasNameUnit As String
        Dim i As Integer
        ' Starts as Nothing so the Finally block around the database work can tell whether a
        ' connection was ever opened before it disconnects.
        Dim CON As OleDbCon = Nothing

        Try
            ' Runs first because the sensor-label loop below reads AllGasData.Read.GasName and
            ' Unit, which this call fills.
            intRet = AllGasDataRead()
            ' Every read below follows this same pattern. A nonzero result marks the run as
            ' failed, then Cradle.DeviceConnectionConfirmRead checks whether the device is still
            ' attached. The run goes on only when that check returns 0 and does not report
            ' "NOTUSED".
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                ' intRet is reused for the confirmation result, so the read's own error code is
                ' lost here. Either a failed confirmation or a "NOTUSED" answer counts as the
                ' device being gone.
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    ' Jumps to the end of the Try block and skips all later reads, the database
                    ' rewrite and the log download. The function then falls off its end and
                    ' returns 0, and ErrorOccured stays True.
                    GoTo GetEnd
                End If
            End If

            '２．ＤＢの読込
            '   ２−３．ガス名の取得
            For intObjectID = 0 To SensorCount - 1
                ' A channel with an empty gas name gets an empty label. Otherwise the label is the
                ' name followed by the unit in brackets, so name "CO" with unit "ppm" becomes
                ' "CO(ppm)". The loop covers indexes 0 through SensorCount - 1.
                If AllGasData.Read.GasName(intObjectID) <> "" Then
                    Sensor(intObjectID) = AllGasData.Read.GasName(intObjectID) & "(" & AllGasData.Read.Unit(intObjectID) & ")"
                Else
                    Sensor(intObjectID) = ""
                End If
            Next intObjectID
            ' The gas table, HC table number and alarm reads after it come after the gas names, so
            ' the per-channel data lines up with the labels just built.
            intRet = GasTable()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ReadHcTableNo()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If

            ' This result is overwritten by FirstAlarmRead on the next line without being checked,
            ' so a failure here neither sets ErrorOccured nor stops the run.
            intRet = IsobutaneTable()                '175 iso  2013/10/31
            ' The alarm and limit reads that follow (first, second, third, STEL, TWA and the three
            ' limit reads) each use the shared failure pattern on their own. A single bad alarm
            ' level does not stop the others unless the connection check also fails.
            intRet = FirstAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SecondAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ThirdAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = STELAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = TWAAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LimitAlarmRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LimitSTELRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LimitTWARead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' The calibration-related reads from here through GasCalibrationRead gather
            ' calibration concentration, limits, groups, zero handling and the last calibration
            ' and bump records, each checked on its own.
            intRet = AutoCALDensityRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LimitCalConsRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = CalGroupRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ZeroSuppressRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ZeroFollowerRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LastCalibrationRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SDMSnoRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LastBumpRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SDMSnoBumpRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = MainteDateRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ZeroCalibrationRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = GasCalibrationRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = PartsDateRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' The serial number is read here and read again near the end, where the second value
            ' is compared against SerialNo.
            intRet = SerialNumberRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ManufactureNumberRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = IRMnoRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SPENoRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LanguageRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LCDBacklightTimeRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BackLightRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' Reads 16 locale list entries, indexes 0 to 15. None of the results are checked, so
            ' errors from these calls never set ErrorOccured or end the run.
            For i = 0 To 15
                intRet = LocaleListRead(i)                    'イメージのみ　ステータスはエラーとなる
            Next
            ' LocaleRead runs after the list loop and, unlike the loop, is checked with the usual
            ' failure pattern.
            intRet = LocaleRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = DateFormatRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LCDInverseUpDownRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LCDInverseVideoRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LCDContrastRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = HCLongLifeRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = HCLongLifeDispRead()
            ' A result of -3 counts as success here, so only codes other than 0 and -3 mark the
            ' run as failed. For example, -3 passes through while -1 triggers the connection
            ' check.
            If (intRet <> 0) And (intRet <> -3) Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            '０２／０４／１１追加
            intRet = LELTypeRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SpanDispRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If

            intRet = IRUnitRead()       '175 irunit 181 2013/12/13
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = AlarmPatternRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = TWA_A1HRead()                     '175 twa1 2013/11/12
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            '01/11/06
            intRet = AlarmFunctionRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = StealthRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BuzzerRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SetConfirmationBeepRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' The same -3 allowance applies to NCItypeRead and to NCIstatusRead just below. Every
            ' other read in the sequence accepts only 0.
            intRet = NCItypeRead()
            If (intRet <> 0) And (intRet <> -3) Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = NCIstatusRead()
            If (intRet <> 0) And (intRet <> -3) Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' The reads from ManDownSettingsRead through BumpLimitChekALLRead collect the
            ' calibration and bump schedule settings. Their order follows the device's settings
            ' groups, not any dependency between them.
            intRet = ManDownSettingsRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = CalibrationIntervalRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = CalibrationReminderRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = CalibrationPeriodCheckMethodRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = CalLimitChekALLRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BumpIntervalRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BumpReminderRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BumpPeriodCheckMethodRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BumpLimitChekALLRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = NoticeRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BumpCondRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' BLERead runs before the BLE flag is tested further down. The later If BLE = 1 check
            ' depends on the value in place by then.
            intRet = BLERead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = AnyTimeIrDARead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = IDVisibleOnOffRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = LaunchBreakOnOffRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = KeySoundRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = DispSettingRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = AutoZeroRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = DemandZeroSpanFCDispRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' The user and maintenance password settings and the protection flag are read like any
            ' other parameter. Their values stay in the object's state, and nothing in this method
            ' logs them.
            intRet = UserPasswordSetRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = MaintePasswordSetRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = PasswordProtectRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = IntervalTrendCycleRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = DataLogOverwriteOnOffRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' Reads six radio-rule strings, indexes 0 to 5. A failure on one index, with the
            ' device still connected, marks the run as failed but the loop still moves on to the
            ' next index.
            For i = 0 To 5
                intRet = RadioRuleStringRead(i)
                If intRet <> 0 Then
                    ErrorOccured = True
                    intRet = Cradle.DeviceConnectionConfirmRead()
                    If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                        GoTo GetEnd
                    End If
                End If
            Next
            ' Reads three radio-rule icons, indexes 0 to 2, using the same per-index failure
            ' handling as the string loop above.
            For i = 0 To 2
                intRet = RadioRuleIconRead(i)
                If intRet <> 0 Then
                    ErrorOccured = True
                    intRet = Cradle.DeviceConnectionConfirmRead()
                    If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                        GoTo GetEnd
                    End If
                End If
            Next
            ' The device clock is read here, before DateTimeWrite near the end sets it to the PC
            ' time, so the stored value is the device's own time and not the time written back.
            intRet = DateTimeRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' Records the PC time right after the device clock read. This timestamp, not the later
            ' datNow, is what InsertDeviceLog receives.
            datSyncNext = Now()                     '時刻比較用

            ' The firmware numbers, checksums and battery reads from here on come after the clock
            ' read, so they do not shift datSyncNext.
            intRet = RomNumberRead()               'リビジョンを更新
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SUBRomNumberRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = IRRomNumberRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BLERomNumberRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SUMValueRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = SUBSUMValueRead()                     '175 subsum 2013/11/19
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = IRSUMValueRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = BatteryRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            '　すべて取得するで読み込むデータをBLE　comboの場合Onetimeに上書きする
            If BLE = 1 Then
                ' Runs only when BLE is 1 and is checked like the other reads. When BLE has any
                ' other value this step is skipped and raises no error.
                intRet = ReadBLEadvertise                               '175 ble 2013/11/26
                If intRet <> 0 Then
                    ErrorOccured = True
                    intRet = Cradle.DeviceConnectionConfirmRead()
                    If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                        GoTo GetEnd
                    End If
                End If
            End If
            intRet = IRAirRead()
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            intRet = ReadN2CalEnable()                 '175 n2cal 2013/11/26
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If

            ' intObjectID is reused as a plain index here. Channel 4, the fifth channel, is the
            ' only one checked against CheckIRLIGasNo.
            intObjectID = 4
            ' Builds one string from the channel's gas name, unit, full scale and decimal point.
            ' CheckIRLIGasNo then tests that string.
            strGasNameUnit = g_ClsOther.GasNameAndUnitStr(AllGasData.Read.GasName(intObjectID), AllGasData.Read.Unit(intObjectID), AllGasData.Read.FullScale(intObjectID), Point.Read.Point(intObjectID))
            ' EXTRA2LI is called only when the check returns exactly 1. Any other return value
            ' leaves the channel data as it is.
            If CheckIRLIGasNo(strGasNameUnit) = 1 Then EXTRA2LI()

            ' The results of these five calls are overwritten one after another and never checked,
            ' so they cannot set ErrorOccured or end the run.
            intRet = InitialGoRead()                     '171追加　初期操作監視
            intRet = ReadBLEsuspendON()                     '175 2013/11/19
            intRet = ReadGasTableVer()                     '175 2013/11/19
            intRet = ReadGasTableSUM()                     '175 2013/11/21
            intRet = ReadBuzzerSilence()                     '180 2014/12/02

            ' Reads the serial number again after all other reads. It must succeed or pass the
            ' connection check before the comparison below can use SerialNumber.Read.
            intRet = SerialNumberRead()                 'ポートビットのチェックおよびDBの情報に誤りあり場合
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If
            ' If the serial number on the device does not match SerialNo, the run is marked as
            ' failed but still continues. The database rows are still rewritten, and the cradle is
            ' set to failure later on.
            If SerialNo <> SerialNumber.Read Then ErrorOccured = True
            datNow = Now()
            ' Sets the device clock to the PC's current time. A failure here follows the usual
            ' pattern, and a lost connection skips the database rewrite.
            intRet = DateTimeWrite(datNow)         '現在時刻をセット
            If intRet <> 0 Then
                ErrorOccured = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse (intRet = 0 AndAlso Cradle.DeviceConnectionConfirm.Read = "NOTUSED") Then
                    GoTo GetEnd
                End If
            End If

            Try
                ' SyncLock on a string literal: in .NET, identical literals are interned to one
                ' object. Every block that locks on this same literal therefore shares one lock,
                ' which lets only one device's database rewrite run at a time. The lock is
                ' released even when an exception leaves the block.
                SyncLock "<DB_PASSWORD>"
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start getAllParameter " & SerialNo)
                    ' The connection opens inside the lock, so two devices never hold open
                    ' transactions on the data file at the same moment.
                    CON = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
                    ' Starts the transaction. It makes the seven deletes, InsertDeviceLog and the
                    ' commit one unit, and the generic exception handler rolls it back.
                    CON.BeginTrans()
                    Try
                        ' Deletes this device's rows, keyed on ID, from IDS, SETUP2012,
                        ' FACTORY2012, PORT, OTHER2012, TABLE_DATA2012 and INTERNAL2012 before
                        ' InsertDeviceLog runs. The ID value is added directly into the SQL text.
                        msg = "DELETE"                                      'はじめにすべてのDMS情報削除
                        msg = msg & " FROM IDS"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM SETUP2012"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM FACTORY2012"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM PORT"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM OTHER2012"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM TABLE_DATA2012"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        msg = "DELETE"
                        msg = msg & " FROM INTERNAL2012"
                        msg = msg & " WHERE ID = " & ID
                        CON.ExecuteSql(msg)

                        ' InsertDeviceLog gets the open connection and datSyncNext. The commit
                        ' only happens after it returns without throwing.
                        InsertDeviceLog(0, ID, CON, datSyncNext)
                        ' ErrorOccured may have been set by any failed read, by the serial
                        ' mismatch or by the clock write. If so, the cradle status becomes
                        ' STS_FAILURE and Message598 is logged with the trimmed serial number, yet
                        ' the data is still committed.
                        If ErrorOccured Then
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, msg)
                        End If
                        ' Message100 is logged for this serial number whether or not ErrorOccured
                        ' is set, so a failed run logs both messages.
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, msg)
                        ' Commits only when every delete, InsertDeviceLog and the logging above it
                        ' ran without an exception.
                        CON.CommitTrans()
                    Catch eTAE As Threading.ThreadAbortException
                        'スレッドの強制終了時の例外は、いったん受ける
                    Catch ex As Exception
                        ' Any other exception inside the transaction is logged with its stack
                        ' trace, rolled back and reported as Message568. The method then returns
                        ' -9, and the Finally block still disconnects.
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                        CON.RollbackTrans()
                        msg = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, msg)
                        ' Returning here skips the "SyncLock end" log line and the log download.
                        ' The lock is still released and the connection still closed.
                        Return -9
                    End Try
                    ' This closing log line is written only when the transaction block ends
                    ' normally.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end getAllParameter " & SerialNo)
                End SyncLock
            Finally
                ' Runs on every exit from the lock block, including the Return -9 above and a
                ' thread abort. The connection is closed and cleared whether the transaction was
                ' committed, rolled back or left open.
                If CON IsNot Nothing Then
                    CON.Disconnect()
                    CON = Nothing
                End If
            End Try

            ' The log download runs only when intTmp is 1, and only after the database rewrite has
            ' finished. A jump to GetEnd or an early return skips it. The result of DownloadLogs
            ' is not used for the return value.
            If intTmp = 1 Then
                datetimeTmp = Now()
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & Now)                 '冗長
                intRet = DownloadLogs()
                Dim tsTMP As TimeSpan = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & Now)                 '冗長
                ' Shows only the minutes and seconds parts of the elapsed TimeSpan. A download of
                ' 1 hour 2 minutes 5 seconds is logged as "02:05", because the hour part is
                ' dropped.
                g_AppLog.WriteLine(AppLog.EnumLogMode.INFORMATION, "Download DM->PC (" & Trim(SerialNo) & ") " & Format(tsTMP.Minutes, "00") & ":" & Format(tsTMP.Seconds, "00"))
            End If
' Target of every GoTo above. Reaching it simply ends the Try block, so an interrupted run returns
' the same 0 as a completed one.
GetEnd:

        Catch eTAE As Threading.ThreadAbortException
            ' A thread abort that the inner catch received is raised again at the end of that
            ' catch, so it also arrives here. Message571 is logged with String171, and the method
            ' returns -9.
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, msg)
            Return -9
        Catch ex As Exception
            ' Any other exception outside the transaction, such as one thrown by a read method, is
            ' logged with its stack trace, reported as Message000 and returned as -10.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
            Return -10
        End Try

    End Function


End Class
