' This part of the EAGLE2 device class moves logged readings into an OLE DB log database and into
' per-session trend files. InsertInterval writes one Log_Head header row for the current session,
' followed by one Interval_Event row per buffered gas event. CheckDuplicate stops a header from
' being stored twice. AlarmTrendFileRead walks the alarm header sectors of a flash dump file and
' hands each alarm's trend block to SetAlarmData one record at a time, all inside a single
' transaction. All of these methods share the GasBase, GasLists, GasEvents and TimeCount state,
' which a header must fill before the data is written.
Imports DockingE2.General
Imports System.Data.OleDb
Imports DockingE2.BaseCommunication
Imports System.Math
Imports DockingE2.mdlCalibrationStation

Partial Public Class EAGLE2
    Inherits DockingE2.BaseDevice

    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        ' A session with Sampling 1 is stored here only when it is a bar-hole session, and a
        ' bar-hole session is dropped when Dates plus one Interval in seconds falls after Last.
        If GasBase.Sampling = 1 And Not GasBase.BarHole Then Exit Sub
        If GasBase.BarHole Then
            ' it seems is possible that Barhole occur before last one.
            If GasBase.Dates.AddSeconds(GasBase.Interval) > GasBase.Last Then Exit Sub
        End If
        ' The interval type adds no date or type condition in CheckDuplicate, so any existing
        ' header with the same serial, user and station stops the insert.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 Then Exit Sub
        Dim noEvent As Boolean
        Dim rangeSpillover As Boolean

        ' Counts the events that set noEvent and do not set rangeSpillover. Dcount below leaves
        ' these events out, but every event is still inserted as an Interval_Event row.
        mUnitEventCount = 0
        For i As Integer = 0 To mEventCount - 1
            noEvent = False
            rangeSpillover = False
            Select Case GasEvents(i).Gas1Event
                Case -173, -174, -175, -137 : noEvent = True
            End Select
            Select Case GasEvents(i).Gas2Event
                Case -137 : noEvent = True
                ' Case clauses are tried in order, so -137 sets only noEvent here and never counts
                ' as a spillover.
                Case Is < -101 : rangeSpillover = True
            End Select
            Select Case GasEvents(i).Gas3Event
                Case -137 : noEvent = True
                Case Is < -101 : rangeSpillover = True
            End Select
            Select Case GasEvents(i).Gas4Event
                Case -137 : noEvent = True
                Case Is < -101 : rangeSpillover = True
            End Select
            Select Case GasEvents(i).Gas5Event
                Case -137 : noEvent = True
                Case Is < -101 : rangeSpillover = True
            End Select
            Select Case GasEvents(i).Gas6Event
                Case -137 : noEvent = True
                Case Is < -101 : rangeSpillover = True
            End Select

            ' For example, an event with Gas1Event -173 and every other gas at -137 is counted,
            ' but the same event with Gas3Event -150 is not.
            If noEvent And Not rangeSpillover Then
                mUnitEventCount += 1
            End If
        Next

        If Not GasBase.Names = "" Then
            Dim DestFile As String
            ' This trend file path has the same form that AlarmTrendFileRead writes to.
            DestFile = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" _
                & ValideName(Trim(GasBase.SerialNo)) & "\" _
                & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" _
                & ValideName(GasBase.Names) & ".Dat"
            Dim dd As Integer = FreeFile()
            FileOpen(dd, DestFile, OpenMode.Binary, OpenAccess.Read)
            ' The trend file is taken as whole 32-byte records. For example, a 640-byte file with
            ' 10 events, 3 of them counted above, gives 20 + 10 - 3 = 27.
            GasBase.Dcount = (LOF(dd) / 32) + mEventCount - mUnitEventCount
            FileClose(dd)
        Else
            GasBase.Dcount = mEventCount - mUnitEventCount
        End If

        Dim seq As String
        Dim sqlresp As Object
        Dim nSeqNo As Long
        Dim sSQL As String


        ' Create the Log_Head Header
        seq = "SELECT MAX(SEQNO)+1"
        seq += " FROM Log_Head"
        sqlresp = logOleDB.SelectSqlScalar(seq)
        ' MAX returns null on an empty table, so the first header gets sequence number 1.
        If sqlresp Is DBNull.Value Then
            nSeqNo = 1
        Else
            nSeqNo = sqlresp
        End If

        ' The value list below must follow this column order exactly, including twenty columns per
        ' gas.
        sSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        sSQL += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        sSQL += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        sSQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        sSQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
        sSQL += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
        sSQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        sSQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
        sSQL += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
        sSQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        sSQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
        sSQL += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
        sSQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        sSQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
        sSQL += "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
        sSQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
        sSQL += "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
        sSQL += "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
        sSQL += "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
        sSQL += ") Values ("

        sSQL &= nSeqNo & ","
        ' Single quotes are doubled for the SQL literal, and an empty name is stored as one space.
        sSQL &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        ' The hash marks make these Access-style date literals in LocaleDateFormat.
        sSQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sSQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"

        ' This Types value must agree with the Activity branch of CheckDuplicate, which picks the
        ' same type from Sampling.
        If (GasBase.Sampling = 0) Then
            sSQL &= 1 & ","
        Else
            sSQL &= HeaderTypeEnums.enumHeadInterval & ","
        End If
        sSQL &= "'" & Model & "',"
        sSQL &= RomNumber.Read & ","
        sSQL &= GasBase.Interval & ","
        sSQL &= GasBase.Sampling & ","
        sSQL &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        sSQL &= GasBase.Dcount & ","

        sSQL &= GasBase.LunchBreak & ","
        sSQL &= GasBase.LEL_lo & ","
        sSQL &= GasBase.LEL_hi & ","
        sSQL &= GasBase.ppm_lo & ","
        sSQL &= GasBase.ppm_hi & ","
        sSQL &= GasBase.vol_lo & ","
        sSQL &= GasBase.vol_hi & ","

        ' Each pass appends the twenty values of one gas in column order. The sixth pass closes
        ' the statement, and every other pass adds a separating comma.
        For I As Integer = 0 To 5
            sSQL = sSQL & "'" & IIf(Len(GasLists(I).Names) > 0, Replace(GasLists(I).Names, "'", "''"), " ") & "',"
            sSQL = sSQL & GasLists(I).FullScale & ","
            sSQL = sSQL & GasLists(I).Digit & ","
            sSQL = sSQL & IIf(GasLists(I).Enabled, "True", "False") & ","
            sSQL = sSQL & GasLists(I).Points & ",'"
            sSQL = sSQL & IIf(Len(GasLists(I).Units) > 0, Replace(GasLists(I).Units, "'", "''"), " ") & "',"
            sSQL = sSQL & GasLists(I).Max & ","
            sSQL = sSQL & GasLists(I).Avr & ","
            sSQL = sSQL & GasLists(I).Min & ",#"
            sSQL = sSQL & Format(GasLists(I).MaxDate, LocaleDateFormat) & "#,#"
            sSQL = sSQL & Format(GasLists(I).MinDate, LocaleDateFormat) & "#,"

            sSQL = sSQL & GasLists(I).Warning & ","
            sSQL = sSQL & GasLists(I).Alarm & ","
            sSQL = sSQL & GasLists(I).Stel & ","
            sSQL = sSQL & GasLists(I).Twa & ","
            sSQL = sSQL & GasLists(I).Ratio & ","

            sSQL = sSQL & GasLists(I).IR_Hi_FullScale & ","
            sSQL = sSQL & GasLists(I).IR_Hi_Chg & ","
            sSQL = sSQL & GasLists(I).IR_Hi_Point & ",'"
            sSQL = sSQL & Replace(GasLists(I).IR_Hi_Unit, "'", "''") & "'"

            sSQL = sSQL & IIf(I = 5, ");", ",")
        Next

        logOleDB.ExecuteSql(sSQL)

        ' Create the Event_Header Header
        seq = "SELECT MAX(SEQNO)+1"
        seq += " FROM INTERVAL_EVENT"
        ' Event keys continue from the table's current maximum and are assigned in memory, rising
        ' by one per inserted row.
        sqlresp = logOleDB.SelectSqlScalar(seq)
        Dim event_pkid As Long, idx As Integer
        If sqlresp Is DBNull.Value Then
            event_pkid = 1
        Else
            event_pkid = sqlresp
        End If
        For idx = 0 To mEventCount - 1
            sSQL = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
            sSQL = sSQL & "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event) Values ("
            ' RelNo ties each event row to the header inserted above through nSeqNo.
            sSQL = sSQL & event_pkid & "," & nSeqNo & ","
            sSQL = sSQL & "#" & Format(GasEvents(idx).Dates, LocaleDateFormat) & "#,"
            sSQL = sSQL & "#" & Format(GasEvents(idx).BaseDate, LocaleDateFormat) & "#,"
            sSQL = sSQL & GasEvents(idx).Gas1Event & ","
            sSQL = sSQL & GasEvents(idx).Gas2Event & ","
            sSQL = sSQL & GasEvents(idx).Gas3Event & ","
            sSQL = sSQL & GasEvents(idx).Gas4Event & ","
            sSQL = sSQL & GasEvents(idx).Gas5Event & ","
            sSQL = sSQL & GasEvents(idx).Gas6Event & ");"
            logOleDB.ExecuteSql(sSQL)
            event_pkid += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row that matches serial, user and station, plus the
    ''' date or type condition chosen by typ, or -1 when none matches.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        CheckDuplicate = 0

        Dim sSql As String, Rst As System.Data.Common.DbDataReader
        sSql = "Select SEQNO From Log_Head Where "
        sSql = sSql & " SerialNo='" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "'"
        sSql = sSql & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        sSql = sSql & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"
        ' The Index, LightLog, 8 and Interval cases add no condition, so for them any row for the
        ' instrument counts as a match.
        Select Case typ
            Case HeaderTypeEnums.enumHeadIndex
            Case HeaderTypeEnums.enumHeadActivity
                sSql = sSql & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If (GasBase.Sampling = 0) Then
                    sSql = sSql & " And Types=" & 1 & ";"
                Else
                    sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadInterval & ";"
                End If
            Case HeaderTypeEnums.enumHeadAlarm
                sSql = sSql & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadAlarm & ";"
            Case HeaderTypeEnums.enumHeadCalibration
                sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadCalibration & ";"
            Case HeaderTypeEnums.enumHeadResponse
                sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadResponse & ";"
            Case HeaderTypeEnums.enumHeadLightLog
            Case HeaderTypeEnums.enumHeadCalibGas
                sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadCalibGas & ";"
            Case HeaderTypeEnums.enumHeadCalibScale
                sSql = sSql & " And Types=" & HeaderTypeEnums.enumHeadCalibScale & ";"
            Case 7
                sSql = sSql & " And Types=" & 7 & ";"
            Case 8
            Case HeaderTypeEnums.enumHeadInterval
        End Select
        Rst = logOleDB.SelectSql(sSql)
        If Rst.Read Then
            CheckDuplicate = Rst.GetValue(0)
        Else
            CheckDuplicate = -1
        End If
        Rst.Close()
    End Function

    ''' <summary>
    ''' Reads alarm headers from the dump file, starting at the position that getAlarmSp reports.
    ''' Each header's trend block is written to its trend file, and the headers are inserted into
    ''' the database. Returns -9 after rolling back on any exception.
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
        Dim d_point As Integer
        Dim TfNum As Integer
        Dim i As Integer
        Try
            getAlarmSp(fpath, p_st, et_ptr, d_ptr)
            ' No start position or an empty pointer state ends the call before any transaction is
            ' begun.
            If p_st = -1 Or d_ptr = 0 Then Return False
            ' All alarm inserts share this transaction, so one failure rolls back every alarm read
            ' in this call.
            logOleDB.Begin()
            frm = FreeFile()
            FileOpen(frm, fpath, OpenMode.Binary, OpenAccess.Read)
            Dim saved As Boolean
            saved = True
            st_ptr = p_st
            Do
                buff = getFlashDump(frm, st_ptr, AlarmHeadSectorSz)
                idx = 0
                ' A sector that starts with the two 0xEE bytes is a header, and the next two bytes
                ' give its trend record number big-endian. For example, 0x01 0x02 gives 258.
                If (buff(idx) = &HEE) And (buff(idx + 1) = &HEE) Then
                    rec_no = (CLng(buff(idx + 2)) * CLng(256)) + CLng(buff(idx + 3))
                    ' check last alarm, if not be save
                    If Not saved Then
                        InsertAlarmTrend(logOleDB)
                        saved = True
                    End If
                    ' The pending alarm has been inserted at this point, so the shared header
                    ' state can be cleared and refilled from this sector.
                    ClearHeaderBuffer()
                    SetHeader(buff, idx, logOleDB, 1)
                    saved = False
                    Dim TFNAME As String
                    TFNAME = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" _
                    & ValideName(Trim(GasBase.SerialNo)) & "\" _
                    & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" _
                    & ValideName(GasBase.Names) & ".Dat"
                    TfNum = FreeFile()
                    ' The trend file for the header just parsed is opened, and the Finally block
                    ' closes it even if reading the trend block fails.
                    FileOpen(TfNum, TFNAME, OpenMode.Binary, OpenAccess.Write)
                    Try
                        ' The trend block's position is found from its record number: sector start
                        ' plus record number times sector size plus the gap.
                        buff = getFlashDump(frm, AlarmTrendSectorSp + (AlarmTrendSectorSz * rec_no) + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)
                        idx = 0
                        ' The record offsets begin at -360 intervals. For example, with a 1-second
                        ' interval the first record is dated 360 seconds before the header date.
                        d_point = -360
                        For i = 1 To LG_ALARM_RECORD
                            SetAlarmData(buff, idx, logOleDB, TfNum, d_point)
                            d_point = d_point + 1
                        Next
                    Finally
                        FileClose(TfNum)
                    End Try
                End If
                ' With a pointer state other than 3, sectors are read straight up to et_ptr.
                If d_ptr <> 3 Then
                    If st_ptr < et_ptr Then
                        st_ptr = st_ptr + AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    ' With state 3, the region is read as a ring: the scan runs to
                    ' AlarmHeadSectorEp, wraps to AlarmHeadSectorSp, and then switches to the
                    ' straight walk up to et_ptr.
                    If st_ptr < AlarmHeadSectorEp Then
                        st_ptr = st_ptr + AlarmHeadSectorSz
                    Else
                        st_ptr = AlarmHeadSectorSp
                        d_ptr = -1
                    End If
                End If
            Loop

            ' The last header read has no following header to trigger its insert, so it is stored
            ' here.
            If Not saved Then
                InsertAlarmTrend(logOleDB)
                saved = True
            End If
            logOleDB.CommitSubTrans()
            Return BaseCommunication.EnumError.NO_ERROR
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' The dump file is closed on every path, including the early return and the error
            ' return.
            FileClose(frm)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one 16-byte trend record at offset st into six gas readings, writes each one through
    ''' PutData, and moves st past the record.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim k As Integer, i As Integer
        Dim cdata As Single, realppm As Long
        Dim vol_idx As Integer
        Dim idx As Integer = vData(st + 1)
        Dim OnDate As DateTime
        ' The first two bytes of the record are skipped, and the six gas values follow as two-byte
        ' pairs.
        st = st + 2
        k = 0
        For i = st To st + 12 - 1 Step 2
            TimeCount(k) = TimeCount(k) + 1
            ' The record time is the header date plus Apnt intervals, so a negative Apnt places
            ' the record before the alarm.
            OnDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            vol_idx = isConcentration(vData(i), vData(i + 1))
            If vol_idx = 0 Then
                If GasLists(k).Points <> -101 Then
                    ' The raw code is the big-endian pair. The ppm value is scaled down by the
                    ' gas's decimal places, for example 1250 with Points 2 gives 12.5.
                    realppm = g_ClsOther.code2ppm(vData(i) * 256 + vData(i + 1))
                    cdata = realppm / (10 ^ GasLists(k).Points)
                Else
                    cdata = -101
                End If
            Else
                ' A nonzero result from isConcentration is stored as the reading itself in place
                ' of a converted value.
                cdata = vol_idx
            End If
            PutData(TimeCount(k), Tfno, k + 1, cdata, OnDate)
            k = k + 1
        Next
        ' The loop does not move st, so 14 is added here. Together with the 2 skipped earlier,
        ' this advances exactly one 16-byte record.
        st = st + 14
        Return True
    End Function

End Class
