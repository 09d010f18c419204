' Reads a binary flash dump from a GX3R and turns two of its log areas into database rows: power
' on/off events and calibration or bump-test history. Each reader opens the dump file and walks
' its sector in fixed-size records with getFlashDump, skipping blank records. It hands every
' remaining record to a parser that appends to shared buffers: GasDatas with mDataCount, or
' GasDataHist with mDates and mCount. The buffered entries are written through the given OleDb
' connection inside a sub-transaction. The sub-transaction is committed on success and rolled back
' on any exception, which the reader reports as -9 instead of 0.
Option Strict Off
Option Explicit On

Partial Public Class GX3R
    Inherits BaseDevice

    '최근전원 On/Off 날자 

    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer
        Dim mFile As Integer
        Dim mAddress As Long
        Dim mResult() As Byte
        Dim EventStartPage As Long
        Dim mLast As Long

        Try
            ' Opens a sub-transaction that the CommitSubTrans or RollbackSubTrans below closes.
            ' Unlike CalibrationHistoryFileRead, this reader never starts an outer transaction
            ' itself.
            logOleDB.Begin()

            mFile = FreeFile()
            FileOpen(mFile, fpath, OpenMode.Binary, OpenAccess.Read)

            ' The first two bytes of the last page show whether the log has wrapped: FF FF there
            ' means that page is still blank, so events start at the first page.
            mResult = getFlashDump(mFile, PowerSectorEp, 2)
            '첫번째 페이지가 순환되었을수 있음
            '빈페이지 먼저 찾아야함
            If (mResult(0) = 255 And mResult(1) = 255) Then
                '첫번째 페이지 부터 있는 경우
                EventStartPage = PowerSectorSp
            Else
                '순환된 경우
                EventStartPage = PowerSectorEp
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()
            ' The header identity is taken from the last interval-log header, so power events are
            ' filed under the same user, station and serial number.
            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo

            ' The loop visits every record slot from the sector start through the end page,
            ' whichever start page was picked above. A slot whose first two bytes are FF FF is
            ' blank and skipped, so gaps between records do not stop the scan.
            For mAddress = PowerSectorSp To (PowerSectorEp + PowerSectorSz - 1) Step LG_POWER_SZ
                mResult = getFlashDump(mFile, mAddress, LG_POWER_SZ)
                If (mResult(0) = 255 And mResult(1) = 255) Then
                Else
                    mLast = mResult(0) * &H100& + mResult(1)
                    Call SetPowerData(mResult)
                End If
            Next mAddress
            '데이터가 있을경우
            If mDataCount > 0 Then
                ' Nothing is inserted when no record was found, so an empty sector only opens and
                ' commits an empty sub-transaction.
                InsertPowerEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()
            PowerOnOffEventFileRead = 0
        Catch ex As Exception
            ' Any failure, including a short or missing dump file, is logged and rolls back only
            ' this sub-transaction; the caller sees -9 instead of 0.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            PowerOnOffEventFileRead = -9
        Finally
            ' The file is closed on both paths so the FreeFile handle is released.
            FileClose(mFile)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one power record. Bytes 0-1 are a big-endian count stored as GasNo and later written
    ''' to LogCnt, the timestamp starts at byte 2 via logDate, and byte 8 equal to 1 marks Events as
    ''' True. The record is appended at index mDataCount, which then grows by one, and the result is
    ''' always True.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            ' &H100& is a Long, so the Byte is widened before multiplying and cannot overflow; for
            ' example, bytes 01 2C give 1*256+44 = 300.
            .GasNo = vData(0) * &H100& + vData(1)
            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = 1, True, False)
        End With
        mDataCount = mDataCount + 1

        Return True
    End Function

    Private Sub InsertPowerEvent(ByVal logOleDB As General.OleDbCon)
        Dim mSeqNo As Long
        Dim mCalSeqNo As Long
        Dim Query As String
        Dim i As Integer
        Dim tmpObj As Object
        Dim tmpSelect As String
        Dim j As Long

        ' CheckDuplicate looks for an existing power header. A negative result means none was
        ' found, so a new Log_Head row is created; otherwise only the existing row's Last date is
        ' refreshed.
        mCalSeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If (mCalSeqNo < 0) Then
            ' MAX over an empty table yields NULL, which is why the DBNull case starts numbering
            ' at 1.
            tmpSelect = "SELECT MAX(SEQNO)+1"
            tmpSelect = tmpSelect & " FROM Log_Head"
            tmpObj = logOleDB.SelectSqlScalar(tmpSelect)
            If (tmpObj Is System.DBNull.Value) Then
                mCalSeqNo = 1
            Else
                mCalSeqNo = CLng(tmpObj)
            End If
            ' The column list names five gas groups of 21 columns each, and the loop below emits
            ' 21 values per sensor, so the counts match only when SensorCount is 5.
            Query = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H,"
            Query = Query & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Query = Query & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,Gas1Third,"
            Query = Query & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            Query = Query & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            Query = Query & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,Gas2Third,"
            Query = Query & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            Query = Query & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            Query = Query & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,Gas3Third,"
            Query = Query & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            Query = Query & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            Query = Query & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,Gas4Third,"
            Query = Query & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            Query = Query & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            Query = Query & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,Gas5Third,"
            Query = Query & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            Query = Query & ") Values ("
            Query = Query & mCalSeqNo & ","
            Query = Query & "'Power Events',"
            ' Dates and Last both receive the current time because a power header has no logging
            ' period of its own; the # delimiters make each value a date literal in this SQL.
            Query = Query & "#" & Format(Now, LocaleDateFormat) & "#,"
            Query = Query & "#" & Format(Now, LocaleDateFormat) & "#,"
            Query = Query & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Query = Query & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Query = Query & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            Query = Query & HeaderTypeEnums.enumHeadPower & ","
            Query = Query & "'" & Model & "',"
            Query = Query & "'" & RomNumber.Read & "',"
            ' The interval, sampling and range fields do not apply to power events and are filled
            ' with 0, and FolderID gets a dashed placeholder.
            Query = Query & 0 & "," 'intervale
            Query = Query & 0 & "," 'sampling
            Query = Query & "'-----'," 'FolderID
            Query = Query & 0 & "," 'dount
            Query = Query & 0 & "," 'LunchBreak
            Query = Query & 0 & "," 'LEL_lo
            Query = Query & 0 & "," 'LEL_hi
            Query = Query & 0 & "," 'ppm_lo
            Query = Query & 0 & "," 'ppm_hi
            Query = Query & 0 & "," 'vol_lo
            Query = Query & 0 & "," 'vol_hi
            Query = Query & 0 & "," 'a1h
            For i = 0 To SensorCount - 1
                ' Empty gas names and units are written as a single space. The last sensor closes
                ' the statement with ");" instead of a comma.
                Query = Query & "'" & IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ") & "','"
                Query = Query & GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
                Query = Query & IIf(GasLists(i).Enabled, "True", "False") & ","
                Query = Query & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ") & "','"
                Query = Query & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                Query = Query & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                Query = Query & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
                Query = Query & GasLists(i).Ratio & ",'" & GasLists(i).AlarmH & "',"
                Query = Query & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & GasLists(i).IR_Hi_Unit & "'"
                Query = Query & IIf(i = SensorCount - 1, ");", ",")
            Next
        Else
            ' For an existing header only Last changes, and its SeqNo still links the events
            ' inserted below.
            Query = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & mCalSeqNo
        End If
        logOleDB.ExecuteSql(Query)

        ' Each event is inserted only if no row with the same RelNo and Dates exists, so reading
        ' the same dump twice does not duplicate events.
        For j = 0 To mDataCount - 1
            Query = "SELECT count(*)"
            Query = Query & " FROM Power_Event"
            Query = Query & " Where RelNo=" & mCalSeqNo
            Query = Query & " And Dates=#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "# ;"
            tmpObj = logOleDB.SelectSqlScalar(Query)

            ' With Option Strict Off, the scalar count is compared late-bound against 0.
            If (tmpObj = 0) Then
                ' SeqNo is recomputed as MAX+1 for every insert, so the inserts depend on running
                ' one after another on this connection.
                tmpSelect = "SELECT MAX(SEQNO)+1"
                tmpSelect = tmpSelect & " FROM Power_Event"
                tmpObj = logOleDB.SelectSqlScalar(tmpSelect)
                If (tmpObj Is System.DBNull.Value) Then
                    mSeqNo = 1
                Else
                    mSeqNo = CLng(tmpObj)
                End If
                Query = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                Query = Query & "" & mSeqNo & "," & mCalSeqNo & ","
                'Sensor No
                Query = Query & GasDatas(j).GasNo & ","
                Query = Query & "#" & Format(GasDatas(j).Dates, LocaleDateFormat) & "#,"
                ' Events is a Boolean, so Power_Type receives True or False as literal text in the
                ' statement.
                Query = Query & GasDatas(j).Events & ");"
                'Execute the insert query
                logOleDB.ExecuteSql(Query)
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Builds a header for a single history entry dated dates from the device's current user,
    ''' station, serial number and trend interval. It sets mCount to 1 so that slot 0 is the only
    ''' buffered entry.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As System.DateTime)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        mDates(0) = dates
        mCount = 1
    End Sub

    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As General.OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim mFile As Integer
        Dim mResult() As Byte
        Dim mAddress As Long
        Dim mLast As Long
        Dim off As Integer
        Dim lst As Boolean
        Dim CalStartPage As Long

        Try
            ' subtrans chooses the transaction level. True nests the whole read in one
            ' sub-transaction; False opens an outer transaction and wraps each written group in
            ' its own sub-transaction.
            If (subtrans = True) Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            mFile = FreeFile()
            FileOpen(mFile, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Same wrap check as for power events: FF FF at the last page means the log has not
            ' cycled.
            mResult = getFlashDump(mFile, CalibrationSectorEp, 2)
            '첫번째 페이지가 순환되었을수 있음
            '빈페이지 먼저 찾아야함
            If (mResult(0) = 255 And mResult(1) = 255) Then
                '첫번째 페이지 부터 있는 경우
                CalStartPage = CalibrationSectorSp
            Else
                '순환된 경우
                CalStartPage = CalibrationSectorEp
            End If

            ClearHeaderBuffer()
            ClearHistBuffer()

            ' Every slot of the calibration sector is read in LG_CALIBRATION_SZ steps. Only
            ' records starting with EE EE are parsed, so m_lastCalpage ends up holding the address
            ' of the last such record.
            For mAddress = CalibrationSectorSp To (CalibrationSectorEp + CalibrationSectorSz - 1) Step LG_CALIBRATION_SZ
                mResult = getFlashDump(mFile, mAddress, LG_CALIBRATION_SZ)
                If (mResult(0) = &HEE And mResult(1) = &HEE) Then
                    m_lastCalpage = mAddress
                    mLast = mResult(2) * &H100& + mResult(3)
                    off = 0
                    ' The header is read first so its date can be checked against tmpGasBase. A
                    ' real date that differs (not the 1/1/1900 default) starts a new group, and
                    ' the entries buffered for the previous group are written before the buffers
                    ' are cleared.
                    GetHeader(mResult, off, 2)
                    If (GasBase.Dates <> #1/1/1900# AndAlso _
                        tmpGasBase.Dates <> GasBase.Dates) Then
                        If (mCount > 0) Then
                            If (subtrans = False) Then
                                logOleDB.Begin()
                            End If

                            ' SetCalData sets GasBase.Sampling from each parsed entry. The group
                            ' is therefore written as bump history when its last entry was a bump
                            ' test, and as calibration history otherwise.
                            If GasBase.Sampling = 1 Then
                                InsertBumpHist(logOleDB, cradle, calDatePc)
                            Else
                                InsertCalHist(logOleDB, cradle, calDatePc)
                            End If
                            If (subtrans = False) Then
                                logOleDB.CommitSubTrans()
                            End If
                        End If

                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    off = 0
                    ' SetHeader then parses the same header again, and the data entries start two
                    ' bytes past the offset it leaves.
                    SetHeader(mResult, off, logOleDB, 2)
                    off = off + 2
                    ' Entries are 7 bytes long. Parsing stops at an FF marker byte, when the
                    ' offset reaches exactly the record size, or when SetCalData returns False.
                    While True
                        If (mResult(off) = &HFF) Then
                            Exit While
                        End If
                        lst = SetCalData(mResult, off, logOleDB)
                        If (lst = True) Then
                            If (off = LG_CALIBRATION_SZ) Then
                                Exit While
                            End If
                        Else
                            'Cal data setting is false
                            Exit While
                        End If
                    End While
                End If
            Next mAddress
            '데이터가 있을경우
            If mCount > 0 Then
                If (subtrans = False) Then
                    logOleDB.Begin()
                End If

                If GasBase.Sampling = 1 Then
                    InsertBumpHist(logOleDB, cradle, calDatePc)
                Else
                    InsertCalHist(logOleDB, cradle, calDatePc)
                End If
                If (subtrans = False) Then
                    logOleDB.CommitSubTrans()
                End If
            End If

            ' The commit matches the level opened at the start.
            If (subtrans = True) Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            CalibrationHistoryFileRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' RollbackSubTrans is used for either value of subtrans.
            logOleDB.RollbackSubTrans()
            CalibrationHistoryFileRead = -9
        Finally
            FileClose(mFile)
        End Try
    End Function

    ''' <summary>
    ''' Parses one 7-byte entry at st into GasDataHist slot mCount. On success it advances st
    ''' through the ByRef parameter, so the caller's offset moves on.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Dim Sensor As Integer
        Dim ppm As Long
        Dim tmppoint As Integer

        Try
            ' The first byte holds the type and the sensor. 0x70 and above is a bump test and
            ' lower values a calibration; for example, 0x72 is a bump on sensor 2 and 0x61 a
            ' calibration on sensor 1. The sensor indexes GasLists, so an out-of-range value
            ' throws and ends in False.
            If (vData(st) >= &H70) Then
                Sensor = vData(st) - &H70
                GasBase.Sampling = 1
            Else
                Sensor = vData(st) - &H60
                GasBase.Sampling = 0
            End If

            tmppoint = GasLists(Sensor).Points
            ' A Points value of -101 leaves the entry out of the history, but st still advances.
            If (tmppoint <> -101) Then
                '같은 Sensor인터벌에 같은 시간에 기록이 있으면 여러번 Calibration을 한경우이다.
                '마지막 Calibration을 적용하여 준다.
                If (mCount > 0) Then
                    If (mDates(mCount - 1) = GasBase.Dates) Then
                        mCount = mCount - 1
                    End If
                End If
                mDates(mCount) = GasBase.Dates

                ' The sensor's current configuration is copied into the slot so the history row
                ' keeps the settings in force when it was read.
                GasDataHist(Sensor, mCount).GasName = GasLists(Sensor).Names
                GasDataHist(Sensor, mCount).FullScale = GasLists(Sensor).FullScale
                GasDataHist(Sensor, mCount).Digit = GasLists(Sensor).Digit
                GasDataHist(Sensor, mCount).unit = GasLists(Sensor).Units
                GasDataHist(Sensor, mCount).point = GasLists(Sensor).Points
                GasDataHist(Sensor, mCount).Ratio = GasLists(Sensor).Ratio
                GasDataHist(Sensor, mCount).Enabled = GasLists(Sensor).Enabled
                GasDataHist(Sensor, mCount).Warn = GasLists(Sensor).Warning
                GasDataHist(Sensor, mCount).Alarm = GasLists(Sensor).Alarm
                GasDataHist(Sensor, mCount).AlarmH = GasLists(Sensor).AlarmH


                ' Bytes 1-2 and 3-4 hold the two readings, and their roles swap with the type: for
                ' a bump test bytes 1-2 are After and 3-4 Before, and for a calibration the
                ' reverse. FE FE in either pair marks a missing reading and is stored as -118.
                If (vData(st + 1) = &HFE And vData(st + 2) = &HFE) Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(Sensor, mCount).After = -118
                    Else
                        GasDataHist(Sensor, mCount).Before = -118
                    End If

                Else
                    ' The 16-bit code is widened with &H100& before code2ppm converts it. On a
                    ' 100000 full scale, the result 34564 is replaced by FullScale plus Digit.
                    ppm = g_ClsOther.code2ppm(vData(st + 1) * &H100& + vData(st + 2))
                    If (GasLists(Sensor).FullScale = 100000 And ppm = 34564) Then
                        ppm = CLng((GasLists(Sensor).FullScale + GasLists(Sensor).Digit))
                    End If
                    If (GasBase.Sampling = 1) Then
                        ' A bump reading is made negative whenever byte 6 is non-zero.
                        If (vData(st + 6) <> 0) Then
                            ppm = -1 * ppm
                        End If

                        ' Dividing by 10^Points applies the decimal point: ppm 250 with Points 1
                        ' gives 25.0.
                        GasDataHist(Sensor, mCount).After = ppm / 10 ^ tmppoint
                    Else
                        ' Under Option Strict Off the comparison becomes -1 or 0 and is Anded
                        ' bitwise with byte 6. A calibration reading therefore turns negative only
                        ' when byte 5 is 0 and byte 6 is non-zero.
                        If (vData(st + 6) And (vData(st + 5) = 0)) Then
                            ppm = -1 * ppm
                        End If

                        GasDataHist(Sensor, mCount).Before = ppm / 10 ^ tmppoint
                    End If
                End If

                If (vData(st + 3) = &HFE And vData(st + 4) = &HFE) Then
                    If GasBase.Sampling = 1 Then
                        GasDataHist(Sensor, mCount).Before = -118
                    Else
                        GasDataHist(Sensor, mCount).After = -118
                    End If
                Else
                    ppm = g_ClsOther.code2ppm(vData(st + 3) * &H100& + vData(st + 4))
                    If (GasLists(Sensor).FullScale = 100000 And ppm = 34564) Then
                        ppm = CLng((GasLists(Sensor).FullScale + GasLists(Sensor).Digit))
                    End If

                    If GasBase.Sampling = 1 Then
                        GasDataHist(Sensor, mCount).Before = ppm / 10 ^ tmppoint
                    Else
                        GasDataHist(Sensor, mCount).After = ppm / 10 ^ tmppoint
                    End If
                End If

                ' The stored value is one higher than the raw byte: a failed entry (0) is stored as
                ' 1 and a passed one (1) as 2, as frmStatus and the result mail read the judge.
                GasDataHist(Sensor, mCount).BumpJudge = vData(st + 5) + 1

                '''''''For Calibration History View
                mCount = mCount + 1
            End If
            ' st moves on by the entry size even for skipped sensors, so the caller's loop keeps
            ' its place in the record.
            st = st + 7
            SetCalData = True
        Catch ex As Exception
            ' Any exception, such as an index past the record end, returns False without moving
            ' st, which ends the caller's parsing loop.
            SetCalData = False
        End Try
    End Function

End Class
