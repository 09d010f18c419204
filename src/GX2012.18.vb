' Writes a GX2012 device's current settings into database rows, and turns its station, user and HC
' tables into delimited text and back. Each Insert_ routine builds one INSERT statement keyed by
' the caller's newID. Its values come from the device's setting objects, formatted through the
' connection's Val2SqlStr, and the statement is run with ExecuteSql. Insert_table_data stores the
' tab-separated text made by the *2Csv functions. Each Csv2* routine parses that same layout back
' into the same Read lists, so each pair must agree on line endings and field positions. The
' private structures are record layouts for logged values, alarms and interval data.
Imports System.Windows.Forms

Imports DockingE2.General
Imports DockingE2.RateControls

Partial Public Class GX2012
    Inherits BaseDevice

#Region " Types "
    Private Structure SnapValuesType
        Dim SeqNo As Long
        Dim Values As Single
        Dim Events As Single
    End Structure
    ''' <summary>
    ''' The IR_Hi_ fields here and in GasIntervalListDataType hold a second set of point, full-scale
    ''' and unit values next to the main FullScale, Digit, point and unit fields.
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
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer
        Dim Dates As DateTime
        Dim Events As Integer
    End Structure
    ''' <summary>
    ''' Holds one event code for each of six gas slots, taken at a single Dates timestamp.
    ''' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long
        Dim Dates As DateTime
        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer
        Dim BaseDate As DateTime
        Dim CommonData As String
    End Structure
    Private Structure GasIntervalBaseInfoType
        Dim Names As String
        Dim LogNo As Long
        Dim Dates As DateTime
        Dim Last As DateTime
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
        Dim FolderID As String
        Dim Interval As Long
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long
        Dim LunchBreak As Integer
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure
    Private Structure GasIntervalListDataType
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As DateTime
        Dim MinDate As DateTime
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean
    End Structure



#End Region

#Region " Private Variables and Constans "

#End Region


