' Models a five-sensor GX-3R detector reached through a cradle serial link: the constructor sizes
' the per-sensor arrays, seeds placeholder values and sets the flash region layout, and the rest
' exchanges framed commands with the device. MakeCmdStrAndSendCmdStr builds a text frame, sends it
' through Cradle.SendCommand, checks header, checksum and status character, and retries up to
' g_Setting.MaxRetry times. SendStrReceiveBin sends the same kind of frame but takes back a
' fixed-length byte reply, and sends an "RC" command after a timeout. AllGasDataRead uses the text
' path to fetch every sensor's gas definition and spreads each fixed-width record over several
' parallel per-sensor Read arrays. g_MainForm.SetPortSignal is True only while a send is in
' progress, and failures are logged to both g_AppLog and the main form's log list.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports DockingE2.General
Partial Public Class GX3R
    Inherits DockingE2.BaseDevice
    ''
    Private mError As Boolean
    ''
    Private Const DEC_LEN As Integer = 8
    ''
    Friend Const ACCEL_AD_LIMIT = 200               'V.2.0.4 3x3角度センサー追加対応（バンプテスト時の傾斜制限値）
    ''
    Friend mBinDumpPath As String    '_CP8_        '_CP5_, 20150723# _LG8_
    ''
    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' VB array bounds are upper bounds, so GasLists and tmpGasLists have six entries each (indices
    ''' 0 to 5), as do TimeCount and the three SDM arrays below.
    ''' </summary>
    Friend GasLists(5) As GasIntervalListDataType
    Private tmpGasLists(5) As GasIntervalListDataType
    ''' <summary>
    ''' Holds 2049 event slots (0 to 2048); GasDatas below likewise holds 1025.
    ''' </summary>
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(5) As Long
    Private cntEvent As Integer
    Private curDate As DateTime
    Private mUnitEventCount As Long
    Private mEventCount As Long
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long
    ''' <summary>
    ''' Two-dimensional: 7 rows (0 to 6) by 513 columns (0 to 512).
    ''' </summary>
    Friend GasDataHist(6, 512) As GasHistoryValuesType
    Private SettingDatas(512) As ChangeSettingType
    Private mSettingCnt As Long
    ''' <summary>
    ''' Five channels (0 to 4) by 31 entries (0 to 30); the constructor fills only column 0 of each
    ''' channel with placeholder values.
    ''' </summary>
    Friend LIData(4, 30) As LIType
    Protected m_TableNo(4) As Integer
    ''' <summary>
    ''' 31 flags indexed 0 to 30; the constructor sets entries 1, 7 and 11 to 1 and all others to 0.
    ''' </summary>
    Friend LP_IsobutaneNO(30) As Integer
    Private m_lastinterval As LastIDType
    Private m_SDMMailBump(5) As SDMMail
    Private m_SDMMailCal(5) As SDMMail
    Private m_SDMCal(5) As SDMCalCertificate
    '
    Protected m_startTime As Date
    '
    Protected m_HcTableNo As Integer                                            '2016.01.26 e2
    Protected m_ThirdAlarm As BaseCommunication.StructureCommandResponse2       '2016.01.26 e2
    Protected m_LimitAlarm As BaseCommunication.StructureCommandResponse5       '2018.04.19 limit alarm
    Protected m_LimitSTEL As BaseCommunication.StructureCommandResponse5        '2018.09.25 limit stel
    Protected m_LimitTWA As BaseCommunication.StructureCommandResponse5         '2018.09.25 limit twa
    Protected m_LimitCalCons As BaseCommunication.StructureCommandResponse5     '2018.09.25 limit calibration concentration    
    '
    Protected m_CalGroup(4) As Integer                                          '2016.01.26 e2
    Protected m_SDMSno(4) As String
    Protected m_SDMSnoBump(4) As String
    Protected m_MainteDate(4) As String
    Protected m_PartsDate(5) As String
    Protected m_IRMno As String
    Protected m_SPENo As BaseCommunication.StructureCommandResponse9            '2018.04.19 n2
    Protected m_BackLight As BaseCommunication.StructureCommandResponse4        '2016.01.26 e2
    ''' <summary>
    ''' Starts as a 16-character string of spaces rather than Nothing, so string operations on it
    ''' work before any value is read from the device.
    ''' </summary>
    Protected m_LangFlag As String = VB.Space(16)
    '2016-07-21 start
    Protected m_Locale As BaseCommunication.StructureCommandResponse4           '2016.01.26 e2
    Protected m_DateFormat As BaseCommunication.StructureCommandResponse4       '2016.01.26 e2  '2017.10.03
    Protected m_LCDInverseUpDown As BaseCommunication.StructureCommandResponse4 '2016.01.26 e2
    Protected m_LCDInverseVideo As BaseCommunication.StructureCommandResponse4  '2016.01.26 e2

    Protected m_HCLongLifeDisp As BaseCommunication.StructureCommandResponse4   '2018.04.17 longlife disp
    Protected m_HCLongLife As BaseCommunication.StructureCommandResponse4       '2017.12.18 longlife 

    Protected m_LELType As BaseCommunication.StructureCommandResponse4          '2018.04.17
    Protected m_SpanDisp As BaseCommunication.StructureCommandResponse4         '2018.09.25 span disp
    Protected m_IRUnit As BaseCommunication.StructureCommandResponse4           '2018.09.25 ir unit
    Protected m_TWA_A1H As BaseCommunication.StructureCommandResponse4          '2018.09.25 twa for a1h
    Protected m_AlarmFunction As BaseCommunication.StructureCommandResponse4     '2018.09.25 alarm function: normal or 2fer
    ''' <summary>
    ''' These small arrays are allocated at declaration with fixed lengths: m_Stealth and
    ''' m_SetConfirmationBeep have two elements and m_ManDownSettings has five.
    ''' </summary>
    Protected m_Stealth() As Integer = New Integer(1) {}
    Protected m_buzzer As Integer
    Protected m_SetConfirmationBeep() As Integer = New Integer(1) {}
    Protected m_ManDownSettings() As Integer = New Integer(4) {} 'モード設定：Mode, 静止時感度Stop, 警報感度Run1, 警報感度Run2, テスト時傾斜制限 'V.2.0.4 3x3角度センサー対応
    Private m_CalLimitChekALL As Short = 0
    '
    Protected m_BumpReminder As BaseCommunication.StructureCommandResponse4       '2016.01.26 e2
    '
    Protected m_BumpPeriodCheckMethod As BaseCommunication.StructureCommandResponse4      '2018.04.27
    Private m_BumpLimitChekALL As Short = 0    'V.2.0.4 3x3角度センサー対応
    '
    Protected m_Notice() As Integer = New Integer(3) {}
    Private m_BLE As Short                              '2017.01.26 e2  '2017.02.15 e2 Not used in r508
    Private m_AnyTimeIrDA As Short		                '2017.01.26 e2  '2017.02.15 e2 Not used in r508
    Protected m_KeySound As BaseCommunication.StructureCommandResponse4          '2016.01.26 e2   '2017.10.03
    Protected m_DispSetting As BaseCommunication.StructureCommandResponse4          '2016.01.26 e2   '2017.10.03

    '2016-07-21 end
    Protected m_UserPasswordOnOff As BaseCommunication.StructureCommandResponse4 '2016.01.26 e2
    Protected m_UserPassword As BaseCommunication.StructureCommandResponse9      '2016.01.26 e2
    Protected m_MaintePasswordOnOff As BaseCommunication.StructureCommandResponse4   '2016.01.26 e2
    Protected m_MaintePassword As BaseCommunication.StructureCommandResponse9    '2016.01.26 e2
    Protected m_PasswordProtectOnOff As BaseCommunication.StructureCommandResponse4   '2017.01.26 e2   '2017.10.03
    ''' <summary>
    ''' Six response structures, indices 0 to 5; m_RadioRuleIcon below has three integers.
    ''' </summary>
    Protected m_RadioRuleString(5) As BaseCommunication.StructureCommandResponse9    '2016.01.26 e2
    Protected m_RadioRuleIcon() As Integer = New Integer(2) {}
    Protected m_SUBRomNumber As BaseCommunication.StructureCommandResponse9      '2016.01.26 e2
    Protected m_IRRomNumber As BaseCommunication.StructureCommandResponse9       '2016.01.26 e2
    Protected m_BLERomNumber As BaseCommunication.StructureCommandResponse9       '2017.01.26 e2  '2017.02.15 e2 Not used in r508
    Protected m_SUBSUMValue As BaseCommunication.StructureCommandResponse9       '2016.01.26 e2
    Protected m_IRSUMValue As BaseCommunication.StructureCommandResponse9        '2016.01.26 e2
    Protected m_N2CalEnable As Boolean
    Protected m_N2CalResult As Integer = -1
    Protected m_AlarmCheck As BaseCommunication.StructureCommandResponse29 '2018.01.16 e2
    '
    Protected m_BLEadvertise As Integer                                 '2017.02.15 e2  Not used in r508
    Protected m_IRAir As Integer                                        '2017.02.15 e2
    Private m_OI() As Short = New Short(1) {}
    Protected m_BLEsuspendON As Integer                                 '2017.02.15 e2  Not used in r508
    '
    Protected m_BuzzerSilence As Integer                                               '2017.11.09 e2    '2017.11.28
    Protected m_GasTableVer As String                                               '2017.11.24
    Protected m_GasTableSUM As String                                               '2017.11.24
    Protected m_NCItype As Integer                                               '2018.04.17
    Protected m_ClearNCI As String                                               '2018.04.18
    Protected m_NCIstatus As String                                               '2018.04.18
    '
    Private m_ErrorOccured As Boolean                           '2016.01.26 e2
    Protected m_AlarmCheckIsFail As Boolean                                 '2004.12.22

    '
    Public Sub New()
        MyBase.New()
        ' Captured once here and exposed unchanged through StartTime.
        Me.m_startTime = Now
        ' All three sensor counts are 5, and most ReDims below use SensorCmdCount - 1, giving
        ' indices 0 to 4.
        Me.m_SensorCount = 5
        Me.m_SensorCmdCount = 5
        Me.m_SensorDataCount = 5
        Me.m_Model = "GX-3R"
        ReDim Me.m_Sensor(Me.m_SensorCmdCount - 1)
        ReDim Me.m_Point.Read.Point(Me.SensorCmdCount - 1)
        ReDim Me.m_unit.Read.Data(Me.SensorCmdCount - 1)                '2016.01.26 e2
        ReDim Me.m_SensorType.Read.Type(Me.SensorCmdCount - 1)
        ReDim Me.m_name.Read.Data(Me.SensorCmdCount - 1)
        ReDim Me.m_FullScale.Read.Data(Me.SensorCmdCount - 1)
        ReDim Me.m_digit.Read.Data(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Read.SensorValue(7)  '0 ~ 7を使用 '_MN20_
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.SDMsno(Me.SensorCmdCount - 1)
        ' Nine slots (0 to 8), sized independently of the five sensors.
        ReDim Me.m_GasCalibration.Read.SensorValue(8)                       '2016.01.26 e2
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.judge(Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.result(Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.test(Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.execDate(Me.SensorCmdCount - 1)
        ' 1024 / 8 is floating-point division giving 128, so the bound is 127 and each list holds
        ' 128 entries; Option Strict Off permits the implicit conversion of the bound.
        ReDim Me.m_StationID.Read.List(1024 / 8 - 1)
        ReDim Me.m_UserID.Read.List(1024 / 8 - 1)
        ReDim Me.m_GasCombination.Read.Sensor(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCombination.keep.Sensor(Me.SensorCmdCount - 1)
        '
        ReDim Me.m_FirstAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_FirstAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        '2016.01.26 e2
        ReDim Me.m_ThirdAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_ThirdAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        '2016.01.26 e2
        ReDim Me.m_STELAlarm.Read.SensorValue(Me.SensorCmdCount - 1)        '_AF00810_
        ReDim Me.m_STELAlarm.Write.SensorValue(Me.SensorCmdCount - 1)       '_AF00810_
        ReDim Me.m_TWAAlarm.Read.SensorValue(Me.SensorCmdCount - 1)         '_AF00810_
        ReDim Me.m_TWAAlarm.Write.SensorValue(Me.SensorCmdCount - 1)        '_AF00810_

        'default値ロード        2004.08.24
        ReDim Me.m_AutoCALDensity.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_NowDensityValue.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_KeepValue.Read.SensorValue(Me.SensorCmdCount - 1)

        ReDim Me.m_LimitAlarm.Under.SensorValue(Me.SensorCmdCount - 1)      '2018.04.19 limit alarm
        ReDim Me.m_LimitAlarm.Upper.SensorValue(Me.SensorCmdCount - 1)      '2018.04.19 limit alarm
        ReDim Me.m_LimitSTEL.Under.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit stel
        ReDim Me.m_LimitSTEL.Upper.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit stel
        ReDim Me.m_LimitTWA.Under.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit twa
        ReDim Me.m_LimitTWA.Upper.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit twa
        ReDim Me.m_LimitCalCons.Under.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit calibration concentration
        ReDim Me.m_LimitCalCons.Upper.SensorValue(Me.SensorCmdCount - 1)      '2018.09.25 limit calibration concentration
        '
        ReDim Me.m_ADValue.Read.Ch(17)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)           '2016.01.26 e2
        ReDim Me.m_LastCalibration.Read.Before(Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.After(Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.CalDate(Me.SensorCmdCount - 1)
        '20160114_start
        ReDim Me.m_LastBump.Read.Before(Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.After(Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.CalDate(Me.SensorCmdCount - 1)
        '20160114_end

        ReDim Me.m_AllGasData.Read.GasName3(Me.SensorCmdCount - 1) '_MX2441_2,_CP9_
        ReDim Me.m_AllGasData.Read.GasName(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Unit(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.FullScale(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Digit(Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(Me.SensorCmdCount - 1)         '2016.01.26 e2
        '----------------追加-------------------
        ReDim Me.m_ZeroSuppress.Data(Me.SensorCmdCount)    '20050330_GD8
        ReDim Me.m_ZeroFollower.Read.Sensor(Me.SensorCmdCount)
        ReDim Me.m_ZeroFollower.keep.Sensor(Me.SensorCmdCount)
        '--------------------------------------
        Me.m_BumpFunc.Read = 1  '2016.01.26 e2
        Me.m_BumpInterval.Read = -1 '2016.01.26 e2
        Me.m_battery.Read = 0
        Me.m_BatteryErrorLi_ion = 1160
        Me.m_BatteryErrorAlkali = 750
        Me.m_lastinterval.UserID = ""
        Me.m_lastinterval.StationID = ""
        Me.m_lastinterval.SerialNo = ""
        ' Gives each of the five channels a placeholder first entry: asterisk strings for the
        ' names and -101 for every numeric field, the same -101 value AllGasDataRead stores for an
        ' empty sensor slot.
        For ch As Integer = 0 To 4
            Me.LIData(ch, 0).Name3 = "***"                                             '_MX2441_2
            Me.LIData(ch, 0).Name = "**********"
            Me.LIData(ch, 0).FullScale = -101
            Me.LIData(ch, 0).Digit = -101
            Me.LIData(ch, 0).Point = -101
            Me.LIData(ch, 0).Unit = -101
            Me.LIData(ch, 0).Warn = -101
            Me.LIData(ch, 0).Alarm = -101
            Me.LIData(ch, 0).AlarmH = -101
            Me.LIData(ch, 0).Stel = -101
            Me.LIData(ch, 0).Twa = -101
            Me.LIData(ch, 0).AutoCal = -101
            Me.LIData(ch, 0).AlarmLoLimit = -101
            Me.LIData(ch, 0).AlarmHiLimit = -101
            Me.LIData(ch, 0).StelLoLimit = -101
            Me.LIData(ch, 0).StelHiLimit = -101
            Me.LIData(ch, 0).TWALoLimit = -101
            Me.LIData(ch, 0).TWAHiLimit = -101
            Me.LIData(ch, 0).CalLoLimit = -101
            Me.LIData(ch, 0).CalHiLimit = -101
        Next
        '
        For ofs As Integer = 0 To Me.LP_IsobutaneNO.Length - 1
            Me.LP_IsobutaneNO(ofs) = 0
        Next
        Me.LP_IsobutaneNO(1) = 1
        Me.LP_IsobutaneNO(7) = 1
        Me.LP_IsobutaneNO(11) = 1
        '
        Me.IntervalSectorSp = &H3E000 '253K
        Me.IntervalSectorEp = &H4FF00 '327K
        Me.IntervalSectorSz = &H100
        '
        Me.CalibrationSectorSp = &H70000 '458K
        ' The calibration region is &H20000 bytes long, exactly two blocks of &H10000.
        Me.CalibrationSectorEp = &H90000 '590K
        Me.CalibrationSectorSz = &H10000
        '
        Me.AlarmTrendSectorSp = &H10000 '65k
        Me.AlarmTrendSectorEp = &H2B000 '176K
        Me.AlarmTrendSectorSz = &H3000
        Me.AlarmTrendSectorGap = &H180
        '
        '
        Me.AlarmHeadSectorSp = &H10000 '65k
        Me.AlarmHeadSectorEp = &H2B000 '176K
        Me.AlarmHeadSectorSz = &H3000
        '
        Me.EventAlarmSectorSp = &H50000 '327k
        ' The alarm-event, trouble-event, power and setting regions are each exactly one &H8000
        ' block long.
        Me.EventAlarmSectorEp = &H58000 '360K
        Me.EventAlarmSectorSz = &H8000
        '
        '
        Me.EventTroubleSectorSp = &H60000 '393k
        Me.EventTroubleSectorEp = &H68000 '425k
        Me.EventTroubleSectorSz = &H8000
        '
        Me.PowerSectorSp = &H0 '0k
        Me.PowerSectorEp = &H8000 '32k
        Me.PowerSectorSz = &H8000
        '
        Me.SettingSectorSp = &H80000 '524k
        Me.SettingSectorEp = &H88000 '557k
        Me.SettingSectorSz = &H8000
        '
        Me.LG_POWER_SZ = &H100  '256
        Me.LG_CALIBRATION_SZ = &H100 '256    'Pack(1)
        Me.LG_ALARM_EVENT_SZ = &H100 '256    'Pack(1)
        Me.LG_TROUBLE_EVENT_SZ = &H100 '256    'Pack(1)
        Me.LG_SNAP_REC_SZ = &H100 '256     'Pack 1
        Me.LG_SETTING_REC_SZ = &H100   '256     'Pack(4)
        '
        Me.LG_ALARM_TREND_SZ = &H4000 '16k = 64 * 256
        Me.LG_ALARM_HEAD_SZ = &H100 '256
        Me.LG_ALARM_DATA_SZ = &H10 '16

        Me.LG_ALARM_RECORD = 720
        ' 1 MB total; the highest region end set above is &H90000, which lies inside it.
        Me.FLASH_SIZE = &H100000 '1M
        Me.IRDA_GETN = &H100    '256

    End Sub

    Public ReadOnly Property StartTime() As Date
        Get
            ' Returns the timestamp recorded in the constructor, not the time of any device
            ' exchange.
            Return Me.m_startTime
        End Get
    End Property

    '2016.01.26 e2
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 10, Optional ByVal chnl As String = "02") As Integer
        ' Return codes: 0 success, -5 EOF marker received (also ends the loop), -1 timeout, -2
        ' checksum mismatch, -3 NACK, -4 header mismatch; any other value comes from SendCommand
        ' and is logged as a COM error.
        Dim tr As String = "00"
        Dim cmdStr As String
        Dim trying As Integer
        Dim res As Integer
        Dim mesStr As String
        Dim retC As Integer
        ' The frame is STX, transfer field "00", channel (default "02"), command, comma,
        ' subcommand, comma, data and ETX. For "GJ","R","" the first ten characters are STX +
        ' "0002GJ,R,", which is why chkPos defaults to 10.
        cmdStr = STX + tr + chnl + cmd + "," + subcmd + "," + data + ETX
        ' The checksum covers everything up to and including ETX, and endStr (ChrW(&H4) from
        ' AllGasDataRead) follows it; ChechSum relies on exactly one character following the two
        ' checksum characters.
        cmdStr = cmdStr + CalculateSum(cmdStr) + endStr
        trying = 1
        Do
            ' The limit is checked at the top of the loop, so the pass after the last failed
            ' attempt logs the last code and returns it instead of sending again.
            If trying > g_Setting.MaxRetry Then
                mesStr = "Command " + cmd + " "
                Select Case retC
                    Case -1
                        mesStr = mesStr + "Timeout error"
                    Case -2
                        mesStr = mesStr + "Check sum error"
                    Case -3
                        mesStr = mesStr + "Response error"
                    Case -4
                        mesStr = mesStr + "Header error"
                    Case Else
                        mesStr = mesStr + "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, mesStr)
                res = retC
                Exit Do
            End If
            ' From the second attempt on, the attempt number is written to the form's log list
            ' before sending.
            If 1 < trying Then g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " + subcmd & " (" & trying & ") ]")
            ' Cleared before each send so the header and checksum checks look only at the reply to
            ' this attempt.
            retStr = ""                                                     '2016.01.26 e2
            g_MainForm.SetPortSignal = True
            retC = Cradle.SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False
            If retC = -1 Then
                mesStr = "Command " + cmd + " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, mesStr)
            End If
            If retC = 0 Then                                                '2016.01.26 e2
                ' A reply under 10 characters cannot hold the echoed header, so it counts as a
                ' header error without further parsing.
                If retStr.Length < 10 Then
                    retC = -4   'Command Header Error                        2004.08.24
                Else
                    If retStr.Substring(0, 1) <> STX Then retC = -4    '
                    ' The first 8 characters (STX, transfer field, channel, two-character command
                    ' and comma) must echo the request, which rejects replies to a different
                    ' command.
                    If retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then retC = -4   'Command Match Error    2004.08.24
                End If
            End If
            If retC = 0 Then
                ' Checksum is checked only after the header passes, so a -4 is never overwritten
                ' by -2.
                If Not ChechSum(retStr) Then retC = -2                   '
            End If
            If retC = 0 Then
                ' The character at chkPos is the first character after the echoed header; a NACK
                ' there gives -3 and an EOF (&H1A) gives -5.
                If retStr.Substring(chkPos, 1) = DIC_Nack Then          'NACK
                    retC = -3
                End If
                If retStr.Substring(chkPos, 1) = ChrW(&H1A) Then         'EOF Recieved
                    retC = -5
                End If
            End If
            If 1 < trying Or retC <> 0 Then g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd + " " + subcmd & " (" & trying & ") -> " & retC & " ]")
            ' -5 also ends the loop, so callers must treat -5 as a distinct non-error outcome
            ' rather than testing only for 0.
            If (retC = 0) Or (retC = -5) Then
                res = retC
                Exit Do    'Success
            End If
            ' After a checksum failure or an unlisted COM code, the next attempt carries DIC_Nack
            ' in place of the data to reject the previous reply; after a timeout, NACK or header
            ' error the original data is sent again.
            If (retC < 0) AndAlso (retC <> -1) And (retC <> -3) And (retC <> -4) Then '前回の失敗をNAKで知らせる        2004.12.22
                cmdStr = STX + tr + chnl + cmd + "," + subcmd + "," + DIC_Nack + ETX
                cmdStr = cmdStr + CalculateSum(cmdStr) + endStr
            Else
                cmdStr = STX + tr + chnl + cmd + "," + subcmd + "," + data + ETX
                cmdStr = cmdStr + CalculateSum(cmdStr) + endStr
            End If
            trying += 1
        Loop
        Return res
    End Function

    '2016.01.26 e2
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        ' Uses the same framing as MakeCmdStrAndSendCmdStr with the channel fixed at "02", but the
        ' reply is bytelen bytes in retBin and no header, checksum or status check is made here;
        ' only a 0 from SendCommand counts as success.
        Dim tr As String = "00"
        Dim chnl As String = "02"
        Dim cmdStr As String
        Dim trying As Integer
        Dim res As Integer
        Dim mesStr As String
        Dim retC As Integer

        Dim retStr As String
        Dim ret As Integer
        cmdStr = STX + tr + chnl + cmd + "," + subcmd + "," + data + ETX
        cmdStr = cmdStr + CalculateSum(cmdStr) + endStr
        trying = 1
        Do
            If trying > g_Setting.MaxRetry Then
                mesStr = "Command " + cmd + " "
                Select Case retC
                    Case -1
                        mesStr = mesStr + "Timeout error"
                    Case -2
                        mesStr = mesStr + "Check sum error"
                    Case -3
                        mesStr = mesStr + "Response error"
                    Case -4
                        mesStr = mesStr + "Header error"
                    Case Else
                        mesStr = mesStr + "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, mesStr)
                res = retC
                Exit Do
            End If
            If 1 < trying Then g_MainForm.WriteLogList(2, "#" & chnl & " [ " & cmd & " " + subcmd & " (" & trying & ") ]")
            g_MainForm.SetPortSignal = True
            ' This overload of Cradle.SendCommand fills the byte array instead of a string.
            retC = Cradle.SendCommand(cmdStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            If retC = -1 Then
                mesStr = "Command " + cmd + " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, mesStr)
                retStr = ""
                ' After a timeout, an "RC" command is sent through the text path; if it fails the
                ' loop ends with the timeout code, and if it succeeds the original command is
                ' tried again.
                ret = MakeCmdStrAndSendCmdStr("RC", "R", "", ChrW(&H4), retStr)
                If (ret <> 0) Then
                    '2016-07-27
                    res = retC
                    Exit Do
                End If
            End If
            If 1 < trying Or retC <> 0 Then g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd + " " + subcmd & " (" & trying & ") -> " & retC & " ]")
            If (retC = 0) Then
                res = retC
                Exit Do    'Success
            End If
            ' Retries always resend the original data; this path never sends a NACK frame.
            cmdStr = STX + tr + chnl + cmd + "," + subcmd + "," + data + ETX
            cmdStr = cmdStr + CalculateSum(cmdStr) + endStr
            trying += 1
        Loop
        Return res
    End Function

    '2016.01.26 e2
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        ' Recomputes the checksum of a received frame and compares it with the two characters
        ' before its final terminator.
        Dim cmd As String
        Dim sum As String
        ' InStr is 1-based, so using its result as a length keeps everything up to and including
        ' the first ETX; with ETX at index 9 InStr returns 10 and Substring(0, 10) ends on ETX.
        cmd = cmdStr.Substring(0, VB.InStr(cmdStr, ETX))
        ' Length - 3 skips the single trailing terminator and takes the two checksum characters,
        ' matching how outgoing frames are built.
        sum = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(cmd) = sum Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads gas definitions for all five sensors with one "GJ","R" command and fills both the
    ''' AllGasData arrays and the separate name, full-scale, digit, unit, point, combination and
    ''' type arrays from the same record.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        Dim Commnad As String
        Dim SubCommand As String
        Dim ExeCommand As String
        Dim retStr As String
        Dim isOk As Integer
        Dim counter As Integer
        Dim cmdStr As String
        Try
            ' The command timeout is set to TimeOutA before sending.
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Commnad = "GJ"
            SubCommand = "R"
            ExeCommand = ""
            retStr = ""
            isOk = Me.MakeCmdStrAndSendCmdStr(Commnad, SubCommand, ExeCommand, ChrW(&H4), retStr)
            ' Any nonzero code, including -5 for an EOF reply, is returned at once and no sensor
            ' array is changed.
            If Not isOk = 0 Then
                Return isOk
            End If
            For counter = 1 To Me.SensorCmdCount
                ' Records are 33 characters with a stride of 34 (one separator between them)
                ' starting at index 10; sensor 3 starts at 10 + 2 * 34 = 78.
                cmdStr = retStr.Substring(10 + (counter - 1) * 34, 33)
                ' A record of 33 asterisks marks an empty slot, which gets "---" names, -101
                ' numbers, unit code 0, combination 0 and sensor type -100.
                If cmdStr = "".PadRight(33, "*"c) Then
                    Me.m_Point.Read.Point(counter - 1) = 0
                    Me.m_AllGasData.Read.GasName(counter - 1) = "---"   '_MX2441_2
                    Me.m_AllGasData.Read.GasName3(counter - 1) = "---"  '_MX2441_2
                    Me.m_AllGasData.Read.Unit(counter - 1) = ""
                    Me.m_AllGasData.Read.FullScale(counter - 1) = -101
                    Me.m_AllGasData.Read.Digit(counter - 1) = -101
                    Me.m_GasCombination.Read.Sensor(counter - 1) = 0    '2016.01.26 e2
                    Me.m_name.Read.Data(counter - 1) = "---"            '2016.01.26 e2
                    Me.m_FullScale.Read.Data(counter - 1) = -101        '2016.01.26 e2
                    Me.m_digit.Read.Data(counter - 1) = -101            '2016.01.26 e2
                    Me.m_unit.Read.Data(counter - 1) = 0                '2016.01.26 e2
                    Me.m_SensorType.Read.Type(counter - 1) = -100

                Else
                    ' The decimal position comes from the same 8 characters (Mid positions 22 to
                    ' 29) as the digit field and is stored first, because the full-scale and digit
                    ' conversions below both need it.
                    Me.m_Point.Read.Point(counter - 1) = g_ClsOther.CheckPointPos(Mid(cmdStr, 22, 8))    '2006.06.07
                    '_MX2441_2>>
                    Me.m_AllGasData.Read.GasName(counter - 1) = Mid(cmdStr, 4, 10).Trim
                    Me.m_AllGasData.Read.GasName3(counter - 1) = Mid(cmdStr, 1, 3)
                    '_MX2441_2<<
                    Me.m_AllGasData.Read.FullScale(counter - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(cmdStr, 14, 8), Me.m_Point.Read.Point(counter - 1))
                    Me.m_AllGasData.Read.Digit(counter - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(cmdStr, 22, 8), Me.m_Point.Read.Point(counter - 1))
                    Me.m_AllGasData.Read.Unit(counter - 1) = Mid(cmdStr, 30, 4).Trim
                    ' A present sensor's combination entry is its 1-based channel number, while an
                    ' empty slot gets 0.
                    Me.m_GasCombination.Read.Sensor(counter - 1) = counter     '2016.01.26 e2
                    Me.m_name.Read.Data(counter - 1) = Mid(cmdStr, 4, 10).Trim  '2016.01.26 e2
                    Me.m_FullScale.Read.Data(counter - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(cmdStr, 14, 8), Me.m_Point.Read.Point(counter - 1)) '2016.01.26 e2
                    Me.m_digit.Read.Data(counter - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(cmdStr, 22, 8), Me.m_Point.Read.Point(counter - 1)) '2016.01.26 e2
                    ' The same unit text is kept twice: as trimmed text in AllGasData and as a
                    ' numeric code from StrUnitCode here.
                    Me.m_unit.Read.Data(counter - 1) = g_ClsOther.StrUnitCode(Mid(cmdStr, 30, 4).Trim) '2016.01.26 e2
                    ' Type depends only on channel position: channel 0 gets 0, channel 1 gets 1
                    ' and channels 2 to 4 get 2.
                    Select Case counter - 1
                        Case 0
                            Me.m_SensorType.Read.Type(counter - 1) = 0                                       '2016.01.26 e2
                        Case 1
                            Me.m_SensorType.Read.Type(counter - 1) = 1                                       '2016.01.26 e2
                        Case 2
                            Me.m_SensorType.Read.Type(counter - 1) = 2                                       '2016.01.26 e2
                        Case 3
                            Me.m_SensorType.Read.Type(counter - 1) = 2                                       '2016.01.26 e2
                        Case 4
                            Me.m_SensorType.Read.Type(counter - 1) = 2                                       '2016.01.26 e2
                    End Select
                End If
            Next
            Return 0
        Catch ex As Exception
            ' Any exception, such as a reply too short for the five Substring calls, is logged
            ' with its stack trace and reported as -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
    End Function

End Class
