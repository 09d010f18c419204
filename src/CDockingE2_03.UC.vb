' Copies the instrument's current settings into four database tables, declares record layouts for
' the log data, maps sensor channels to ports, and turns the 128-entry station and user ID lists
' into delimited text and back. Each Insert_ method builds one INSERT statement by string
' concatenation and keys its row with the newID it is given, so calling all four with the same ID
' gives one linked row per table. Each value is read from a device property, formatted by
' Val2SqlStr, and the statement is run through ExecuteSql on the given OleDbCon.
Option Strict Off
Option Explicit On

Imports DockingE2.RS232
Imports DockingE2.General
Partial Public Class sereis03
    Inherits BaseDevice
#Region "ログ1　各テーブルへのインサート"

#Region "Setupテーブル"
    ''' <summary>
    ''' Writes 28 columns, ID plus 27 settings, into SETUP2012. Values are matched to columns by
    ''' position only, so a new column must be added to both lists at the same place.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim mySqlStr As String
        mySqlStr = "INSERT INTO SETUP2012("
        mySqlStr &= "ID, "
        mySqlStr &= "BUMP_LIMIT,"
        mySqlStr &= "BUMP_REMINDER,"
        mySqlStr &= "BUMP_PAST_DUE_ACT,"
        mySqlStr &= "BUMP_TIME,"
        mySqlStr &= "BUMP_TOLERANCE,"
        mySqlStr &= "BUMP_CAL_TIME,"
        mySqlStr &= "BUMP_FAIL_CAL,"
        mySqlStr &= "DISP_MAX_SPAN,"
        mySqlStr &= "CONFIRMATION_BEEP,"
        mySqlStr &= "OVERWRITE,"
        mySqlStr &= "CAL_LIMIT,"
        mySqlStr &= "CAL_REMINDER,"
        mySqlStr &= "CAL_PAST_DUE_ACT,"
        mySqlStr &= "ID_DISP,"
        mySqlStr &= "PUMP_ONOFF_DISP,"
        mySqlStr &= "SENSOR_START,"
        mySqlStr &= "BUZZER_SELECT,"
        mySqlStr &= "ONE_TOUCH_CAL_TIME,"
        mySqlStr &= "WAKEUP_TIME,"
        mySqlStr &= "AUTO_WAKEUP,"
        mySqlStr &= "FAIL_ACT,"
        mySqlStr &= "BACKLIGHT_TIME,"
        mySqlStr &= "AUTO_ZERO,"
        mySqlStr &= "DEMAND_ZERO,"
        mySqlStr &= "POWER_OFF_PASSWORD_ONOFF,"
        mySqlStr &= "PASSWORD_ONOFF,"
        mySqlStr &= "[PASSWORD]"
        mySqlStr &= ") VALUES ("
        ' newID is appended as a bare number rather than through Val2SqlStr.
        mySqlStr &= newID & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpInterval.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpReminder.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","
        ' The four bump values come from fields of BumpCond rather than from a Read property.
        mySqlStr &= logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpCond.threshold) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","
        mySqlStr &= logOleDB.Val2SqlStr(DispMaxSpan.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(ConfirmationBeep.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
        ' PumpOffDisplay is passed as it is, without .Read, unlike its neighbours.
        mySqlStr &= logOleDB.Val2SqlStr(PumpOffDisplay) & ","                  '★★ターポ用に変更
        mySqlStr &= logOleDB.Val2SqlStr(SensorStartDate.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BuzzerSelection.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(AutoCalTime.Read) & ","                         'ターポ用に追加
        mySqlStr &= logOleDB.Val2SqlStr(AutoWakeUpTime.Read) & ","                      'ターポ用に追加
        mySqlStr &= logOleDB.Val2SqlStr(AutoWakeUP.Read) & ","                  'ターポ用に追加
        mySqlStr &= logOleDB.Val2SqlStr(FailAct.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(AutoZero.Read) & ","                  '★★ターポ用に変更
        ' DEMAND_ZERO takes the first data part of DemandZeroSpanFCDisp.
        mySqlStr &= logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","     '★★ターポ用に変更
        ' POWER_OFF_PASSWORD_ONOFF is filled from the Used member of PasswordProtection.
        mySqlStr &= logOleDB.Val2SqlStr(PasswordProtection.Read.Used) & ","
        mySqlStr &= logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","
        ' The last value has no trailing comma, just as [PASSWORD] is the last column. The
        ' brackets make PASSWORD read as a column name.
        mySqlStr &= logOleDB.Val2SqlStr(Password.Read)
        mySqlStr &= ")"
        logOleDB.ExecuteSql(mySqlStr)
    End Sub
#End Region

#Region "Otherテーブル"
    ''' <summary>
    ''' Writes device identity data into OTHER2012. For model "OX-03" it writes 8 columns, with
    ''' OXY_ALARM_TYPE. For any other model it writes 7.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim mySqlStr As String
        mySqlStr = "INSERT INTO OTHER2012("
        mySqlStr &= "ID, "
        mySqlStr &= "SPEC_NO,"
        mySqlStr &= "FACTORY_SERIAL,"
        mySqlStr &= "BUMP_FUNC,"
        ' This test and the one before the values must stay identical, or the column count and the
        ' value count stop matching.
        If Model = "OX-03" Then
            mySqlStr &= "OXY_ALARM_TYPE,"
        End If
        mySqlStr &= "TWA_TYPE,"
        mySqlStr &= "DESTINATION,"
        mySqlStr &= "BATTERY"
        mySqlStr &= ") VALUES ("
        mySqlStr &= newID & ","
        mySqlStr &= logOleDB.Val2SqlStr(SPENo.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(ManufactureNumber.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(BumpFunc.Read) & ","
        If Model = "OX-03" Then
            mySqlStr &= logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","
        End If
        mySqlStr &= logOleDB.Val2SqlStr(TWAtype.Read) & ","
        ' The DESTINATION column is filled from Language.
        mySqlStr &= logOleDB.Val2SqlStr(Language.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(Battery.Read)
        mySqlStr &= ")"
        logOleDB.ExecuteSql(mySqlStr)
    End Sub
#End Region

#Region "Factoryテーブル"
    ''' <summary>
    ''' Writes factory settings into FACTORY2012. HC_MODE comes from FlammablePattern.Data1. The
    ''' three data parts of LBMode fill three separate columns: LBMODE, BARHOLE_TIME and
    ''' LEAK_BUZZER.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim mySqlStr As String
        mySqlStr = "INSERT INTO FACTORY2012("
        mySqlStr &= "ID, "
        mySqlStr &= "HC_MODE,"
        mySqlStr &= "ALARM_PATTERN,"
        mySqlStr &= "ALARM_PATTERN2ND,"
        mySqlStr &= "LBMODE,"
        mySqlStr &= "BARHOLE_TIME,"
        mySqlStr &= "LEAK_BUZZER,"
        mySqlStr &= "ALARM_SILENCE,"
        mySqlStr &= "LUNCH_BREAK,"
        mySqlStr &= "DATA_LOG_CLEAR"
        mySqlStr &= ") VALUES ("
        mySqlStr &= newID & ","
        mySqlStr &= logOleDB.Val2SqlStr(FlammablePattern.Data1) & ","
        mySqlStr &= logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(AlarmPattern2.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(LBMode.Data1) & ","
        mySqlStr &= logOleDB.Val2SqlStr(LBMode.Data2) & ","
        mySqlStr &= logOleDB.Val2SqlStr(LBMode.Data3) & ","
        mySqlStr &= logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(DataLogClear.Read)
        mySqlStr &= ")"
        logOleDB.ExecuteSql(mySqlStr)
    End Sub
#End Region

#Region "Internalテーブル"
    ''' <summary>
    ''' Writes two values into INTERNAL2012. FLOW_OFFSET is filled from PressureOffset.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim mySqlStr As String
        mySqlStr = "INSERT INTO INTERNAL2012("
        mySqlStr &= "ID, "
        mySqlStr &= "FLOW_OFFSET,"
        mySqlStr &= "FLOW_THRESHOLD"
        mySqlStr &= ") VALUES ("
        mySqlStr &= newID & ","
        mySqlStr &= logOleDB.Val2SqlStr(PressureOffset.Read) & ","
        mySqlStr &= logOleDB.Val2SqlStr(FlowValueThreshold.Read)
        mySqlStr &= ")"
        logOleDB.ExecuteSql(mySqlStr)
    End Sub
#End Region

#End Region

#Region "ログ2　セルに入っているデータの固有性　個体差、ログ１データに付属　レート、ポイントetcのテーブル"
#Region "SnapValuesテーブル用"
    ''' <summary>
    ''' A snapshot record: a value and an event code, ordered by SeqNo.
    ''' </summary>
    Private Structure SnapValuesType
        Dim SeqNo As Long            'シーケンス番号
        Dim Values As Single         '内容
        Dim Events As Single         'イベント
    End Structure
#End Region

#Region "GasAlarmValuesテーブル用"
    ''' <summary>
    ''' An alarm record: the gas number, when the alarm happened, and an event code.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long       'シーケンス番号
        Dim GasNo As Integer    'ガス番号
        Dim Dates As Date       '発生時刻
        Dim Events As Integer   'イベント内容
    End Structure
#End Region

#Region "GasHistoryValuesテーブル用"
    ''' <summary>
    ''' A per-gas history record. It holds the values before and after, the bump result, and the
    ''' display format (full scale, digits, decimal point, unit). The IR_Hi_ fields hold a second
    ''' set of change, point, full-scale and unit values.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Dim SeqNo As Long
        Dim Before As Single
        Dim After As Single
        Dim GasName As String
        Dim BumpJudge As Integer
        Dim LunchBreak As Integer
        Dim FullScale As Single
        Dim Digit As Single
        Dim point As Integer
        Dim unit As String
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
    End Structure
#End Region


#End Region

#Region "ログ３　波形データ用構造"
#Region "GasIntervalBaseInfoテーブル用情報"
    ''' <summary>
    ''' The header of one interval log. It holds the start and end times, who and where the data
    ''' came from, the recording interval and sampling method, the data count, and lo/hi pairs for
    ''' the LEL, ppm and vol ranges.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Dim Names As String         'ガス名
        Dim LogNo As Long           'ログ番号
        Dim Dates As Date           '開始時間
        Dim Last As Date            '終了時間
        Dim UserID As String        'ユーザーID
        Dim StationID As String     'ステーションID
        Dim SerialNo As String      'シリアルNo
        Dim FolderID As String      '取得元フォルダ番号
        Dim Interval As Long        '記録間隔
        Dim Sampling As Integer     'サンプリング方法
        Dim BarHole As Boolean      'バーピットport選択情報
        Dim Dcount As Long          'データ数
        Dim LunchBreak As Integer   'ランチブレイク
        Dim TWAtype As Integer      'TWAタイプ
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure
#End Region

#Region "GasIntervalListDataテーブル用情報"
    ''' <summary>
    ''' Per-sensor summary of an interval log: display format, average, max and min with the times
    ''' they occurred, and the alarm points. CanInsert is a per-sensor flag.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Dim Names As String       '各センサーのガス名ヘッダー用
        Dim FullScale As Single        'フルスケール
        Dim Digit As Single            '表示桁数
        Dim Points As Integer          '小数点桁数
        Dim Units As String       '単位表記
        Dim Avr As Single         '平均
        Dim Max As Single              'Max
        Dim Min As Single              'MIn
        Dim MaxDate As Date            'MAxとなった時間
        Dim MinDate As Date            'MInとなった時間
        Dim Enabled As Boolean         '測定中/停止中
        '↓アラームポイント
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single            'レート
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean
    End Structure
#End Region

#Region "GasIntervalEventテーブル用情報"
    ''' <summary>
    ''' One event row of an interval log: a time, plus an event code for each of up to six gases.
    ''' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long            'シーケンス番号
        Dim Dates As Date            '内容（何秒後のデータかどうか）
        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer
        Dim BaseDate As Date
        Dim CommonData As String
    End Structure
#End Region
#End Region

#Region "ポート番号変換"
    ''' <summary>
    ''' Returns ch as the port number when that channel exists and has a sensor name, and -1
    ''' otherwise. Example with m_SensorCmdCount = 4: ch 4 gives -1; ch 2 named "---" gives -1; ch 2
    ''' with any other name gives 2.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim port As Short = -1
        ' The empty branch keeps port at -1. Because the range test comes first, Data(ch) is only
        ' read for channels inside the sensor count.
        If ch > m_SensorCmdCount - 1 Then
        ElseIf m_name.Read.Data(ch) <> "---" Then
            port = ch
        End If
        Return port
    End Function
#End Region

#Region "ステーションリストのCSV取得"
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' ステーションリストの内容をCSVに変換（酸素用） 
    ''' </summary>
    ''' <param name="sep">区切り文字</param>
    ''' <returns>CSV文字列</returns>
    ''' <remarks>フォーマット：1[sep]station_code[改行]</remarks>
    ''' ----------------------------------------------------------------------
    Private Function StationList2Csv(ByVal sep As String) As String
        ' Always writes exactly 128 lines. Each line is a 1-based number, sep, and the list entry,
        ' ending in CrLf. For example, with sep "," and entry 0 "A01", the first line is "1,A01"
        ' plus CrLf.
        Dim Sstr As String = ""
        For i As Integer = 0 To 127
            Sstr &= (i + 1) & sep & StationID.Read.List(i) & vbCrLf
        Next
        Return Sstr
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' ステーションリストのデータをCSVから変換（酸素用） 
    ''' </summary>
    ''' <param name="sep">区切り文字</param>
    ''' <param name="Sstr">CSV文字列</param>
    ''' <remarks>フォーマット：1[sep]station_code[改行]</remarks>
    ''' ----------------------------------------------------------------------
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        ' Reads the text line by line and stores the second field of each line in the station
        ' list, in order. The leading number is ignored. Any text after the last CrLf is dropped.
        Dim ary() As String
        Dim idx As Integer = 0
        While True
            Dim pos As Integer = InStr(Sstr, vbCrLf)
            If pos = 0 Then Exit While
            Dim line As String = Mid(Sstr, 1, pos - 1)
            ' A line with no separator gives no ary(1), and reading it throws.
            ary = line.Split(sep)
            StationID.Read.List(idx) = ary(1)
            idx += 1
            ' Cutting at pos + 1 drops only the CR. The LF stays at the start of the next line and
            ' lands in its ignored first field.
            Sstr = Mid(Sstr, pos + 1)
        End While
    End Sub
#End Region

#Region "ユーザーリストのCSV取得"
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' ユーザーリストの内容をCSVに変換（酸素用） 
    ''' </summary>
    ''' <param name="sep">区切り文字</param>
    ''' <returns>CSV文字列</returns>
    ''' <remarks>フォーマット：1[sep]user_code[改行]</remarks>
    ''' ----------------------------------------------------------------------
    Private Function UserList2Csv(ByVal sep As String) As String
        ' Same format as the station list: 128 numbered lines taken from UserID.
        Dim Ustr As String = ""
        For i As Integer = 0 To 127
            Ustr &= (i + 1) & sep & UserID.Read.List(i) & vbCrLf
        Next
        Return Ustr
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' ユーザーリストのデータをCSVから変換（酸素用） 
    ''' </summary>
    ''' <param name="sep">区切り文字</param>
    ''' <param name="Ustr">CSV文字列</param>
    ''' <remarks>フォーマット：1[sep]user_code[改行]</remarks>
    ''' ----------------------------------------------------------------------
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        ' Parses the same format into the user list, taking the second field of each line. It
        ' stops at the last CrLf or when the list is full, whichever comes first.
        Dim ary() As String
        Dim idx As Integer = 0
        While True
            Dim pos As Integer = InStr(Ustr, vbCrLf)
            If pos = 0 Then Exit While
            Dim line As String = Mid(Ustr, 1, pos - 1)
            ary = line.Split(sep)
            UserID.Read.List(idx) = ary(1)
            idx += 1
            ' This check runs before the remaining text is cut, so lines beyond the list length
            ' are never read.
            If idx = UserID.Read.List.Length Then Exit While
            Ustr = Mid(Ustr, pos + 1)
        End While
    End Sub
#End Region

End Class
