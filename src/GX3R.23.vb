' Holds the GX3R device's record structures, its per-sensor SDM mail and calibration-certificate
' state, and text conversion helpers. Indexed properties read and write fields of the m_SDMCal,
' m_SDMMailCal and m_SDMMailBump arrays in place, and the two init methods reset those arrays to a
' -101 "not downloaded" marker before results arrive. A debug-only logger appends each command
' string to a per-port, per-day file. The list and table helpers turn the StationID and UserID
' lists, LIData and LP_IsobutaneNO into separator-delimited lines with CRLF endings, and the Csv2
' helpers read list text back in. Several base-class overrides here have empty bodies.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.IO
Imports System.Text

Partial Public Class GX3R
    Inherits BaseDevice


#Region "クラス定数・変数"

    ''' <summary>
    ''' Holds one gas channel's bump and calibration result together with its display format, alarm
    ''' levels, zero-gas calibration values and IR high-range switch settings, so a single record
    ''' can be reported without a further read from the device.
    ''' </summary>
    Friend Structure GasHistoryValuesType
        Dim SeqNo As Long
        Dim Before As Single           ' 曝露前
        Dim After As Single            ' 試験結果
        Dim GasName As String          ' Gas名称
        Dim BumpJudge As Integer       'バンプ合否
        Dim LunchBreak As Integer      'ランチブレーク判定 0:実施しない、1:実施　@15.03.20
        Dim FullScale As Single        'フルスケール
        Dim Digit As Single            'ディスプレイ桁数
        Dim point As Integer           '小数点位置
        Dim unit As String             '出力単位
        Dim Ratio As Single            '相対感度
        Dim Enabled As Boolean         '有効判定
        Dim Warn As Single             '警報値
        Dim Alarm As Single            '警報値
        Dim AlarmH As Single           '警報値
        Dim Applied As Single          '印加実濃度（校正用 2014.6.9）
        Dim AppliedZero As Single      '印加実濃度（校正用 zero濃度 2016.9.27）
        Dim JudgeZero As Integer       '判定(zero濃度 2016.9.27）
        Dim BeforeZero As Single       '校正前(zero濃度）
        Dim AfterZero As Single        '校正初期(zero濃度 2016.9.27）
        Dim IR_Hi_Chg As Single        'IR検知器高濃度切替え 0:無 50,100(%LEL)  2015.03.26
        Dim IR_Hi_Point As Integer     'IR検知器高濃度切替え表示小数点 0.0:無   1.00 2015.03.26
        Dim IR_Hi_FullScale As Single  'IR検知器高濃度切替えFullScale Hi <0,???  0,>0 2015.03.26
        Dim IR_Hi_Unit As String

    End Structure


    '<commandnumber 2/3>
    Friend Structure GasIntervalListDataType
        ''' <summary>
        ''' Holds the per-gas summary of an interval log: the display format, the average, maximum
        ''' and minimum readings with the times of the extremes, and the alarm, STEL and TWA levels
        ''' used to interpret them.
        ''' </summary>
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As Date
        Dim MinDate As Date
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim AlarmH As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single            '相対感度 2010/04/22
        Dim IR_Hi_Chg As Single        'IR検知器高濃度切替え 0:無 50,100(%LEL)  2015.03.26
        Dim IR_Hi_Point As Integer     'IR検知器高濃度切替え表示小数点 0.0:無   1.00 2015.03.26
        Dim IR_Hi_FullScale As Single  'IR検知器高濃度切替えFullScale Hi <0,???  0,>0 2015.03.26
        Dim IR_Hi_Unit As String
        '----- 2015.08.14 -----
        Dim CanInsert As Boolean
        Dim Upper_Limit As Single
        '-----------------------
    End Structure

    '<commandnumber 2/3>
    Private Structure GasIntervalEventType
        ''' <summary>
        ''' Holds one event row of an interval log, with an event code for each gas channel and a
        ''' shared data string.
        ''' </summary>
        Dim SeqNo As Long
        Dim Dates As Date
        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer       '未使用
        Dim Gas6Event As Integer       '未使用
        Dim BaseDate As Date
        Dim CommonData As String
    End Structure

    '<commandnumber 2/3>
    Private Structure GasIntervalBaseInfoType
        ''' <summary>
        ''' Holds the header of an interval log: the log number, start and last times, IDs, sampling
        ''' interval and the span values grouped by unit range.
        ''' </summary>
        Dim Names As String
        Dim LogNo As Long
        Dim Dates As Date
        Dim Last As Date
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
        Dim FolderID As String
        Dim Interval As Long
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long    '2015.04.27 Dcount型追加
        Dim LunchBreak As Integer   'lunchBreak 1 ADD 2015.09.01
        Dim A1H As Integer
        Dim SDMSerialNo As String
        Dim LEL_lo As Long       ' Low LEL Span             2016.09.27
        Dim LEL_hi As Long       ' High LEL Span            2016.09.27
        Dim ppm_lo As Long       ' Low ppm Span            2016.09.27
        Dim ppm_hi As Long       ' High ppm Span           2016.09.27
        Dim vol_lo As Long       ' Low %vol Span           2016.09.27
        Dim vol_hi As Long       ' High %vol Span          2016.09.27
    End Structure

    '<commandnumber 0/3>
    Friend Structure LIType
        ''' <summary>
        ''' Holds one row of the gas table, with the display format, the alarm, STEL, TWA and
        ''' auto-calibration values, and the low and high limit for each of these settings.
        ''' </summary>
        Dim Name3 As String       'ガス種
        Dim Name As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Point As Integer
        Dim Unit As String
        Dim Warn As Single
        Dim Alarm As Single
        Dim AlarmH As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim AutoCal As Single
        Dim AlarmLoLimit As Single
        Dim AlarmHiLimit As Single
        Dim StelLoLimit As Single
        Dim StelHiLimit As Single
        Dim TWALoLimit As Single
        Dim TWAHiLimit As Single
        Dim CalLoLimit As Single
        Dim CalHiLimit As Single
    End Structure

    ''' <summary>
    ''' Holds one logged settings change: when it happened, a Pno key and the setting text.
    ''' </summary>
    Private Structure ChangeSettingType
        Dim SeqNo As Long
        Dim ChangeDate As Date
        Dim Pno As String
        Dim SettingData As String
    End Structure

    ''' <summary>
    ''' Holds one alarm event for a gas number, with its time and event code.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer
        Dim Dates As Date
        Dim Events As Integer
    End Structure

    ''' <summary>
    ''' Holds the last user, station and serial IDs as a group.
    ''' </summary>
    Private Structure LastIDType
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
    End Structure

    ''' <summary>
    ''' Holds the result reported for one sensor by bump or calibration mail, where -101 in the
    ''' judgement fields means nothing has been downloaded yet.
    ''' </summary>
    Public Structure SDMMail
        Dim Yes As Boolean                  '申請対象(True:申請対象)
        Dim Before_TestGas As Single        '試験結果(連続)
        Dim After_TestResult As Single      '試験結果(離散)<--(最新に更新）
        Dim PassFailZero As Integer         '判定　2016.9.27　Add Zero判定
        Dim PassFail As Integer             '判定
        Dim ResultTime As Date              '試験結果（最終）2015.04.22
    End Structure

    ''' <summary>
    ''' Holds the zero-gas and applied-gas part of a calibration certificate for one sensor.
    ''' </summary>
    Public Structure SDMCalCertificate      '校正証明書 (2014.6.6)
        Dim Applied As Single                   '濃度 
        Dim AppliedZero As Single               '濃度[Zero] (2016.9.27)
        Dim JudgeZero As Integer                '校正結果判定［Zero］ '2016.9.27
        Dim BeforeZero As Single                '校正前
        Dim AfterZero As Single                 '校正初期[Zero] (2016.9.27)
    End Structure

    Public Property Applied(ByVal index As Integer) As Single
        Get
            ' Reads and writes the array element in place, so an index outside m_SDMCal throws
            ' instead of growing the array.
            Return m_SDMCal(index).Applied
        End Get
        Set(ByVal value As Single)
            m_SDMCal(index).Applied = value
        End Set
    End Property

    Public Property AppliedZero(ByVal index As Integer) As Single
        Get
            Return m_SDMCal(index).AppliedZero
        End Get
        Set(ByVal value As Single)
            m_SDMCal(index).AppliedZero = value
        End Set
    End Property
    Public Property BeforeZero(ByVal index As Integer) As Single
        Get
            Return m_SDMCal(index).BeforeZero
        End Get
        Set(ByVal value As Single)
            m_SDMCal(index).BeforeZero = value
        End Set
    End Property
    Public Property AfterZero(ByVal index As Integer) As Single
        Get
            Return m_SDMCal(index).AfterZero
        End Get
        Set(ByVal value As Single)
            m_SDMCal(index).AfterZero = value
        End Set
    End Property
    Public Property JudgeZero(ByVal index As Integer) As Integer
        Get
            Return m_SDMCal(index).JudgeZero
        End Get
        Set(ByVal value As Integer)
            m_SDMCal(index).JudgeZero = value
        End Set
    End Property
    ' '2016.9.27追加のPublic Sable（Property）
    Public Property SDMDataCalZero(ByVal index As Integer) As Integer
        Get
            Return m_SDMMailCal(index).PassFailZero      '2016.9.27 Zero自己校正
        End Get
        Set(ByVal value As Integer)
            m_SDMMailCal(index).PassFailZero = value     '2016.9.27 Zero自己校正
        End Set
    End Property
    ''' <summary>
    ''' Returns a copy of the structure because SDMMail is a value type, so changing fields on the
    ''' result leaves m_SDMMailCal untouched; SDMDataCalZero is the way to write the zero judgement
    ''' back.
    ''' </summary>
    Public ReadOnly Property SDMDataCal(ByVal index As Integer) As SDMMail
        Get
            Return m_SDMMailCal(index)
        End Get
    End Property
    Public Sub initSDMDataCal()
        Dim i As Integer
        ' Resets every sensor slot from 0 to SensorCmdCount - 1, so m_SDMMailCal must have at
        ' least that many elements. Each slot then reads as not applied and not downloaded, and
        ' any judgement still at -101 afterwards means no result arrived.
        For i = 0 To SensorCmdCount - 1
            m_SDMMailCal(i).Yes = False              '申請対象(初期値はFALSE:申請対象)
            m_SDMMailCal(i).Before_TestGas = -101    '試験結果(連続)<--
            m_SDMMailCal(i).After_TestResult = -101  '試験結果(離散)<--
            m_SDMMailCal(i).PassFailZero = -101      '判定2016.9.27zero追加 （-101:ダウンロード前
            m_SDMMailCal(i).PassFail = -101          '判定     　     　(-101:ダウンロード前
            m_SDMMailCal(i).ResultTime = #1900/01/01 0:00:00#
        Next
    End Sub
    Public Property SDMDataBumpZero(ByVal index As Integer) As Integer
        Get
            Return m_SDMMailBump(index).PassFailZero      '2016.9.27 Zero自己校正
        End Get
        Set(ByVal value As Integer)
            m_SDMMailBump(index).PassFailZero = value     '2016.9.27 Zero自己校正
        End Set
    End Property
    ''' <summary>
    ''' Like SDMDataCal, this returns a copy, and SDMDataBumpZero is the setter that changes the
    ''' stored bump zero judgement.
    ''' </summary>
    Public ReadOnly Property SDMDataBump(ByVal index As Integer) As SDMMail
        Get
            Return m_SDMMailBump(index)
        End Get
    End Property
    Public Sub initSDMDataBump()
        Dim i As Integer
        ' Puts every bump slot into the same not-downloaded state that initSDMDataCal uses, so
        ' calibration and bump results can be told apart from slots that were never filled.
        For i = 0 To SensorCmdCount - 1
            m_SDMMailBump(i).Yes = False              '申請対象(初期値はFALSE:申請対象)
            m_SDMMailBump(i).Before_TestGas = -101    '試験結果(連続)<--
            m_SDMMailBump(i).After_TestResult = -101  '試験結果(離散)<--
            m_SDMMailBump(i).PassFailZero = -101      '判定　2016.9.27zero追加 （-101:ダウンロード前
            m_SDMMailBump(i).PassFail = -101          '判定     　     　(-101:ダウンロード前
            m_SDMMailBump(i).ResultTime = #1900/01/01 0:00:00#
        Next
    End Sub
    '2017.04.28 CommandIN ->log (Debugのみ；開発テスト用）
    Friend Sub debugCommanIn(ByVal cmdStr As String)
        Try
            ' Returns before any file work in release mode, so command logging costs nothing
            ' there.
            If g_AppLog.Mode = General.AppLog.EnumLogMode.RELEASE Then
                Return
            End If
            ' Format "s" gives a sortable yyyy-MM-ddTHH:mm:ss string, and its first 10 characters
            ' with the dashes removed give yyyyMMdd. Each port therefore gets one file per day,
            ' such as SDM + port name + Command + yyyyMMdd + .log under the log folder.
            Dim strSDMcmdInLog As String = StartupDirectory & "\log" & "\SDM" & _
                    Cradle.PortName & "Command" & _
                    Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
            ' FileMode.Append creates the file when it is missing and otherwise adds to the end.
            ' The log folder itself must already exist, or the exception is swallowed below and
            ' nothing is written.
            Dim fsf As FileStream = New FileStream(strSDMcmdInLog, FileMode.Append)
            ' Writes with the system's default ANSI code page, not UTF-8.
            Dim sw As StreamWriter = New StreamWriter(fsf, System.Text.Encoding.Default)
            ' Each line is the time to hundredths of a second, then " | ", then the raw command
            ' text.
            sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " | " & cmdStr)

            sw.Close()
            sw = Nothing
            fsf = Nothing
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' With an empty body this function returns Integer's default of 0, and so does each of the
    ''' following functions down to catOnOffWrite; BumpFuncWrite has no Overrides keyword, so it
    ''' hides no base member.
    ''' </summary>
    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function LoggerPointerRead() As Integer
    End Function

    Public Overrides Function SubBoardWrite() As Integer
    End Function

    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal [type] As Integer) As Integer
    End Function

    Public Overrides Function OtherEVRead() As Integer
    End Function

    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function LogoDispRead() As Integer
    End Function

    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function GasNameDispRead() As Integer
    End Function

    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function DateTimeDispRead() As Integer
    End Function

    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function UserLogoRead() As Integer
    End Function

    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer
    End Function

    Public Overrides Function OxyAlarmTypeRead() As Integer
    End Function

    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
    End Function

    Public Overrides Function BumpFuncRead() As Integer
    End Function

    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function catOnOffRead() As Integer
    End Function

    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
    End Function

    ''' <summary>
    ''' Exposes m_AlarmCheckIsFail without checking the value.
    ''' </summary>
    Public Property AlarmCheckIsFail() As Boolean
        Get
            Return m_AlarmCheckIsFail
        End Get
        Set(ByVal value As Boolean)
            m_AlarmCheckIsFail = value
        End Set
    End Property

    Private Function StationList2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim str As String = ""
        ' Emits exactly 128 lines, one per list index from 0 to 127, each numbered from 1. With
        ' sep "," the first line is "1," followed by the first station ID and CRLF, so the list
        ' must hold at least 128 entries.
        For i = 0 To 127
            str = str & CStr(i + 1) & sep & StationID.Read.List(i) & vbCrLf
        Next
        Return str
    End Function

    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim fields() As String
        Dim i As Integer = 0
        Do
            ' InStr finds where the CR of the CRLF starts, and a last line with no CRLF after it
            ' is never read.
            Dim pos As Integer = InStr(Sstr, vbCrLf)
            If pos = 0 Then
                Exit Do
            End If
            Dim line As String = Mid(Sstr, 1, pos - 1)
            ' Only fields(1) is used, so the leading number is ignored and entries fill the list
            ' in file order from index 0. A line with no separator makes fields(1) throw.
            fields = line.Split(CChar(sep))
            StationID.Read.List(i) = fields(1)
            i = i + 1
            ' Cuts after the CR only, so the next line starts with the LF, which lands in the
            ' ignored number field. For "1,A" CRLF "2,B" CRLF, the loop reads line "1,A", then
            ' line LF + "2,B", and stores "A" and "B".
            Sstr = Mid(Sstr, pos + 1)
        Loop
    End Sub

    Private Function UserList2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim str As String = ""
        For i = 0 To 127
            str = str & CStr(i + 1) & sep & UserID.Read.List(i) & vbCrLf
        Next
        Return str
    End Function

    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim fields() As String
        Dim i As Integer = 0
        Do
            Dim pos As Integer = InStr(Ustr, vbCrLf)
            If pos = 0 Then
                Exit Do
            End If
            Dim line As String = Mid(Ustr, 1, pos - 1)
            fields = line.Split(CChar(sep))
            UserID.Read.List(i) = fields(1)
            i = i + 1
            ' Unlike Csv2StationList, this stops once every slot of UserID.Read.List is filled, so
            ' extra lines are ignored rather than indexed past the end.
            If i = UserID.Read.List.Length Then
                Exit Do
            End If
            Ustr = Mid(Ustr, pos + 1)
        Loop
    End Sub

    Private Function GasTable2Csv(ByVal sep As String) As String
        Dim i, j As Integer
        Dim str As String = ""
        ' Writes 5 tables of 29 rows each, 145 lines in all, with 21 fields per line. Index 0 of
        ' the second dimension is never written.
        For i = 0 To 4
            For j = 1 To 29
                ' The row number restarts at 1 for each table i, so a line's number alone does not
                ' say which table it came from; only its position in the text does.
                str &= CStr(j)
                str = str & sep & LIData(i, j).Name3
                str = str & sep & LIData(i, j).Name
                ' CStr formats Single values with the current culture, so the decimal separator
                ' depends on the machine's regional settings.
                str = str & sep & CStr(LIData(i, j).FullScale)
                str = str & sep & CStr(LIData(i, j).Digit)
                str = str & sep & CStr(LIData(i, j).Point)
                str = str & sep & LIData(i, j).Unit
                str = str & sep & CStr(LIData(i, j).Warn)
                str = str & sep & CStr(LIData(i, j).Alarm)
                str = str & sep & CStr(LIData(i, j).AlarmH)
                str = str & sep & CStr(LIData(i, j).Stel)
                str = str & sep & CStr(LIData(i, j).Twa)
                str = str & sep & CStr(LIData(i, j).AutoCal)
                str = str & sep & CStr(LIData(i, j).AlarmLoLimit)
                str = str & sep & CStr(LIData(i, j).AlarmHiLimit)
                str = str & sep & CStr(LIData(i, j).StelLoLimit)
                str = str & sep & CStr(LIData(i, j).StelHiLimit)
                str = str & sep & CStr(LIData(i, j).TWALoLimit)
                str = str & sep & CStr(LIData(i, j).TWAHiLimit)
                str = str & sep & CStr(LIData(i, j).CalLoLimit)
                str = str & sep & CStr(LIData(i, j).CalHiLimit)
                str &= vbCrLf
            Next
        Next
        Return str
    End Function

    Private Function Isobutane2Csv(ByVal sep As String) As String
        Dim i As Integer
        Dim str As String = ""
        ' Emits 29 lines, each pairing the index from 1 to 29 with LP_IsobutaneNO at that index;
        ' index 0 is not written.
        For i = 1 To 29
            str &= CStr(i)
            str = str & sep & CStr(LP_IsobutaneNO(i))
            str &= vbCrLf
        Next
        Return str
    End Function

End Class
