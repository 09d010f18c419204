Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class GX3R
    Inherits BaseDevice

#Region "Constants"
    Private Const NO_VALUE As Integer = -101
    Private Const NO_ERROR As Integer = 0
    Private Const DIC_Nack As Char = Chr(&H15)
    ' Lock shared with the other models' database imports (the same placeholder as GX2012's).
    Private Const ConstCryptPW2 As String = "<db-password>"

    Private Enum ErrorCodeTypes
        NormalEnd = 0
        err_DRDataCheck = -5
        err_other = -9
    End Enum

    ''' <summary>
    ''' The sensor type follows the slot: slot 0 is O2, slot 1 the canister, the rest gas.
    ''' </summary>
    Private Enum SensorTypes
        O2 = 0
        Canister = 1
        Gas = 2
    End Enum

    ''' <summary>
    ''' Values of SDMDataCal/SDMDataBump PassFail: 0 prints PASS and 1 prints FAIL.
    ''' </summary>
    Friend Enum EnumPassFail
        PASS = 0
        UNFITTED = 1
    End Enum
#End Region

    ''' <summary>
    ''' Set by getAllParameter when a read fails but the detector is still docked.
    ''' </summary>
    Friend Property ErrorOccured() As Boolean
        Get
            Return m_ErrorOccured
        End Get
        Set(ByVal value As Boolean)
            m_ErrorOccured = value
        End Set
    End Property

    ''' <summary>
    ''' An alarm set point of the LI reply; asterisks (no value) give -101.
    ''' </summary>
    Private Function CheckToGasValue(ByVal s As String) As Single
        If s.Trim() = "" OrElse s.Trim().Replace("*", "") = "" Then Return -101.0F
        Return CSngComma(s)
    End Function

#Region "Log download"
    ''' <summary>
    ''' Inserts one row into table; the values go in as the parameters @p0, @p1, ... in the order
    ''' of the columns.
    ''' </summary>
    Private Shared Sub InsertRow(ByVal logOleDB As OleDbCon, ByVal table As String, ByVal cols As List(Of String), ByVal vals As List(Of Object))
        Dim marks(cols.Count - 1) As String
        For i As Integer = 0 To cols.Count - 1
            marks(i) = "@p" & i
        Next
        logOleDB.ExecuteSql("INSERT INTO " & table & " (" & String.Join(",", cols.ToArray()) & ") VALUES (" & String.Join(",", marks) & ")", vals.ToArray())
    End Sub

    ''' <summary>
    ''' MAX(SEQNO)+1 of table, 1 when it is empty.
    ''' </summary>
    Private Shared Function NextSeqNo(ByVal logOleDB As OleDbCon, ByVal table As String) As Long
        Dim ret As Object = logOleDB.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM " & table)
        If ret Is Nothing OrElse ret Is DBNull.Value Then Return 1
        Return CLng(ret)
    End Function

    ''' <summary>
    ''' The header columns of Log_Head and GasBase's values, Types and FolderID given.
    ''' </summary>
    Private Sub AddHeadColumns(ByVal cols As List(Of String), ByVal vals As List(Of Object), ByVal seqNo As Long, ByVal names As String, ByVal types As Integer, ByVal folderID As String)
        cols.AddRange(New String() {"SeqNo", "[Names]", "Dates", "[Last]", "UserID", "StationID", "SerialNo", "Types", "Model", "RomNum", "[Interval]", "Sampling", "FolderID", "Dcount", "LunchBreak", "LEL_lo", "LEL_hi", "ppm_lo", "ppm_hi", "vol_lo", "vol_hi", "A1H"})
        vals.AddRange(New Object() {seqNo, IIf(Len(names) > 0, names, " "), GasBase.Dates, GasBase.Last, g_ClsOther.ChkNulls(GasBase.UserID, 16), g_ClsOther.ChkNulls(GasBase.StationID, 16), g_ClsOther.ChkNulls(GasBase.SerialNo, 20), types, Model, RomNumber.Read, GasBase.Interval, GasBase.Sampling, IIf(Len(folderID) > 0, folderID, " "), GasBase.Dcount, GasBase.LunchBreak, GasBase.LEL_lo, GasBase.LEL_hi, GasBase.ppm_lo, GasBase.ppm_hi, GasBase.vol_lo, GasBase.vol_hi, GasBase.A1H})
    End Sub

    ''' <summary>
    ''' The gas columns of Log_Head for gases 1 to count from GasLists.
    ''' </summary>
    Private Sub AddHeadGasColumns(ByVal cols As List(Of String), ByVal vals As List(Of Object), ByVal count As Integer)
        For i As Integer = 0 To count - 1
            Dim g As String = "Gas" & (i + 1)
            With GasLists(i)
                cols.AddRange(New String() {g & "Name", g & "Full", g & "DESIT", g & "Enable", g & "Point", g & "Unit", g & "UpperLimit", g & "Max", g & "Avr", g & "Min", g & "MaxDate", g & "MinDate", g & "Warning", g & "Alarm", g & "Stel", g & "Twa", g & "Ratio", g & "Third", g & "_IRHiFs", g & "_IRHiChg", g & "_IRHiPnt", g & "_IRHiUnit"})
                vals.AddRange(New Object() {IIf(Len(.Names) > 0, .Names, " "), .FullScale, .Digit, .Enabled, .Points, IIf(Len(.Units) > 0, .Units, " "), .Upper_Limit, .Max, .Avr, .Min, .MaxDate, .MinDate, .Warning, .Alarm, .Stel, .Twa, .Ratio, .AlarmH, .IR_Hi_FullScale, .IR_Hi_Chg, .IR_Hi_Point, .IR_Hi_Unit})
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns the SEQNO of a Log_Head row matching this header, or -1 when none exists. Rows
    ''' always match on serial, user and station; each type adds its Types (and Dates where one
    ''' row is kept per record).
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim SQL As String = "Select SEQNO From Log_Head Where SerialNo=@p0 And UserID=@p1 And StationID=@p2 And Types=@p3"
        Dim types As Integer = typ
        ' InsertInterval stores Sampling 0 as Types 1 and any other as 9.
        If typ = HeaderTypeEnums.enumHeadInterval Then types = IIf(GasBase.Sampling = 0, 1, 9)
        Select Case typ
            Case HeaderTypeEnums.enumHeadInterval, HeaderTypeEnums.enumHeadAlarm, HeaderTypeEnums.enumHeadAlarmEvent
                SQL &= " And Dates=@p4"
            Case Else
                ' Histories, trouble, power, setting and alarm check keep one header per detector.
        End Select

        Dim vals As New List(Of Object)(New Object() {g_ClsOther.ChkNulls(GasBase.SerialNo, 20), g_ClsOther.ChkNulls(GasBase.UserID, 16), g_ClsOther.ChkNulls(GasBase.StationID, 16), types})
        If SQL.EndsWith("@p4") Then vals.Add(GasBase.Dates)
        Dim Fcount As Long = -1
        Dim dReader As System.Data.Common.DbDataReader = logOleDB.SelectSql(SQL, vals.ToArray())
        If dReader.Read Then Fcount = CLng(dReader.GetValue(0))
        dReader.Close()
        Return Fcount
    End Function

    ''' <summary>
    ''' Writes the Log_Head row of the interval just read (GasBase, GasLists) and its
    ''' Interval_Event rows, unless it is already stored.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        ' The identity of the last interval read heads the power and setting events (GX3R.17, .18).
        m_lastinterval.UserID = GasBase.UserID
        m_lastinterval.StationID = GasBase.StationID
        m_lastinterval.SerialNo = GasBase.SerialNo
        ' With Sampling 1 and no bar hole, nothing is written.
        If GasBase.Sampling = 1 And GasBase.BarHole = False Then Exit Sub
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 Then Exit Sub

        ' A unit event (gas 1 -173/-174/-175/-137 or any gas -137, no other code below -101 in
        ' gases 2 to 6) is stored but left out of Dcount.
        Dim flag1, flag2 As Boolean
        mUnitEventCount = 0
        For l As Integer = 0 To mEventCount - 1
            flag1 = False
            flag2 = False
            Select Case GasEvents(l).Gas1Event
                Case -173, -174, -175, -137 : flag1 = True
            End Select
            For Each ev As Integer In New Integer() {GasEvents(l).Gas2Event, GasEvents(l).Gas3Event, GasEvents(l).Gas4Event, GasEvents(l).Gas5Event, GasEvents(l).Gas6Event}
                Select Case ev
                    Case -137 : flag1 = True
                    Case Is < -101 : flag2 = True
                End Select
            Next
            If flag1 And Not flag2 Then mUnitEventCount += 1
        Next l

        If GasBase.Names <> "" Then
            Dim logFile As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
            Dim fh As Integer = FreeFile()
            FileOpen(fh, logFile, OpenMode.Binary, OpenAccess.Read)
            ' The trend file holds 32-byte records.
            GasBase.Dcount = LOF(fh) / 32 + mEventCount - mUnitEventCount
            FileClose(fh)
        Else
            GasBase.Dcount = mEventCount - mUnitEventCount
        End If

        Dim logNo As Long = NextSeqNo(logOleDB, "Log_Head")
        Dim cols As New List(Of String)
        Dim vals As New List(Of Object)
        AddHeadColumns(cols, vals, logNo, GasBase.Names, IIf(GasBase.Sampling = 0, 1, 9), GasBase.FolderID)
        ' Six gas groups: the five sensors and the temperature channel.
        AddHeadGasColumns(cols, vals, 6)
        InsertRow(logOleDB, "Log_Head", cols, vals)

        ' Every event row is inserted, unit events included; RelNo ties it to the header.
        Dim evNo As Long = NextSeqNo(logOleDB, "INTERVAL_EVENT")
        For l As Integer = 0 To mEventCount - 1
            With GasEvents(l)
                logOleDB.ExecuteSql("Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10)", _
                    evNo, logNo, .Dates, .BaseDate, .Gas1Event, .Gas2Event, .Gas3Event, .Gas4Event, .Gas5Event, .Gas6Event, .CommonData)
            End With
            evNo += 1
        Next l
    End Sub

    ''' <summary>
    ''' Reads every alarm trend of the dump: each written alarm sector starts with a header (EE EE,
    ''' big-endian trend number), and the trend number's sector holds LG_ALARM_RECORD samples of
    ''' LG_ALARM_DATA_SZ bytes after AlarmTrendSectorGap. Returns 0, or -9 after a rollback.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim st_ptr As Long
        Dim et_ptr As Long
        Dim d_ptr As Long
        Dim p_st As Long
        Dim frm As Integer
        Dim buff() As Byte
        Dim idx As Integer
        Dim rec_no As Long
        Dim saved As Boolean = True

        getAlarmSp(fpath, p_st, et_ptr, d_ptr)
        If p_st = -1 Or d_ptr = 0 Then Return 0
        Try
            logOleDB.Begin()
            frm = FreeFile()
            FileOpen(frm, fpath, OpenMode.Binary, OpenAccess.Read)
            st_ptr = p_st
            Do
                buff = getFlashDump(frm, st_ptr, LG_ALARM_HEAD_SZ)
                idx = 0
                If buff(idx) = &HEE And buff(idx + 1) = &HEE Then
                    rec_no = CLng(buff(idx + 2)) * 256 + buff(idx + 3)
                    If Not saved Then
                        InsertAlarmTrend(logOleDB)
                        saved = True
                    End If
                    ClearHeaderBuffer()
                    SetHeader(buff, idx, logOleDB, 1)
                    saved = False
                    Dim TFNAME As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                    Dim TfNum As Integer = FreeFile()
                    FileOpen(TfNum, TFNAME, OpenMode.Binary, OpenAccess.Write)
                    Try
                        buff = getFlashDump(frm, AlarmTrendSectorSp + AlarmTrendSectorSz * rec_no + AlarmTrendSectorGap, LG_ALARM_RECORD * LG_ALARM_DATA_SZ)
                        ' The samples start 360 intervals before the alarm.
                        For i As Integer = 0 To LG_ALARM_RECORD - 1
                            SetAlarmData(buff, i * LG_ALARM_DATA_SZ, TfNum, i + 1, i - 360)
                        Next
                    Finally
                        FileClose(TfNum)
                    End Try
                End If
                ' d_ptr 3: the headers wrap; run to AlarmHeadSectorEp, go on from
                ' AlarmHeadSectorSp and stop at et_ptr.
                If d_ptr <> 3 Then
                    If st_ptr < et_ptr Then st_ptr += AlarmHeadSectorSz Else Exit Do
                Else
                    If st_ptr < AlarmHeadSectorEp Then
                        st_ptr += AlarmHeadSectorSz
                    Else
                        st_ptr = AlarmHeadSectorSp
                        d_ptr = -1
                    End If
                End If
            Loop
            If Not saved Then InsertAlarmTrend(logOleDB)
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(frm)
        End Try
    End Function

    ''' <summary>
    ''' One alarm trend sample at st: two leading bytes, then a big-endian code for each of the six
    ''' channels. Sample recNo is written to the trend file at Apnt intervals from the alarm date.
    ''' </summary>
    Private Sub SetAlarmData(ByVal vData() As Byte, ByVal st As Integer, ByVal Tfno As Integer, ByVal recNo As Long, ByVal Apnt As Integer)
        Dim OnDate As Date = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
        For k As Integer = 0 To 5
            Dim i As Integer = st + 2 + k * 2
            Dim code As Integer = isConcentration(vData(i), vData(i + 1))
            Dim cdata As Single
            If code <> 0 Then
                cdata = code
            ElseIf GasLists(k).Points <> -101 Then
                ' Points is the number of decimals: 250 with Points 1 gives 25.0.
                cdata = g_ClsOther.code2ppm(vData(i) * 256 + vData(i + 1)) / (10 ^ GasLists(k).Points)
            Else
                cdata = -101
            End If
            PutData(recNo, Tfno, k + 1, cdata, OnDate)
        Next
    End Sub
#End Region

#Region "History"
    ''' <summary>
    ''' Log_Head row of a calibration (Types 3) or bump test (Types 10) history, made once per
    ''' detector; returns its SEQNO.
    ''' </summary>
    Private Function HistHeader(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums, ByVal names As String) As Long
        Dim relNo As Long = CheckDuplicate(logOleDB, typ)
        If relNo >= 0 Then Return relNo
        relNo = NextSeqNo(logOleDB, "Log_Head")
        Dim cols As New List(Of String)
        Dim vals As New List(Of Object)
        AddHeadColumns(cols, vals, relNo, names, typ, "-----")
        AddHeadGasColumns(cols, vals, SensorCount)
        InsertRow(logOleDB, "Log_Head", cols, vals)
        Return relNo
    End Function

    ''' <summary>
    ''' The columns every history row starts with. Only rows at or after calDatePc belong to the
    ''' station's own run and carry its cradle and err; the others get "", 12/31/1899 and 0.
    ''' </summary>
    Private Sub AddHistColumns(ByVal cols As List(Of String), ByVal vals As List(Of Object), ByVal seqNo As Long, ByVal relNo As Long, ByVal j As Integer, ByVal cradle As String, ByVal calDatePc As Date, ByVal pcDateColumn As String)
        Dim own As Boolean = calDatePc <> #12/31/1899# AndAlso mDates(j) >= calDatePc
        cols.AddRange(New String() {"SeqNo", "RelNo", "UserID", "StationID", "SerialNo", "WriteDates", "Dates", "LunchBreak", "cradle", pcDateColumn, "process_err"})
        vals.AddRange(New Object() {seqNo, relNo, g_ClsOther.ChkNulls(GasBase.UserID, 16), g_ClsOther.ChkNulls(GasBase.StationID, 16), g_ClsOther.ChkNulls(GasBase.SerialNo, 20), Now, mDates(j), GasBase.LunchBreak, IIf(own, cradle, ""), IIf(own, calDatePc, #12/31/1899#), IIf(own, err, 0)})
    End Sub

    ''' <summary>
    ''' The settings columns of gas i in a history row (from GasLists) and its two readings.
    ''' </summary>
    Private Sub AddHistGasColumns(ByVal cols As List(Of String), ByVal vals As List(Of Object), ByVal i As Integer, ByVal j As Integer)
        Dim g As String = "Gas" & (i + 1)
        With GasLists(i)
            cols.AddRange(New String() {g & "Name", g & "Full", g & "Desit", g & "Point", g & "Unit", g & "Ratio", g & "Enable", g & "Before", g & "After", g & "_IRHiFs", g & "_IRHiChg", g & "_IRHiPnt", g & "_IRHiUnit"})
            vals.AddRange(New Object() {.Names, .FullScale, .Digit, .Points, .Units, .Ratio, .Enabled, GasDataHist(i, j).Before, GasDataHist(i, j).After, .IR_Hi_FullScale, .IR_Hi_Chg, .IR_Hi_Point, .IR_Hi_Unit})
        End With
    End Sub

    ''' <summary>
    ''' True when table already holds a row of this date under relNo.
    ''' </summary>
    Private Shared Function HistRowExists(ByVal logOleDB As OleDbCon, ByVal table As String, ByVal relNo As Long, ByVal dates As Date) As Boolean
        Dim dr As System.Data.Common.DbDataReader = logOleDB.SelectSql("SELECT count(*) FROM " & table & " Where RelNo=@p0 And Dates=@p1", relNo, dates)
        Dim found As Boolean = dr.Read() AndAlso CLng(dr.GetValue(0)) > 0
        dr.Close()
        Return found
    End Function

    ''' <summary>
    ''' Stores the calibration history rows (mDates, GasDataHist) under the detector's
    ''' 'Calibration Histories' header; a row whose date is already stored is skipped.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim relNo As Long = HistHeader(logOleDB, HeaderTypeEnums.enumHeadHistory, "Calibration Histories")
        For j As Integer = 0 To mCount - 1
            If Not HistRowExists(logOleDB, "cHistory", relNo, mDates(j)) Then
                Dim cols As New List(Of String)
                Dim vals As New List(Of Object)
                AddHistColumns(cols, vals, NextSeqNo(logOleDB, "cHistory"), relNo, j, cradle, calDatePc, "cal_Date_Pc")
                For i As Integer = 0 To SensorCount - 1
                    AddHistGasColumns(cols, vals, i, j)
                    Dim g As String = "Gas" & (i + 1)
                    With GasDataHist(i, j)
                        cols.AddRange(New String() {g & "Warning", g & "Alarm", g & "Third", g & "Applied", g & "Judge", g & "Applied_Zero", g & "Zero_Judge", g & "Before_Zero", g & "After_Zero"})
                        vals.AddRange(New Object() {.Warn, .Alarm, .AlarmH, .Applied, .BumpJudge, .AppliedZero, .JudgeZero, .BeforeZero, .AfterZero})
                    End With
                Next i
                InsertRow(logOleDB, "cHistory", cols, vals)
            End If
            ' A row of the station's own run gives the result mail its readings and time.
            If calDatePc <> #12/31/1899# AndAlso mDates(j) >= calDatePc Then
                For i As Integer = 0 To SensorCount - 1
                    If GasDataHist(i, j).BumpJudge <> 0 Then
                        m_SDMMailCal(i).Before_TestGas = GasDataHist(i, j).Before
                        m_SDMMailCal(i).After_TestResult = GasDataHist(i, j).After
                        m_SDMMailCal(i).ResultTime = mDates(j)
                    End If
                Next i
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Stores the bump test rows (mDates, GasDataHist) under the detector's 'Bump Test' header; a
    ''' row whose date is already stored is skipped.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim relNo As Long = HistHeader(logOleDB, HeaderTypeEnums.enumHeadBumpTest, "Bump Test")
        For j As Integer = 0 To mCount - 1
            If Not HistRowExists(logOleDB, "bump", relNo, mDates(j)) Then
                Dim cols As New List(Of String)
                Dim vals As New List(Of Object)
                AddHistColumns(cols, vals, NextSeqNo(logOleDB, "bump"), relNo, j, cradle, calDatePc, "Date_Pc")
                For i As Integer = 0 To SensorCount - 1
                    AddHistGasColumns(cols, vals, i, j)
                    cols.Add("Gas" & (i + 1) & "Judge")
                    vals.Add(GasDataHist(i, j).BumpJudge)
                Next i
                InsertRow(logOleDB, "bump", cols, vals)
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Keeps one latest-calibration row per serial number, user and station (deleted and written
    ''' again) from the detector's LastCalibration and gas settings.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim serial As String = g_ClsOther.ChkNulls(SerialNo, 20)
        Dim userID As String = g_ClsOther.ChkNulls(User, 16)
        Dim stationID As String = g_ClsOther.ChkNulls(Station, 16)
        logOleDB.ExecuteSql("Delete From cLatestHist Where SerialNo=@p0 And UserID=@p1 And StationID=@p2", serial, userID, stationID)

        Dim cols As New List(Of String)(New String() {"SeqNo", "UserID", "SerialNo", "StationID", "WriteDates", "CalLimit"})
        Dim vals As New List(Of Object)(New Object() {NextSeqNo(logOleDB, "cLatestHist"), userID, serial, stationID, Now, CalibrationPeriodCheckMethod.Read})
        For idx As Integer = 0 To SensorCmdCount - 1
            Dim g As String = "Gas" & (idx + 1)
            cols.AddRange(New String() {g & "Name", g & "Full", g & "Desit", g & "Point", g & "Unit", g & "Ratio", g & "Enable", g & "AutoCal", g & "CalDate", g & "Before", g & "After", g & "_IRHiFs", g & "_IRHiChg", g & "_IRHiPnt", g & "_IRHiUnit"})
            ' The GX-3R has no relative sensitivity and no IR high range: -101.
            vals.AddRange(New Object() {Name.Read.Data(idx), FullScale.Read.Data(idx), Digit.Read.Data(idx), Point.Read.Point(idx), g_ClsOther.CodeUnitStr(Unit.Read.Data(idx)), -101, GasCombination.Read.Sensor(idx) > 0, _
                AutoCALDensity.Read.SensorValue(idx), LastCalibration.Read.CalDate(idx), LastCalibration.Read.Before(idx), LastCalibration.Read.After(idx), -101, -101, -101, "-101"})
        Next idx
        InsertRow(logOleDB, "cLatestHist", cols, vals)
    End Sub
#End Region

#Region "EXTRA gas"
    ''' <summary>
    ''' Entry 1 of the slot-5 gas table (LIData row 4) is the "EXTRA" gas, whose settings are the
    ''' detector's own. When slot 5 is set to it, the entry takes the gas data, alarm points and
    ''' limits just read for slot 5, so the table lists the gas actually in use.
    ''' </summary>
    Private Sub EXTRA2LI()
        Const slot As Integer = 4
        With LIData(slot, 1)
            .Name3 = AllGasData.Read.GasName3(slot)
            .Name = AllGasData.Read.GasName(slot)
            .FullScale = AllGasData.Read.FullScale(slot)
            .Digit = AllGasData.Read.Digit(slot)
            .Point = Point.Read.Point(slot)
            .Unit = AllGasData.Read.Unit(slot)
            .Warn = FirstAlarm.Read.SensorValue(slot)
            .Alarm = SecondAlarm.Read.SensorValue(slot)
            .AlarmH = ThirdAlarm.Read.SensorValue(slot)
            .Stel = STELAlarm.Read.SensorValue(slot)
            .Twa = TWAAlarm.Read.SensorValue(slot)
            .AutoCal = AutoCALDensity.Read.SensorValue(slot)
            .AlarmLoLimit = LimitAlarm.Under.SensorValue(slot)
            .AlarmHiLimit = LimitAlarm.Upper.SensorValue(slot)
            .StelLoLimit = LimitSTEL.Under.SensorValue(slot)
            .StelHiLimit = LimitSTEL.Upper.SensorValue(slot)
            .TWALoLimit = LimitTWA.Under.SensorValue(slot)
            .TWAHiLimit = LimitTWA.Upper.SensorValue(slot)
            .CalLoLimit = LimitCalCons.Under.SensorValue(slot)
            .CalHiLimit = LimitCalCons.Upper.SensorValue(slot)
        End With
    End Sub

    ''' <summary>
    ''' Reads every setting again after the instrument form changed the gas table (False) or
    ''' restored the alarm settings (True), and stores them as a new device log, without a log
    ''' download.
    ''' </summary>
    Friend Sub getExtra(ByVal afterRecovery As Boolean)
        Dim keep As Integer = intTmp
        intTmp = 0
        Try
            getAllParameter()
        Finally
            intTmp = keep
        End Try
    End Sub
#End Region

End Class