#Region " Private Sub "
    ''' <summary>
    ''' Column and value lists are built in step, 22 of each with ID included, so adding or moving a
    ''' column means editing both lists at the same position. newID is joined in raw, while every
    ''' other value goes through Val2SqlStr for quoting.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim strSQL As String

        strSQL = "INSERT INTO SETUP2012("
        strSQL = strSQL & "ID, "
        strSQL = strSQL & "BUMP_LIMIT,"
        strSQL = strSQL & "BUMP_REMINDER,"
        strSQL = strSQL & "BUMP_REMINDER_GAS,"
        strSQL = strSQL & "BUMP_PAST_DUE_ACT,"
        strSQL = strSQL & "BUMP_TIME,"
        strSQL = strSQL & "BUMP_TOLERANCE,"
        strSQL = strSQL & "BUMP_CAL_TIME,"
        strSQL = strSQL & "BUMP_FAIL_CAL,"
        strSQL = strSQL & "CONFIRMATION_BEEP,"
        strSQL = strSQL & "OVERWRITE,"
        strSQL = strSQL & "CAL_LIMIT,"
        strSQL = strSQL & "CAL_REMINDER,"
        strSQL = strSQL & "CAL_REMINDER_GAS,"
        strSQL = strSQL & "CAL_PAST_DUE_ACT,"
        strSQL = strSQL & "ID_DISP,"
        strSQL = strSQL & "PUMP_ONOFF_DISP,"
        strSQL = strSQL & "BACKLIGHT_TIME,"
        strSQL = strSQL & "AUTO_ZERO,"
        strSQL = strSQL & "DEMAND_ZERO,"
        strSQL = strSQL & "PASSWORD_ONOFF,"
        ' The brackets make the SQL parser read PASSWORD as a column name rather than a keyword.
        strSQL = strSQL & "[PASSWORD]"
        strSQL = strSQL & ") VALUES ("
        strSQL = strSQL & newID & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpInterval.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpReminder.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpLimitChekALL) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","
        ' BumpCond supplies four columns in a row, from BUMP_TIME through BUMP_FAIL_CAL.
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpCond.threshold) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(ConfirmationBeep.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(CalLimitChekALL) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(PumpOffDisplay) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(AutoZero.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(Password.Read)
        strSQL = strSQL & ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub
    ''' <summary>
    ''' Writes 11 columns, ID included. The order of the Read values below must match the column
    ''' list exactly, because nothing checks names against values.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim strSQL As String

        strSQL = "INSERT INTO OTHER2012("
        strSQL = strSQL & "ID, "
        strSQL = strSQL & "SPEC_NO,"
        strSQL = strSQL & "FACTORY_SERIAL,"
        strSQL = strSQL & "BOARD_TYPE,"
        strSQL = strSQL & "BUMP_FUNC,"
        strSQL = strSQL & "OXY_ALARM_TYPE,"
        strSQL = strSQL & "ALARM_FUNC,"
        strSQL = strSQL & "STEL_TWA_FUNC,"
        strSQL = strSQL & "DESTINATION,"
        strSQL = strSQL & "BATTERY,"
        strSQL = strSQL & "PEAK_BAR_DISP"
        strSQL = strSQL & ") VALUES ("
        strSQL = strSQL & newID & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(SPENo.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(ManufactureNumber.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(Customize.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(BumpFunc.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(AlarmFunction.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(STEL_TWAFunction.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(Language.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(Battery.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(DispPeakBar.Read)

        strSQL = strSQL & ")"

        logOleDB.ExecuteSql(strSQL)
    End Sub
    ''' <summary>
    ''' Here LBMode supplies three columns, LBMODE, BARHOLE_TIME and LEAK_BUZZER, through its Data1,
    ''' Data2 and Data3. FlammablePattern.Data1 fills HC_MODE.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim strSQL As String

        strSQL = "INSERT INTO FACTORY2012("
        strSQL = strSQL & "ID, "
        strSQL = strSQL & "HC_MODE,"
        strSQL = strSQL & "ALARM_PATTERN,"
        strSQL = strSQL & "LBMODE,"
        strSQL = strSQL & "BARHOLE_TIME,"
        strSQL = strSQL & "LEAK_BUZZER,"
        strSQL = strSQL & "PPM_AUTO,"
        strSQL = strSQL & "ALARM_SILENCE,"
        strSQL = strSQL & "LUNCH_BREAK,"
        strSQL = strSQL & "DATA_LOG_CLEAR"
        strSQL = strSQL & ") VALUES ("
        strSQL = strSQL & newID & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(FlammablePattern.Data1) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(LBMode.Data1) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(LBMode.Data2) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(LBMode.Data3) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(ppmAuto.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(DataLogClear.Read)
        strSQL = strSQL & ")"
        logOleDB.ExecuteSql(strSQL)
    End Sub
    ''' <summary>
    ''' Writes 14 columns: the ID, two flow values, six zero values and five span values. Sensor
    ''' indexes 0 to 4 fill LEL, OXY, H2S, CO and VOL in that order, both for zero and for span.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim strSQL As String
        Dim i As Integer

        strSQL = "INSERT INTO INTERNAL2012("
        strSQL = strSQL & "ID, "
        strSQL = strSQL & "FLOW_OFFSET,"
        strSQL = strSQL & "FLOW_THRESHOLD,"
        strSQL = strSQL & "LEL_ZERO,"
        strSQL = strSQL & "OXY_ZERO,"
        strSQL = strSQL & "H2S_ZERO,"
        strSQL = strSQL & "CO_ZERO,"
        strSQL = strSQL & "VOL_ZERO,"
        strSQL = strSQL & "PPM_ZERO,"
        strSQL = strSQL & "LEL_SPAN,"
        strSQL = strSQL & "OXY_SPAN,"
        strSQL = strSQL & "H2S_SPAN,"
        strSQL = strSQL & "CO_SPAN,"
        strSQL = strSQL & "VOL_SPAN"
        strSQL = strSQL & ") VALUES ("
        strSQL = strSQL & newID & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(PressureOffset.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(FlowValueThreshold.Read) & ","
        ' Every value in this loop ends with a comma, even index 4, because the ShDry value for
        ' PPM_ZERO follows.
        For i = 0 To 4
            strSQL = strSQL & logOleDB.Val2SqlStr(ZeroCalibration.Read.SensorValue(i)) & ","
        Next
        strSQL = strSQL & logOleDB.Val2SqlStr(ShDry.Read) & ","
        ' IIf drops the comma after index 4, so the list closes with ")" and no trailing comma.
        For i = 0 To 4
            strSQL = strSQL & logOleDB.Val2SqlStr(GasCalibration.Read.SensorValue(i)) & IIf(i < 4, ",", "")
        Next
        strSQL = strSQL & ")"
        logOleDB.ExecuteSql(strSQL)
    End Sub
    ''' <summary>
    ''' USER, STATION and HC_LIST hold whole tables as multi-line, tab-separated text; Csv2UserList,
    ''' Csv2StationList and Csv2HcTable parse the same layout.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim TableStr As String = ""
        Dim strSQL As String

        strSQL = "INSERT INTO TABLE_DATA2012("
        strSQL = strSQL & "ID, "
        strSQL = strSQL & "[USER],"
        strSQL = strSQL & "STATION,"
        strSQL = strSQL & "HC_NO,"
        strSQL = strSQL & "HC_LIST"
        strSQL = strSQL & ") VALUES ("
        strSQL = strSQL & newID & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(UserList2Csv(vbTab)) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(StationList2Csv(vbTab)) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(HcTableNo.Read) & ","
        strSQL = strSQL & logOleDB.Val2SqlStr(HcTable2Csv(vbTab))
        strSQL = strSQL & ")"
        logOleDB.ExecuteSql(strSQL)
    End Sub
#End Region

#Region " Private Function "

    ''' <summary>
    ''' Returns 0 when ch is past the last sensor command index. Otherwise it returns ch when that
    ''' channel's name is not "---", and -1 when it is. For example, with m_SensorCmdCount = 5: ch =
    ''' 5 gives 0, and ch = 2 named "---" gives -1.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim currentGasPort As Short = -1
        If ch > m_SensorCmdCount - 1 Then
            Return 0
        End If

        If m_name.Read.Data(ch) <> "---" Then
            currentGasPort = ch
        End If

        Return currentGasPort
    End Function
    ''' <summary>
    ''' Always emits 128 lines of the form "number, sep, ID, CRLF", numbered from 1. With a tab
    ''' separator, entry 0 holding "A1" gives "1&lt;TAB&gt;A1" plus CRLF. StationID.Read.List must
    ''' therefore hold at least 128 entries.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim S1 As String = ""
        Dim i As Integer

        For i = 0 To 127
            S1 = S1 & (i + 1) & sep & StationID.Read.List(i) & vbCrLf
        Next

        Return S1
    End Function
    ''' <summary>
    ''' Reads one entry per CRLF-terminated line and keeps only field 1; the leading line number is
    ''' ignored. Text after the last CRLF is never read, so the final line must end with CRLF. The
    ''' number of lines alone sets how many list slots get written.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim FieldStr() As String
        Dim LineStr As String
        Dim GasIdx As Integer = 0
        Dim GasPoint As Integer

        Do
            GasPoint = InStr(Sstr, vbCrLf)
            If GasPoint = 0 Then Exit Sub

            ' InStr is 1-based, so GasPoint - 1 characters is exactly the text before the CR.
            LineStr = Mid(Sstr, 1, GasPoint - 1)

            ' CChar keeps only the first character of sep, so a separator longer than one
            ' character splits on that first character alone.
            FieldStr = LineStr.Split(CChar(sep))
            StationID.Read.List(GasIdx) = FieldStr(1)

            GasIdx += 1
            ' This skips only the CR, so each later line starts with the LF. That LF lands in
            ' field 0, which is discarded, so field 1 parses correctly.
            Sstr = Mid(Sstr, GasPoint + 1)
        Loop

    End Sub
    ''' <summary>
    ''' Same 128-line layout as StationList2Csv, filled from UserID.Read.List.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim S1 As String = ""
        Dim i As Integer

        For i = 0 To 127
            S1 = S1 & (i + 1) & sep & UserID.Read.List(i) & vbCrLf
        Next

        Return S1
    End Function
    ''' <summary>
    ''' Parses the same way as Csv2StationList. It also stops once every slot of UserID.Read.List is
    ''' filled, so extra lines are ignored.
    ''' </summary>
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim FieldStr() As String
        Dim LineStr As String
        Dim GasIdx As Integer = 0
        Dim GasPoint As Integer

        Do
            GasPoint = InStr(Ustr, vbCrLf)
            If GasPoint = 0 Then Exit Do

            LineStr = Mid(Ustr, 1, GasPoint - 1)

            FieldStr = LineStr.Split(CChar(sep))
            UserID.Read.List(GasIdx) = FieldStr(1)

            GasIdx += 1
            If GasIdx = UserID.Read.List.Length Then Exit Do

            Ustr = Mid(Ustr, GasPoint + 1)
        Loop

    End Sub
    ''' <summary>
    ''' Writes 5 rows, one per HC table entry, each holding two halves (j = 0 and j = 1) of six
    ''' fields apiece. The halves are joined by the extra sep added after the first. For row 1 this
    ''' gives fields 0 to 11: 1, Name0, FullScale0, Digit0, Unit0, Ratio0, 1, Name1, FullScale1,
    ''' Digit1, Unit1, Ratio1. Csv2HcTable reads the halves at fields 1 to 5 and 7 to 11.
    ''' </summary>
    Private Function HcTable2Csv(ByVal sep As String) As String
        Dim S1 As String = ""
        Dim i As Integer, j As Integer

        For i = 0 To 4
            For j = 0 To 1
                S1 = S1 & (i + 1)
                S1 = S1 & sep & HcTable.Read(i).Name(j)
                S1 = S1 & sep & HcTable.Read(i).FullScale(j)
                S1 = S1 & sep & HcTable.Read(i).Digit(j)
                S1 = S1 & sep & HcTable.Read(i).Unit(j)
                S1 = S1 & sep & HcTable.Read(i).Ratio(j)
                ' Without this separator, the first half's Ratio and the second half's row number
                ' would run together into one field. That would shift every later index read by
                ' Csv2HcTable.
                If j = 0 Then S1 = S1 & sep
            Next
            S1 = S1 & vbCrLf
        Next
        Return S1
    End Function
    ''' <summary>
    ''' Field 0 and field 6 hold the row number and are skipped. CSng converts the numeric fields
    ''' back to Single, so any non-numeric text there raises a conversion error. As in
    ''' Csv2StationList, only CRLF-terminated lines are read, and the line count decides how many
    ''' HcTable entries are written.
    ''' </summary>
    Private Sub Csv2HcTable(ByVal sep As String, ByVal Sstr As String)
        Dim FieldStr() As String
        Dim LineStr As String
        Dim GasIdx As Integer = 0
        Dim GasPoint As Integer

        Do
            GasPoint = InStr(Sstr, vbCrLf)
            If GasPoint = 0 Then Exit Sub

            LineStr = Mid(Sstr, 1, GasPoint - 1)

            FieldStr = LineStr.Split(CChar(sep))
            HcTable.Read(GasIdx).Name(0) = FieldStr(1)
            HcTable.Read(GasIdx).FullScale(0) = CSng(FieldStr(2))
            HcTable.Read(GasIdx).Digit(0) = CSng(FieldStr(3))
            HcTable.Read(GasIdx).Unit(0) = FieldStr(4)
            HcTable.Read(GasIdx).Ratio(0) = CSng(FieldStr(5))

            ' Fields 7 to 11 hold the second half written by HcTable2Csv when j = 1.
            HcTable.Read(GasIdx).Name(1) = FieldStr(7)
            HcTable.Read(GasIdx).FullScale(1) = CSng(FieldStr(8))
            HcTable.Read(GasIdx).Digit(1) = CSng(FieldStr(9))
            HcTable.Read(GasIdx).Unit(1) = FieldStr(10)
            HcTable.Read(GasIdx).Ratio(1) = CSng(FieldStr(11))

            GasIdx += 1

            ' This skips only the CR, so the leftover LF becomes part of the discarded field 0 on
            ' the next line.
            Sstr = Mid(Sstr, GasPoint + 1)
        Loop

    End Sub


#End Region

End Class
