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
    ''' Returns the SEQNO of a Log_Head row matching this header, or -1 when none exists. Rows
    ''' always match on serial, user and station; each type adds its Types (and Dates where one
    ''' row is kept per record).
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim dReader As System.Data.Common.DbDataReader
        Dim Fcount As Long
        Dim SQL As String

        SQL = "Select SEQNO From Log_Head Where "
        SQL = SQL & " SerialNo='" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "'"
        SQL = SQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        SQL = SQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"

        Select Case typ
            Case HeaderTypeEnums.enumHeadInterval
                ' InsertInterval stores Sampling 0 as Types 1 and any other as 9.
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & IIf(GasBase.Sampling = 0, 1, 9) & ";"
            Case HeaderTypeEnums.enumHeadAlarm, HeaderTypeEnums.enumHeadAlarmEvent
                SQL = SQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Types=" & CInt(typ) & ";"
            Case Else
                ' Trouble, power, setting and alarm check keep one header per detector.
                SQL = SQL & " And Types=" & CInt(typ) & ";"
        End Select

        dReader = logOleDB.SelectSql(SQL)
        If dReader.Read Then
            Fcount = CLng(dReader.GetValue(0))
        Else
            Fcount = -1
        End If
        dReader.Close()

        Return Fcount
    End Function

    ''' <summary>
    ''' Writes the Log_Head row of the interval just read (GasBase, GasLists) and its
    ''' Interval_Event rows, unless it is already stored.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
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

        Dim sql As String
        Dim ret As Object
        Dim logNo As Long
        sql = "SELECT MAX(SEQNO)+1 FROM Log_Head"
        ret = logOleDB.SelectSqlScalar(sql)
        If ret Is DBNull.Value Then logNo = 1 Else logNo = CLng(ret)

        sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H"
        For i As Integer = 1 To 6
            sql &= ",Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "DESIT,Gas" & i & "Enable,Gas" & i & "Point,Gas" & i & "Unit,Gas" & i & "UpperLimit,"
            sql &= "Gas" & i & "Max,Gas" & i & "Avr,Gas" & i & "Min,Gas" & i & "MaxDate,Gas" & i & "MinDate,Gas" & i & "Warning,Gas" & i & "Alarm,Gas" & i & "Stel,Gas" & i & "Twa,Gas" & i & "Ratio,Gas" & i & "Third,"
            sql &= "Gas" & i & "_IRHiFs,Gas" & i & "_IRHiChg,Gas" & i & "_IRHiPnt,Gas" & i & "_IRHiUnit"
        Next i
        sql &= ") Values ("
        sql &= logNo & ","
        sql &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        sql &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
        sql &= IIf(GasBase.Sampling = 0, 1, 9) & ","
        sql &= "'" & Model & "',"
        sql &= "'" & RomNumber.Read & "',"
        sql &= GasBase.Interval & ","
        sql &= GasBase.Sampling & ","
        sql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        sql &= GasBase.Dcount & ","
        sql &= GasBase.LunchBreak & ","
        sql &= GasBase.LEL_lo & "," & GasBase.LEL_hi & ","
        sql &= GasBase.ppm_lo & "," & GasBase.ppm_hi & ","
        sql &= GasBase.vol_lo & "," & GasBase.vol_hi & ","
        sql &= GasBase.A1H & ","
        ' Six gas groups: the five sensors and the temperature channel.
        For i As Integer = 0 To 5
            sql &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
            sql &= GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
            sql &= IIf(GasLists(i).Enabled, "True", "False") & ","
            sql &= GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
            sql &= GasLists(i).Upper_Limit & "','" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
            sql &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
            sql &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
            sql &= GasLists(i).Ratio & ",'" & GasLists(i).AlarmH & "',"
            sql &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
            sql &= IIf(i = 5, ");", ",")
        Next i
        logOleDB.ExecuteSql(sql)

        sql = "SELECT MAX(SEQNO)+1 FROM INTERVAL_EVENT"
        ret = logOleDB.SelectSqlScalar(sql)
        Dim evNo As Long
        If ret Is DBNull.Value Then evNo = 1 Else evNo = CLng(ret)
        ' Every event row is inserted, unit events included; RelNo ties it to the header.
        For l As Integer = 0 To mEventCount - 1
            sql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
            sql &= "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
            sql &= evNo & "," & logNo & ","
            sql &= "#" & Format(GasEvents(l).Dates, LocaleDateFormat) & "#,"
            sql &= "#" & Format(GasEvents(l).BaseDate, LocaleDateFormat) & "#,"
            sql &= GasEvents(l).Gas1Event & "," & GasEvents(l).Gas2Event & "," & GasEvents(l).Gas3Event & ","
            sql &= GasEvents(l).Gas4Event & "," & GasEvents(l).Gas5Event & "," & GasEvents(l).Gas6Event & ","
            sql &= "'" & Replace(GasEvents(l).CommonData, "'", "''") & "');"
            logOleDB.ExecuteSql(sql)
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

        Dim sql As String
        Dim ret As Object = logOleDB.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM Log_Head")
        If ret Is DBNull.Value Then relNo = 1 Else relNo = CLng(ret)

        sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H"
        For i As Integer = 1 To SensorCount
            sql &= ",Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "DESIT,Gas" & i & "Enable,Gas" & i & "Point,Gas" & i & "Unit,"
            sql &= "Gas" & i & "Max,Gas" & i & "Avr,Gas" & i & "Min,Gas" & i & "MaxDate,Gas" & i & "MinDate,Gas" & i & "Warning,Gas" & i & "Alarm,Gas" & i & "Stel,Gas" & i & "Twa,Gas" & i & "Ratio,Gas" & i & "Third,"
            sql &= "Gas" & i & "_IRHiFs,Gas" & i & "_IRHiChg,Gas" & i & "_IRHiPnt,Gas" & i & "_IRHiUnit"
        Next i
        sql &= ") Values ("
        sql &= relNo & ",'" & names & "',"
        sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        sql &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
        sql &= CInt(typ) & ","
        sql &= "'" & Model & "',"
        sql &= "'" & RomNumber.Read & "',"
        sql &= GasBase.Interval & ","
        sql &= GasBase.Sampling & ","
        sql &= "'-----',"
        sql &= GasBase.Dcount & ","
        sql &= GasBase.LunchBreak & ","
        sql &= GasBase.LEL_lo & "," & GasBase.LEL_hi & ","
        sql &= GasBase.ppm_lo & "," & GasBase.ppm_hi & ","
        sql &= GasBase.vol_lo & "," & GasBase.vol_hi & ","
        sql &= GasBase.A1H & ","
        For i As Integer = 0 To SensorCount - 1
            sql &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
            sql &= GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
            sql &= IIf(GasLists(i).Enabled, "True", "False") & ","
            sql &= GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
            sql &= GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
            sql &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
            sql &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
            sql &= GasLists(i).Ratio & ",'" & GasLists(i).AlarmH & "',"
            sql &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
            sql &= IIf(i = SensorCount - 1, ");", ",")
        Next i
        logOleDB.ExecuteSql(sql)
        Return relNo
    End Function

    ''' <summary>
    ''' WriteDates, Dates, LunchBreak, cradle, cal_Date_Pc/Date_Pc and process_err of history row
    ''' j: only rows at or after calDatePc belong to the station's run and carry its cradle and err.
    ''' </summary>
    Private Function HistRowHead(ByVal j As Integer, ByVal cradle As String, ByVal calDatePc As Date) As String
        Dim s As String = "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(j), LocaleDateFormat) & "#," & GasBase.LunchBreak & ","
        If calDatePc <> #12/31/1899# AndAlso mDates(j) >= calDatePc Then
            Return s & "'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
        End If
        Return s & "'',#12/31/1899#, 0,"
    End Function

    ''' <summary>
    ''' Stores the calibration history rows (mDates, GasDataHist) under the detector's
    ''' 'Calibration Histories' header; a row whose date is already stored is skipped.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim relNo As Long = HistHeader(logOleDB, HeaderTypeEnums.enumHeadHistory, "Calibration Histories")
        Dim sql As String
        Dim ret As Object
        Dim seqNo As Long
        For j As Integer = 0 To mCount - 1
            ret = logOleDB.SelectSqlScalar("SELECT count(*) FROM cHistory Where RelNo=" & relNo & " And Dates=#" & Format(mDates(j), LocaleDateFormat) & "#")
            If ret = 0 Then
                ret = logOleDB.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM cHistory")
                If ret Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(ret)
                sql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak,cradle,cal_Date_Pc,process_err"
                For i As Integer = 1 To SensorCount
                    sql &= ",Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "Desit,Gas" & i & "Point,Gas" & i & "Unit,Gas" & i & "Ratio,Gas" & i & "Enable,Gas" & i & "Before,Gas" & i & "After,"
                    sql &= "Gas" & i & "_IRHiFs,Gas" & i & "_IRHiChg,Gas" & i & "_IRHiPnt,Gas" & i & "_IRHiUnit,"
                    sql &= "Gas" & i & "Warning,Gas" & i & "Alarm,Gas" & i & "Third,Gas" & i & "Applied,Gas" & i & "Judge,"
                    sql &= "Gas" & i & "Applied_Zero,Gas" & i & "Zero_Judge,Gas" & i & "Before_Zero,Gas" & i & "After_Zero"
                Next i
                sql &= ") Values (" & seqNo & "," & relNo & ",'"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                sql &= HistRowHead(j, cradle, calDatePc)
                For i As Integer = 0 To SensorCount - 1
                    With GasDataHist(i, j)
                        sql &= "'" & Replace(GasLists(i).Names, "'", "''") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
                        sql &= GasLists(i).Points & ",'" & Replace(GasLists(i).Units, "'", "''") & "'," & GasLists(i).Ratio & "," & GasLists(i).Enabled & ",'"
                        sql &= .Before & "','" & .After & "',"
                        sql &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "',"
                        sql &= .Warn & "," & .Alarm & ",'" & .AlarmH & "','" & .Applied & "'," & .BumpJudge & ",'"
                        sql &= .AppliedZero & "','" & .JudgeZero & "','" & .BeforeZero & "','" & .AfterZero & "'"
                    End With
                    sql &= IIf(i = SensorCount - 1, ");", ",")
                Next i
                logOleDB.ExecuteSql(sql)
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Stores the bump test rows (mDates, GasDataHist) under the detector's 'Bump Test' header; a
    ''' row whose date is already stored is skipped.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim relNo As Long = HistHeader(logOleDB, HeaderTypeEnums.enumHeadBumpTest, "Bump Test")
        Dim sql As String
        Dim ret As Object
        Dim seqNo As Long
        For j As Integer = 0 To mCount - 1
            ret = logOleDB.SelectSqlScalar("SELECT count(*) FROM bump Where RelNo=" & relNo & " And Dates=#" & Format(mDates(j), LocaleDateFormat) & "#")
            If ret = 0 Then
                ret = logOleDB.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM bump")
                If ret Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(ret)
                sql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak,cradle,Date_Pc,process_err"
                For i As Integer = 1 To SensorCount
                    sql &= ",Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "Desit,Gas" & i & "Point,Gas" & i & "Unit,Gas" & i & "Ratio,Gas" & i & "Enable,Gas" & i & "Before,Gas" & i & "After,Gas" & i & "Judge,"
                    sql &= "Gas" & i & "_IRHiFs,Gas" & i & "_IRHiChg,Gas" & i & "_IRHiPnt,Gas" & i & "_IRHiUnit"
                Next i
                sql &= ") Values (" & seqNo & "," & relNo & ",'"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                sql &= g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                sql &= HistRowHead(j, cradle, calDatePc)
                For i As Integer = 0 To SensorCount - 1
                    sql &= "'" & Replace(GasLists(i).Names, "'", "''") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
                    sql &= GasLists(i).Points & ",'" & Replace(GasLists(i).Units, "'", "''") & "'," & GasLists(i).Ratio & "," & GasLists(i).Enabled & ",'"
                    sql &= GasDataHist(i, j).Before & "','" & GasDataHist(i, j).After & "'," & GasDataHist(i, j).BumpJudge & ","
                    sql &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                    sql &= IIf(i = SensorCount - 1, ");", ",")
                Next i
                logOleDB.ExecuteSql(sql)
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Keeps one latest-calibration row per serial number, user and station (deleted and written
    ''' again) from the detector's LastCalibration and gas settings.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim sql As String
        Dim seqNo As Long
        Dim ret As Object

        sql = "Delete From cLatestHist Where "
        sql &= " SerialNo='" & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "'"
        sql &= " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        sql &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(sql)

        ret = logOleDB.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM cLatestHist")
        If ret Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(ret)

        sql = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit"
        For i As Integer = 1 To SensorCmdCount
            sql &= ",Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "Desit,Gas" & i & "Point,Gas" & i & "Unit,Gas" & i & "Ratio,Gas" & i & "Enable,Gas" & i & "AutoCal,Gas" & i & "CalDate,Gas" & i & "Before,Gas" & i & "After,"
            sql &= "Gas" & i & "_IRHiFs,Gas" & i & "_IRHiChg,Gas" & i & "_IRHiPnt,Gas" & i & "_IRHiUnit"
        Next i
        sql &= ") Values (" & seqNo & ",'"
        sql &= g_ClsOther.ChkNullsQuotes(User, 16) & "','"
        sql &= Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "','"
        sql &= g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        sql &= "#" & Format(Now(), LocaleDateFormat) & "#,"
        sql &= CalibrationPeriodCheckMethod.Read & ","
        For idx As Integer = 0 To SensorCmdCount - 1
            sql &= "'" & Replace(Name.Read.Data(idx), "'", "''") & "',"
            sql &= FullScale.Read.Data(idx) & "," & Digit.Read.Data(idx) & "," & Point.Read.Point(idx) & ",'"
            sql &= Replace(g_ClsOther.CodeUnitStr(Unit.Read.Data(idx)), "'", "''") & "',"
            ' The GX-3R has no relative sensitivity and no IR high range: -101.
            sql &= -101 & ","
            sql &= IIf(GasCombination.Read.Sensor(idx) > 0, "True", "False") & ","
            sql &= AutoCALDensity.Read.SensorValue(idx) & ","
            sql &= "#" & Format(LastCalibration.Read.CalDate(idx), LocaleDateFormat) & "#,"
            sql &= LastCalibration.Read.Before(idx) & "," & LastCalibration.Read.After(idx) & ","
            sql &= "-101,-101,-101,'-101'"
            sql &= IIf(idx = SensorCmdCount - 1, ");", ",")
        Next idx
        logOleDB.ExecuteSql(sql)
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
