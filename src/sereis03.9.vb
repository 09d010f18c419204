' Imports an instrument's interval and alarm-trend logs into the Log_Head and Interval_Event
' tables, and rebuilds the per-record trend .Dat files from a flash dump. InsertInterval writes
' one header row from GasBase and GasLists, then one event row per GasEvents entry, linked to the
' header by its sequence number. CheckDuplicate stops an import when a matching header already
' exists. AlarmTrendFileRead walks the alarm header sectors. For each header it fills GasBase
' through SetHeader, pre-fills a .Dat file, then decodes the overflow sector record by record
' through SetAlarmData and stores the header with InsertAlarmTrend, all inside one sub-transaction
' that is rolled back on any exception.
Partial Public Class sereis03
    Inherits BaseDevice

    ''' <summary>
    ''' Saves the current GasBase/GasLists header and all mEventCount GasEvents entries, after first
    ''' computing Dcount from the trend file length and the events that are not counted as unit
    ''' events.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As General.OleDbCon)
        ' Nothing is written when Sampling is 1 and BarHole is False.
        If ((GasBase.Sampling = 1) And (GasBase.BarHole = False)) Then
            Exit Sub
        End If

        ' enumHeadInterval has enumHeadGasData's value (9), so the lookup matches serial, user,
        ' station, Dates and Types 1 or 9: an interval already stored stops the import.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 Then
            Exit Sub
        End If
        '// Event calculated

        Dim TimeMask As Boolean
        Dim LimitMask As Boolean
        Dim g, i, k, g1, g2, g3, g4, g5, g6 As Integer

        ' An event adds to mUnitEventCount only when at least one gas sets TimeMask and no gas
        ' sets LimitMask.
        mUnitEventCount = 0
        For i = 0 To mEventCount - 1
            TimeMask = False
            LimitMask = False
            g1 = GasEvents(i).Gas1Event
            ' For gas 1 only these four codes matter; its value never sets LimitMask.
            If g1 = -173 Then
                TimeMask = True
            ElseIf g1 = -174 Then
                TimeMask = True
            ElseIf g1 = -175 Then
                TimeMask = True
            ElseIf g1 = -137 Then
                TimeMask = True


            End If
            g2 = GasEvents(i).Gas2Event
            ' -137 is tested before the "< -101" test, so for gases 2 to 6 it sets TimeMask and
            ' not LimitMask; -101 itself sets neither.
            If g2 = -137 Then
                TimeMask = True
            ElseIf g2 < -101 Then
                LimitMask = True
            End If
            g3 = GasEvents(i).Gas3Event
            If g3 = -137 Then
                TimeMask = True
            ElseIf g3 < -101 Then
                LimitMask = True
            End If
            g4 = GasEvents(i).Gas4Event
            If g4 = -137 Then
                TimeMask = True
            ElseIf g4 < -101 Then
                LimitMask = True
            End If

            g5 = GasEvents(i).Gas5Event
            If g5 = -137 Then
                TimeMask = True
            ElseIf g5 < -101 Then
                LimitMask = True
            End If
            g6 = GasEvents(i).Gas6Event
            If g6 = -137 Then
                TimeMask = True
            ElseIf g6 < -101 Then
                LimitMask = True
            End If
            ' Example: Gas1Event -173 with gases 2 to 6 all at -101 or above counts as one unit
            ' event; if Gas3Event were -120, LimitMask would be set and the event would not count.
            If TimeMask = True And LimitMask = False Then
                mUnitEventCount = mUnitEventCount + 1
            End If
        Next

        Dim lp As Integer
        Dim ListSql As String

        ' With a Names value, Dcount counts 32-byte blocks of the existing trend file plus the
        ' non-unit events, so the .Dat file must already exist under _Trend\serial\folder.
        If GasBase.Names <> "" Then
            Dim FILE_NAME As String
            Dim sFileName As String() = New String() _
                        {g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" _
                        , ValideName(Trim(GasBase.SerialNo)) _
                        , "\" _
                        , g_ClsOther.SwitchRL(GasBase.FolderID) _
                        , "\" _
                        , ValideName(GasBase.Names) _
                        , ".Dat"}
            FILE_NAME = String.Concat(sFileName)
            Dim fno As Integer = FreeFile()
            FileOpen(fno, FILE_NAME, OpenMode.Binary, OpenAccess.Read)
            ' Example: a 6400-byte file, 10 events and 3 unit events give 200 + 10 - 3 = 207.
            GasBase.Dcount = LOF(fno) / 32 + mEventCount - mUnitEventCount
            FileClose(fno)

        Else
            GasBase.Dcount = mEventCount - mUnitEventCount
        End If

        ' MAX(SEQNO)+1 is NULL on an empty table, so the first header gets 1.
        ListSql = "SELECT MAX(SEQNO)+1"
        ListSql &= " FROM Log_Head"
        Dim ox As Object = logOleDB.SelectSqlScalar(ListSql)
        Dim wSeqno As Long
        If ox Is DBNull.Value Then
            wSeqno = 1
        Else
            wSeqno = CType(ox, Long)
        End If

        Dim wSql As String

        wSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        wSql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        wSql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        wSql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"

        wSql &= ") Values ("
        wSql &= CStr(wSeqno) & ","

        wSql &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        wSql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        wSql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        wSql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        wSql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        wSql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
        ' The Types code follows the same rule CheckDuplicate uses for gas-data headers: 1 when
        ' Sampling is 0, otherwise 9.
        If GasBase.Sampling = 0 Then
            wSql &= CStr(1) & ","
        Else
            wSql &= CStr(9) & ","
        End If
        wSql &= "'" & Model & "',"
        wSql += RomNumber.Read & "," 'RomNum,[Intervals],Sampling,
        wSql &= CStr(GasBase.Interval) & ","
        wSql &= CStr(GasBase.Sampling) & ","
        wSql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        wSql &= CStr(GasBase.Dcount) & ","
        wSql &= CStr(GasBase.LunchBreak) & ","
        wSql &= CStr(GasBase.LEL_lo) & ","
        wSql &= CStr(GasBase.LEL_hi) & ","
        wSql &= CStr(GasBase.ppm_lo) & ","
        wSql &= CStr(GasBase.ppm_hi) & ","
        wSql &= CStr(GasBase.vol_lo) & ","
        wSql &= CStr(GasBase.vol_hi) & ","

        '// Sensor List
        For lp = 0 To SensorCount - 1
            ' Each sensor appends its own value group; the closing ");" is added only after the
            ' last sensor, so the statement needs SensorCount of at least one.
            wSql &= "'" & IIf(Len(GasLists(lp).Names) > 0, Replace(GasLists(lp).Names, "'", "''"), " ") & "','" & _
                GasLists(lp).FullScale & "','" & GasLists(lp).Digit & "'," & _
                IIf(GasLists(lp).Enabled, "True", "False") & ","
            wSql &= CStr(GasLists(lp).Points) & ",'" & IIf(Len(GasLists(lp).Units) > 0, Replace(GasLists(lp).Units, "'", "''"), " ") & "','"
            wSql &= CStr(GasLists(lp).Max) & "','" & _
                CStr(GasLists(lp).Avr) & "','" & _
                CStr(GasLists(lp).Min) & "',"

            wSql &= "#" & Format(GasLists(lp).MaxDate, LocaleDateFormat) & "#,#" _
                    & Format(GasLists(lp).MinDate, LocaleDateFormat) & "#,'"
            wSql &= CStr(GasLists(lp).Warning) & "','" & _
                CStr(GasLists(lp).Alarm) & "','" & _
                CStr(GasLists(lp).Stel) & "','" & _
                CStr(GasLists(lp).Twa) & "'," & _
                CStr(GasLists(lp).Ratio) & ","

            '// IR High
            wSql &= CStr(GasLists(lp).IR_Hi_FullScale) & ","
            wSql &= CStr(GasLists(lp).IR_Hi_Chg) & ","
            wSql &= CStr(GasLists(lp).IR_Hi_Point) & ",'"
            wSql &= Replace(GasLists(lp).IR_Hi_Unit, "'", "''") & "'"
            '//
            wSql &= IIf(lp = SensorCount - 1, ");", ",")
        Next

        ' The header is inserted before any event rows, because each event row stores wSeqno as
        ' RelNo.
        logOleDB.ExecuteSql(wSql)

        ListSql = "SELECT MAX(SEQNO)+1"
        ListSql &= " FROM INTERVAL_EVENT"
        Dim ox_e As Object = logOleDB.SelectSqlScalar(ListSql)
        Dim wSeqno_e As Long
        If ox_e Is DBNull.Value Then
            wSeqno_e = 1
        Else
            wSeqno_e = CType(ox_e, Long)
        End If
        ' Event sequence numbers start at MAX(SEQNO)+1 of Interval_Event (1 when empty) and rise
        ' by one per row, all pointing back to this header through RelNo.
        For lp = 0 To mEventCount - 1
            '// 1 Head
            wSql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
            wSql &= "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
            wSql &= CStr(wSeqno_e) & "," & CStr(wSeqno) & ","
            wSql &= "#" & Format(GasEvents(lp).Dates, LocaleDateFormat) & "#,"
            wSql &= "#" & Format(GasEvents(lp).BaseDate, LocaleDateFormat) & "#,"
            wSql &= CStr(GasEvents(lp).Gas1Event) & ","
            wSql &= CStr(GasEvents(lp).Gas2Event) & ","
            wSql &= CStr(GasEvents(lp).Gas3Event) & ","
            wSql &= CStr(GasEvents(lp).Gas4Event) & ","
            wSql &= CStr(GasEvents(lp).Gas5Event) & ","
            wSql &= CStr(GasEvents(lp).Gas6Event) & ","
            wSql &= "'" & Replace(GasEvents(lp).CommonData, "'", "''") & "');"
            logOleDB.ExecuteSql(wSql)

            wSeqno_e += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row that matches the device's serial, user and
    ''' station, truncated the same way as on insert, and the per-type filter. It returns -1 when no
    ''' row matches.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As General.OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim sdrTmp As System.Data.Common.DbDataReader
        Dim lSeqNo As Long = 0

        Dim sSql = "Select SEQNO From Log_Head Where "
        sSql &= " SerialNo='" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "'"
        sSql &= " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        sSql &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"
        ' Cases with no body add no Dates or Types filter, so they match any header of this
        ' device.
        Select Case typ
            Case HeaderTypeEnums.enumHeadConfig
            Case HeaderTypeEnums.enumHeadGasData
                sSql &= " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    sSql &= " And Types=" & CStr(1) & ";"
                Else
                    sSql &= " And Types=" & CStr(9) & ";"
                End If

            Case HeaderTypeEnums.enumHeadGroupList
                sSql &= " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sSql &= " And Types=" & CStr(2) & ";"
            Case HeaderTypeEnums.enumHeadGas1List
                sSql &= " And Types=" & CStr(3) & ";"
            Case HeaderTypeEnums.enumHeadFunctionMask
                sSql &= " And Types=" & CStr(10) & ";"
            Case HeaderTypeEnums.enumHeadTickLimit
            Case HeaderTypeEnums.enumHeadFuncSetup
                sSql &= " And Types=" & CStr(5) & ";"
            Case HeaderTypeEnums.enumHeadBITLimit
                sSql &= " And Types=" & CStr(6) & ";"
            Case HeaderTypeEnums.enumHeadCalGas
                sSql &= " And Types=" & CStr(7) & ";"
            Case HeaderTypeEnums.enumHeadTm13
                sSql &= " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sSql &= " And Types=" & CStr(11) & ";"
            Case HeaderTypeEnums.enumHeadAlarmTrend
                sSql &= " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sSql &= " And Types=" & CStr(13) & ";"
            Case HeaderTypeEnums.enumHeadInterval
            Case HeaderTypeEnums.enumHeadEventLog

        End Select

        sdrTmp = logOleDB.SelectSql(sSql)
        ' Only the first returned row is read, and the reader is closed before the result is
        ' returned.
        If sdrTmp.Read Then
            lSeqNo = CLng(sdrTmp.GetValue(0))
        Else
            lSeqNo = -1
        End If
        sdrTmp.Close()

        Return lSeqNo
    End Function

    ''' <summary>
    ''' Reads the alarm header sectors of the flash dump at fpath, from AlarmHead onward. It returns
    ''' 0 after commit, -9 after rollback, and returns early when getAlarmSp reports no data.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim i, j, k As Integer
        Dim p As Integer
        Dim Buff As Byte()
        Dim AlarmHead As Long
        Dim AlarmTail As Long
        Dim AlarmStat As Integer
        Dim ii As Integer
        Dim st As Integer
        Dim stNext As Integer
        Dim sBaseDate As Long
        Dim ErrNumber As Integer
        Dim FILE_NAME As String
        Dim fno2 As Integer
        Dim CurBase As Long
        Dim DataType As Integer 'Concentration || % || Result etc...
        Dim bNewHead As Boolean
        Dim CurrDates As Date
        Dim ValidData As Single

        Try
            getAlarmSp(fpath, AlarmHead, AlarmTail, AlarmStat)

            ' An AlarmHead of -1 or an AlarmStat of 0 means there is nothing to read, so no
            ' transaction is started.
            If AlarmHead = -1 Or AlarmStat = 0 Then
                Return False
            End If

            ' The transaction starts before the file is opened, so the Catch block can always roll
            ' it back.
            logOleDB.Begin()
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            'Get A Sector Dump
            bNewHead = True
            CurBase = AlarmHead

            Do
                Buff = getFlashDump(fno, CurBase, AlarmHeadSectorSz)
                st = 0
                ' A sector starting with 0xEE 0xEE is a header; bytes 2 and 3 form a big-endian
                ' index of its overflow sector, for example 0x01, 0x02 gives 258.
                If Buff(st) = &HEE And Buff(st + 1) = &HEE Then
                    sBaseDate = CLng(Buff(st + 2)) * 256 + Buff(st + 3)
                    ' bNewHead False means an earlier header is still unsaved, so it is stored
                    ' before SetHeader overwrites GasBase.
                    If bNewHead = False Then
                        InsertAlarmTrend(logOleDB)
                        bNewHead = True
                    End If
                    ClearHeaderBuffer()
                    SetHeader(Buff, st, logOleDB, 1)
                    bNewHead = False

                    FILE_NAME = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" _
                            + ValideName(Trim(GasBase.SerialNo)) + "\" _
                            + g_ClsOther.SwitchRL(GasBase.FolderID) + "\" _
                            + ValideName(GasBase.Names) + ".Dat"

                    Dim directoryPath As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" _
                            + ValideName(Trim(GasBase.SerialNo)) + "\" _
                            + g_ClsOther.SwitchRL(GasBase.FolderID)

                    ' The trend folder is created on demand, because FileOpen for write fails on a
                    ' missing directory.
                    If Not IO.Directory.Exists(directoryPath) Then
                        IO.Directory.CreateDirectory(directoryPath)
                    End If


                    fno2 = FreeFile()
                    FileOpen(fno2, FILE_NAME, OpenMode.Binary, OpenAccess.Write, , -1)
                    ValidData = -101
                    Try
                        '// Flash Memory
                        ii = -(LG_ALARM_RECORD / 2)
                        For i = 1 To LG_ALARM_RECORD
                            CurrDates = DateAdd("s", ii * GasBase.Interval, GasBase.Dates)
                            For j = 1 To 6
                                PutData(i, fno2, j, ValidData, CurrDates)
                            Next
                            ii += 1
                        Next

                    Finally
                    End Try

                    Try
                        '// Over Flow
                        Buff = getFlashDump(fno, AlarmTrendSectorSp + sBaseDate * AlarmTrendSectorSz, AlarmTrendSectorSz)

                        ' The first loop walks 4-byte records backward from the centre of the
                        ' overflow sector, from k = -1 down to -LG_ALARM_RECORD/2.
                        ii = 0
                        k = -1
                        For i = 1 To LG_ALARM_RECORD / 2
                            ' Example: with AlarmTrendSectorGap 0 and LG_ALARM_RECORD 200, k = -1
                            ' gives offset 396 and k = -2 gives 392.
                            st = AlarmTrendSectorGap + (LG_ALARM_RECORD / 2 + k) * 4
                            If Buff(st) = 0 And Buff(st + 1) = 0 And Buff(st + 2) = 0 And Buff(st + 3) = 0 Then
                                ii += 1
                            End If

                            ' From the first all-zero record backward, each record is cleared. A
                            ' cleared record has status byte 0, so SetAlarmData writes -101 for
                            ' it.
                            If ii > 0 Then
                                For p = st To st + (4 - 1)
                                    Buff(p) = 0
                                Next
                            End If

                            ' ii is 1 only at the first zero record found. The later neighbour at
                            ' k+1 is then rewritten with its first two bytes cleared if its value
                            ' bytes are zero.
                            If ii = 1 Then
                                stNext = CLng(AlarmTrendSectorGap + (LG_ALARM_RECORD / 2 + k + 1) * 4)
                                If Buff(stNext + 2) = 0 And Buff(stNext + 3) = 0 Then
                                    For p = stNext To stNext + (2 - 1)
                                        Buff(p) = 0
                                    Next
                                    SetAlarmData(Buff, stNext, logOleDB, fno2, k + 1)
                                End If
                            End If
                            SetAlarmData(Buff, st, logOleDB, fno2, k)

                            k -= 1
                        Next


                        ii = 0
                        ' The second loop walks forward from the centre. After the first all-zero
                        ' record, every later record is cleared as well.
                        st = AlarmTrendSectorGap + (LG_ALARM_RECORD / 2) * 4
                        k = 0
                        For i = 1 To LG_ALARM_RECORD / 2
                            If Buff(st) = 0 And Buff(st + 1) = 0 And Buff(st + 2) = 0 And Buff(st + 3) = 0 Then
                                ii = 1
                            End If
                            If ii = 1 Then
                                For p = st To st + (4 - 1)
                                    Buff(p) = 0
                                Next

                            End If
                            ' st is not recomputed here; the loop relies on SetAlarmData advancing
                            ' it by 4 through ByRef.
                            SetAlarmData(Buff, st, logOleDB, fno2, k)

                            k += 1
                        Next


                    Finally
                        FileClose(fno2)
                    End Try

                End If


                '// Forward Sector
                If AlarmStat <> 3 Then '// Go Last Sector (Bug Fix)
                    ' Normally sectors are read up to AlarmTail. With AlarmStat 3, reading
                    ' continues to AlarmHeadSectorEp and then stops.
                    If CurBase < AlarmTail Then
                        CurBase += AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    If CurBase < AlarmHeadSectorEp Then
                        CurBase += AlarmHeadSectorSz
                    Else
                        CurBase = AlarmHeadSectorSp
                        AlarmStat = -1
                        Exit Do
                    End If
                End If
            Loop

            ' The last header read is stored after the loop, since only a following header sector
            ' triggers the store inside it.
            If bNewHead = False Then
                InsertAlarmTrend(logOleDB)
                bNewHead = True
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            ' Any exception, whether from file, dump or SQL, undoes every header inserted in this
            ' call.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            logOleDB.RollbackSubTrans()

            Return -9
        Finally
            FileClose(fno)

        End Try

    End Function

    ''' <summary>
    ''' Decodes one 4-byte alarm record at st into gas channel 1 of the open trend file Tfno. The
    ''' layout is byte 1 for status and bytes 2 to 3 for a big-endian value. st is advanced by 4
    ''' through ByRef.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim ValidData As Single
        Dim CnSt As Integer

        CnSt = vData(st + 1)
        st += 2
        ' Converts the centre-relative position Apnt into the 1-based record number. With
        ' LG_ALARM_RECORD 200, Apnt -1 gives 100 and Apnt 0 gives 101, which matches the
        ' pre-filled timestamps.
        TimeCount(0) = CLng(Apnt + LG_ALARM_RECORD / 2 + 1)


        Dim CurrDates As Date
        CurrDates = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
        ' Bit 0 of the status byte marks a stored value; without it the record is written as -101.
        If IIf(CnSt And (&H1), True, False) = True Then
            Dim ConcVal As Integer = isConcentration(vData(st), vData(st + 1))
            If ConcVal = 0 Then
                ' Example: bytes 0x01, 0xF4 give 500, and with Points 1 this becomes 50.0. The
                ' decimal places always come from sensor 0.
                ValidData = (CLng(vData(st)) * 256 + CLng(vData(st + 1))) / 10 ^ (GasLists(0).Points)
            Else
                ValidData = ConcVal
            End If
        Else
            ValidData = -101
        End If
        ' Only channel 1 is written; the pre-filled -101 stays in channels 2 to 6.
        PutData(TimeCount(0), Tfno, 1, ValidData, CurrDates)

        st += 2
        Return True
    End Function


End Class
