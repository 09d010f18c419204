' Reads a device's power-event records and calibration history from a binary flash dump and writes
' them to the OleDb log database. SetPowerData buffers decoded power records in GasDatas, counted
' by mDataCount. InsertPowerEvent later writes one Log_Head row, new or refreshed, plus the
' Power_Event rows not already stored under it. CalibrationHistoryFileRead walks the calibration
' sectors page by page, decoding headers with GetHeader/SetHeader and per-sensor records with
' SetCalData into GasDataHist rows indexed by mCount. It flushes each session through
' InsertCalHist whenever the header date changes and once at the end, while MakeCalErrHeader seeds
' a header and a single history row directly.
Imports DockingE2.General
Imports System.Data.OleDb
Imports DockingE2.BaseImport
Imports System.Math

Partial Public Class GX2009
    Inherits BaseDevice

    ' Data Structures

    Private mDataCount As Long


    ''' <summary>
    ''' Decodes one power record into the next GasDatas slot: bytes 0–1 are a big-endian log number
    ''' (0x01, 0x02 gives 258), the date starts at byte 2, and byte 8 equal to 1 sets Events to
    ''' True. It always returns True, and InsertPowerEvent later reads slots 0 to mDataCount - 1.
    ''' </summary>
    Public Function SetPowerData(ByVal vData As Byte()) As Boolean

        With GasDatas(mDataCount)

            .GasNo = CLng(vData(0)) * 256 + CLng(vData(1))

            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = 1, True, False)

        End With

        mDataCount += 1

        Return True

    End Function

    ''' <summary>
    ''' Writes buffered power events under one Log_Head row. A negative SeqNo from CheckDuplicate
    ''' means no matching header exists, so a new one is inserted; otherwise only that header's LAST
    ''' timestamp is moved to now.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)

        Dim sql As String
        Dim SeqNo As Long, PowerSeqNo As Long
        Dim sqlScalar As Object
        Dim z As Integer

        SeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)

        If SeqNo < 0 Then

            ' The next header key is MAX(SEQNO)+1; on an empty table MAX yields NULL, which falls
            ' back to 1.
            sql = "SELECT MAX(SEQNO)+1"
            sql += " FROM Log_Head"

            sqlScalar = logOleDB.SelectSqlScalar(sql)
            If sqlScalar Is DBNull.Value Then
                SeqNo = 1
            Else
                SeqNo = CLng(sqlScalar)
            End If

            sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sql += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sql += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sql += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sql += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sql += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sql += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sql += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sql += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sql += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sql += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sql += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sql += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            sql += ") Values ("

            ' Fixed header values for a power-event log: name 'Power Events', both Dates and Last
            ' set to now, Types 7, and zeros with a '-----' placeholder for the interval, sampling
            ' and limit columns.
            sql += CStr(SeqNo) + ","
            sql += "'Power Events',"
            sql += "#" + Format(Now, LocaleDateFormat) + "#,"
            sql += "#" + Format(Now, LocaleDateFormat) + "#,"
            sql += "'" + g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) + "',"
            sql += "'" + g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) + "',"
            sql += "'" + Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") + "',"
            sql += CStr(7) + ","
            sql += "'" + Replace(Model, "'", "''") + "',"
            sql += CStr(RomNumber.Read) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += "'-----',"
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","
            sql += CStr(0) + ","

            ' Each sensor appends one block of values in the order of one GasN column group, with
            ' commas between blocks; only the last sensor closes the VALUES list with ');'. Text
            ' values have single quotes doubled, and empty names or units are stored as a single
            ' space.
            For z = 0 To SensorCount - 1

                'Names, Full Scale, Digit, Enabled, Points, Units
                sql &= "'" & Replace(CStr(IIf(Len(GasLists(z).Names) > 0, GasLists(z).Names, " ")), "'", "''") & "','" & Replace(GasLists(z).FullScale, "'", "''") & "','" & Replace(GasLists(z).Digit, "'", "''") & "'," & IIf(GasLists(z).Enabled, "True", "False") & ","
                sql += CStr(GasLists(z).Points) + ",'" + Replace(CStr(IIf(Len(GasLists(z).Units) > 0, GasLists(z).Units, " ")), "'", "''") + "','"

                'MAX
                sql += CStr(GasLists(z).Max) + "','" + CStr(GasLists(z).Avr) + "','" + CStr(GasLists(z).Min) + "',"

                'MaxTime, MinTime
                sql += "#" + Format(GasLists(z).MaxDate, LocaleDateFormat) + "#,#" + Format(GasLists(z).MinDate, LocaleDateFormat) + "#,'"

                'Warning, Alarm, Stel, Twa, Ratio
                sql += CStr(GasLists(z).Warning) + "','" + CStr(GasLists(z).Alarm) + "','" + CStr(GasLists(z).Stel) + "','" + CStr(GasLists(z).Twa) + "'," + CStr(GasLists(z).Ratio) + ","

                'IRHi Full, Chg, Point, Unit
                sql += CStr(GasLists(z).IR_Hi_FullScale) + "," + CStr(GasLists(z).IR_Hi_Chg) + "," + CStr(GasLists(z).IR_Hi_Point) + ",'" + Replace(GasLists(z).IR_Hi_Unit, "'", "''") + "'"

                sql &= IIf(z = SensorCount - 1, ");", ",")
            Next

        Else

            sql = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & SeqNo

        End If

        logOleDB.ExecuteSql(sql)

        ' A buffered record is inserted only when no Power_Event row under this header has the
        ' same date, so re-reading the same dump does not duplicate events. New rows take
        ' MAX(SEQNO)+1, or 1 on an empty table.
        For i As Long = 0 To mDataCount - 1

            sql = "SELECT count(*)"
            sql += " FROM Power_Event"
            sql += " Where RelNo=" & SeqNo
            sql += " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"

            sqlScalar = logOleDB.SelectSqlScalar(sql)

            If sqlScalar = 0 Then

                sql = "SELECT MAX(SEQNO)+1"
                sql += " FROM Power_Event"

                sqlScalar = logOleDB.SelectSqlScalar(sql)
                If sqlScalar Is DBNull.Value Then
                    PowerSeqNo = 1
                Else
                    PowerSeqNo = CLng(sqlScalar)
                End If

                sql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("

                sql += PowerSeqNo & ","

                sql += SeqNo & ","
                ' LogCnt holds the record's GasNo, and Power_Type holds the Events flag
                ' concatenated as text.
                sql += GasDatas(i).GasNo & ","
                sql += "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                sql += GasDatas(i).Events & ");"

                logOleDB.ExecuteSql(sql)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds a header for a calibration-error entry from the device's own user, station, serial
    ''' and trend interval. It registers the given date as the only history row (mCount = 1), so a
    ''' later InsertCalHist has exactly one row to write.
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

    ''' <summary>
    ''' Returns 0 on success or -9 after logging an exception. With subtrans the whole read runs in
    ''' one sub-transaction; otherwise an outer transaction wraps it and each flushed session gets
    ''' its own sub-transaction. The dump file is closed in Finally on both paths.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer

        Dim ff As Integer
        Dim addrs As Long, rtnData() As Byte
        Dim logType As Integer, logSz As Long
        Dim i As Integer
        Dim StartAddress As Long, EndAddress As Long
        Dim s As Long

        Try

            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            ff = FreeFile()

            FileOpen(ff, fpath, OpenMode.Binary, OpenAccess.Read)

            rtnData = getFlashDump(ff, CalibrationSectorEp, 2)

            If rtnData(0) = 255 And rtnData(1) = 255 Then
                StartAddress = CalibrationSectorSp
            Else
                StartAddress = CalibrationSectorEp
            End If

            ' Buffers start empty so the first session's rows do not mix with leftovers from an
            ' earlier read.
            ClearHeaderBuffer()     ' 2008.01.22
            ClearHistBuffer()       ' 2008.01.22

            ' Scans both calibration sectors in fixed-size pages. Only pages starting with the
            ' 0xEE 0xEE marker hold data, and the last such page is kept in m_lastCalpage.
            For addrs = CalibrationSectorSp To (CalibrationSectorEp + CalibrationSectorSz - 1) Step LG_CALIBRATION_SZ

                rtnData = getFlashDump(ff, addrs, LG_CALIBRATION_SZ)
                If (rtnData(0) = &HEE And rtnData(1) = &HEE) Then

                    m_lastCalpage = addrs

                    '' Calibration Data

                    logSz = rtnData(2) * 256 + rtnData(3)       ' Log Size
                    i = 0

                    GetHeader(rtnData, i, 2)

                    ' A header date differing from the one already in GasBase starts a new
                    ' session, so the rows gathered so far are written first and the buffers are
                    ' cleared. This step is skipped while GasBase still holds 1/1/1900.
                    If Not (GasBase.Dates = #1/1/1900#) AndAlso tmpGasBase.Dates <> GasBase.Dates Then
                        If mCount > 0 Then

                            If Not subtrans Then logOleDB.Begin()

                            InsertCalHist(logOleDB, cradle, calDatePc)

                            If Not subtrans Then logOleDB.CommitSubTrans()

                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    ' SetHeader parses the same page again from offset 0, and record parsing then
                    ' starts two bytes past where it leaves i.
                    i = 0
                    SetHeader(rtnData, i, logOleDB, 2)

                    i += 2

                    ' Each pass skips an embedded 0xEE 0xEE marker and stops at a 0xFF byte.
                    ' Otherwise SetCalData advances i by 5 or 6, and the loop also ends when i
                    ' lands exactly on the page size.
                    Do

                        If rtnData(i) = &HEE And rtnData(i + 1) = &HEE Then i += 2

                        If rtnData(i) = &HFF Then Exit Do


                        SetCalData(rtnData, i, logOleDB)

                        If i = LG_CALIBRATION_SZ Then Exit Do

                    Loop

                End If
            Next

            ' Writes the final session, which no later date change would flush.
            If mCount > 0 Then

                If Not subtrans Then logOleDB.Begin()

                InsertCalHist(logOleDB, cradle, calDatePc)

                If Not subtrans Then logOleDB.CommitSubTrans()

            End If

            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            Return 0

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)

            ' Both transaction modes roll back through RollbackSubTrans.
            logOleDB.RollbackSubTrans()

            Return -9

        Finally

            FileClose(ff)

        End Try

    End Function

    ''' <summary>
    ''' Decodes one per-sensor calibration record starting at st and advances st past it. A first
    ''' byte of 0x70 or above means Sampling 1 with sensor n = byte - 0x70 (0x72 gives sensor 2).
    ''' Lower values mean Sampling 0 with n = byte - 0x60 (0x61 gives sensor 1). Any exception
    ''' returns False with st unchanged.
    ''' </summary>
    Public Function SetCalData(ByVal vData As Byte(), ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean

        Try
            Dim n As Integer
            Dim xRem As Long
            Dim points As Integer

            If vData(st) >= &H70 Then

                n = CInt(vData(st) - &H70)
                GasBase.Sampling = 1

            Else

                n = CInt(vData(st) - &H60)
                GasBase.Sampling = 0

            End If

            points = GasLists(n).Points

            ' Sensors whose Points is -101 are not stored, but their record is still consumed by
            ' the st advance below.
            If points <> -101 Then

                ' If the previous row has the same header date, mCount steps back, so all sensor
                ' records of one header fill the same GasDataHist row.
                If mCount > 0 Then If Date.Compare(mDates(mCount - 1), GasBase.Dates) = 0 Then mCount -= 1

                mDates(mCount) = GasBase.Dates

                ' The first 16-bit big-endian value goes to After in Sampling 1 and to Before in
                ' Sampling 0, and the second value fills the other field. 65278 (0xFE 0xFE) is
                ' stored as -118. Any other value is converted by code2ppm and divided by
                ' 10^Points, so a converted 1234 with Points 1 becomes 1234 / 10.
                Select Case vData(st + 1) * 256 + vData(st + 2)
                    Case 65278
                        If GasBase.Sampling = 1 Then
                            GasDataHist(n, mCount).After = -118
                        Else
                            GasDataHist(n, mCount).Before = -118
                        End If
                    Case Else

                        xRem = g_ClsOther.code2ppm(CInt(vData(st + 1) * 256 + vData(st + 2)))
                        If GasBase.Sampling = 1 Then
                            GasDataHist(n, mCount).After = xRem / CDbl(10 ^ points)
                        Else
                            GasDataHist(n, mCount).Before = xRem / CDbl(10 ^ points)
                        End If

                End Select

                Select Case vData(st + 3) * 256 + vData(st + 4)

                    Case 65278
                        If GasBase.Sampling = 1 Then
                            GasDataHist(n, mCount).Before = -118
                        Else
                            GasDataHist(n, mCount).After = -118
                        End If
                    Case Else

                        xRem = g_ClsOther.code2ppm(CInt(vData(st + 3) * 256 + vData(st + 4)))
                        If GasBase.Sampling = 1 Then
                            GasDataHist(n, mCount).Before = xRem / CDbl(10 ^ points)
                        Else
                            GasDataHist(n, mCount).After = xRem / CDbl(10 ^ points)
                        End If

                End Select

                ' Only Sampling 1 records carry a sixth byte, stored plus one as BumpJudge, while
                ' Sampling 0 stores 0. This record length of 6 or 5 decides how far st moves.
                If GasBase.Sampling = 1 Then
                    GasDataHist(n, mCount).BumpJudge = CInt(vData(st + 5)) + 1
                Else
                    GasDataHist(n, mCount).BumpJudge = 0
                End If
                mCount += 1

            End If

            If GasBase.Sampling = 1 Then
                st += 6
            Else
                st += 5
            End If


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
