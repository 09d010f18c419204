Imports DockingE2.BaseCommunication
Imports DockingE2.General

Partial Public Class GX3R
    Inherits BaseDevice

    ''' <summary>
    ''' Writes one Log_Head header row for the current alarm download. It stops early when
    ''' CheckDuplicate returns 0 or more. When a gas name is set, it first recomputes Dcount from
    ''' the trend file.
    ''' </summary>
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)

        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) >= 0 Then Exit Sub

        Dim sFileName As String
        Dim mCount As Integer

        If GasBase.Names <> "" Then
            ' The trend file path is built from the main file name of DataLocation plus "_Trend",
            ' then the serial number, the FolderID passed through SwitchRL, and the name with
            ' ".Dat". The file is opened for reading, so it must already exist.
            sFileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & _
                       g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"

            mCount = FreeFile()

            FileOpen(mCount, sFileName, OpenMode.Binary, OpenAccess.Read)
            ' Each trend record counts as 32 bytes, and the event counters are then added and
            ' subtracted. For example, a 3200-byte file with mEventCount 5 and mUnitEventCount 2
            ' gives 100 + 5 - 2 = 103.
            GasBase.Dcount = (LOF(mCount) / 32) + mEventCount - mUnitEventCount
            FileClose(mCount)
        End If

        Dim mSQLRet As Object
        Dim sSQL As String
        Dim mSeqno As Long

        ' The next sequence number is one past the current maximum. On an empty table MAX returns
        ' DBNull, so numbering starts at 1.
        sSQL = "SELECT MAX(SEQNO)+1"
        sSQL = sSQL & " FROM Log_Head"

        mSQLRet = logOleDB.SelectSqlScalar(sSQL)
        If mSQLRet Is DBNull.Value Then
            mSeqno = 1
        Else
            mSeqno = CLng(mSQLRet)
        End If

        ' Each gas block in the column list has 22 columns. The loop below must emit its values in
        ' exactly this order: name, full scale, digit, enable, point, unit, upper limit, the
        ' statistics, then the four IR high-range columns.
        sSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H," & _
        "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,Gas1UpperLimit," & _
                "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,Gas1Third," & _
                "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit," & _
        "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,Gas2UpperLimit," & _
                "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,Gas2Third," & _
                "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit," & _
        "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,Gas3UpperLimit," & _
                "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,Gas3Third," & _
                "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit," & _
        "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,Gas4UpperLimit," & _
                "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,Gas4Third," & _
                "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit," & _
        "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,Gas5UpperLimit," & _
                "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,Gas5Third," & _
                "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit," & _
        "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,Gas6UpperLimit," & _
                "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,Gas6Third," & _
                "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit" & _
        ") Values ("
        sSQL = sSQL & mSeqno & ","
        ' An empty name is stored as a single space, and apostrophes are doubled so the text
        ' literal stays valid.
        sSQL = sSQL & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "'" & ","
        ' Dates are formatted with LocaleDateFormat and wrapped in # delimiters as date literals.
        sSQL = sSQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sSQL = sSQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        ' UserID and StationID go through ChkNullsQuotes with a width of 16. SerialNo goes through
        ' ChkNulls with a width of 20.
        sSQL = sSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        sSQL = sSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        sSQL = sSQL & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
        ' The Types column is always written as 2 on this path.
        sSQL = sSQL & CStr(2) & ","

        sSQL = sSQL & "'" & Model & "',"
        sSQL = sSQL & "'" & RomNumber.Read & "',"

        sSQL = sSQL & GasBase.Interval & ","
        sSQL = sSQL & GasBase.Sampling & ","
        sSQL = sSQL & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "'" & ","
        sSQL = sSQL & GasBase.Dcount & ","
        sSQL = sSQL & GasBase.LunchBreak & ","
        sSQL = sSQL & GasBase.LEL_lo & ","
        sSQL = sSQL & GasBase.LEL_hi & ","
        sSQL = sSQL & GasBase.ppm_lo & ","
        sSQL = sSQL & GasBase.ppm_hi & ","
        sSQL = sSQL & GasBase.vol_lo & ","
        sSQL = sSQL & GasBase.vol_hi & ","
        sSQL = sSQL & GasBase.A1H & ","

        ' Writes one block of values per gas index, from 0 through SensorCount.
        For i As Integer = 0 To SensorCount - 1 + 1
            sSQL = sSQL & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
            ' FullScale and Digit are stored as quoted text, while Enabled is written as a bare
            ' True or False.
            sSQL = sSQL & GasLists(i).FullScale & "','" & GasLists(i).Digit & "',"
            sSQL = sSQL & IIf(GasLists(i).Enabled, "True", "False") & ","

            sSQL = sSQL & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
            sSQL = sSQL & GasLists(i).Upper_Limit & "','" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
            sSQL = sSQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
            sSQL = sSQL & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
            sSQL = sSQL & GasLists(i).Ratio & ",'" & GasLists(i).AlarmH & "',"

            ' The three IR high-range numbers are written unquoted. The IR unit has its
            ' apostrophes doubled but, unlike the name, is not replaced by a space when empty.
            sSQL = sSQL & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

            ' The last index closes the VALUES list and the statement. Every other index adds a
            ' comma before the next block.
            sSQL = sSQL & IIf(i = SensorCount - 1 + 1, ");", ",")
        Next i

        logOleDB.ExecuteSql(sSQL)

    End Sub

    ''' <summary>
    ''' Parses alarm-event records from a flash dump file inside one transaction. Returns 0 on
    ''' success, or -9 after logging the exception and rolling back.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim ch As Integer
        Dim fflash As Long
        Dim st_addr As Integer
        Dim vData() As Byte
        Dim SectorSize As Long

        Try
            logOleDB.Begin()
            ch = FreeFile()
            FileOpen(ch, fpath, OpenMode.Binary, OpenAccess.Read)

            '首碼讀都是一樣的，所以先判斷第一區是空白再開啟第二區
            vData = getFlashDump(ch, EventAlarmSectorEp, 2)

            If (vData(0) = CByte(&HFF) And vData(1) = CByte(&HFF)) Then
                SectorSize = EventAlarmSectorSp
            Else
                SectorSize = EventAlarmSectorEp
            End If

            ' Steps from the start of the Sp sector to the end of the Ep sector in record-sized
            ' strides, so both sectors are scanned record by record.
            For Address As Long = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ
                vData = getFlashDump(ch, Address, LG_ALARM_EVENT_SZ)

                ' Only records that begin with the 0xEE 0xEE marker are parsed; all others are
                ' skipped.
                If (vData(0) = &HEE And vData(1) = &HEE) Then
                    fflash = (vData(2) * 256&) + vData(3)

                    ' The header and event buffers are cleared per record, so values from the
                    ' previous record do not carry over.
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    st_addr = 0

                    ' The header is read from offset 0, and the cursor then moves 2 bytes on to
                    ' the first event pair.
                    SetHeader(vData, st_addr, logOleDB, 2)
                    st_addr += 2

                    While (1)
                        ' Event pairs are read until a 0xFF byte or the end of the record. Each
                        ' SetEventData call advances st_addr by 2.
                        If vData(st_addr) = &HFF Then Exit While

                        SetEventData(vData, st_addr, logOleDB)
                        If st_addr = LG_ALARM_EVENT_SZ Then
                            Exit While
                        End If
                    End While

                    ' Each record's events are flushed through InsertAlarmEvent. The counter is
                    ' then reset so GasDatas refills from index 0.
                    If mDataCount > 0 Then
                        InsertAlarmEvent(logOleDB)
                        mDataCount = 0
                    End If
                End If
            Next Address

            ' Catches any count still left after the scan.
            If mDataCount > 0 Then
                InsertAlarmEvent(logOleDB)
                mDataCount = 0
            End If

            ' Commits only after every record is processed. An exception anywhere rolls back all
            ' of this file's inserts.
            logOleDB.CommitSubTrans()
            AlarmEventFileRead = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            AlarmEventFileRead = -9
        Finally
            ' Runs on both the success and failure paths, so the file handle is always released.
            FileClose(ch)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one two-byte event at st and advances st by 2 through ByRef. The gas number is the
    ''' first byte minus 112, so 113 gives gas 1. The second byte's decimal text goes to
    ''' CheckToEventValue. The date is copied from the header. Any exception returns False without
    ''' advancing mDataCount.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            GasDatas(mDataCount).GasNo = vData(st) - 112
            st = st + 1

            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(CInt(vData(st))))
            st = st + 1

            GasDatas(mDataCount).Dates = GasBase.Dates

            mDataCount = mDataCount + 1

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
