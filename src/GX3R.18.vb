' Reads settings-change records from a binary flash dump file and stores them in the log database.
' SettingEventFileRead scans the dump in fixed-size records and hands each non-blank record to
' SetSettingData, which appends a decoded entry to SettingDatas and advances mSettingCnt.
' InsertSettingEvent then finds or creates a Log_Head row and adds Setting_Event rows under it.
' All database writes run inside the transaction begun on the supplied connection: it is committed
' on success and rolled back on any exception. The header's user, station and serial number are
' copied from m_lastinterval.
Partial Public Class GX3R
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 on success or -9 after any exception, which is logged. The file handle is closed
    ''' in Finally on both paths.
    ''' </summary>
    Private Function SettingEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer
        Dim fn As Integer
        Try
            logOleDB.Begin()
            fn = FreeFile()
            FileOpen(fn, fpath, OpenMode.Binary, OpenAccess.Read)

            Dim vData() As Byte
            vData = getFlashDump(fn, SettingSectorEp, 2)
            Dim vhsec As Long
            If vData(0) = &HFF And vData(1) = &HFF Then
                vhsec = SettingSectorSp
            Else
                vhsec = SettingSectorEp
            End If

            ' SetSettingData writes at index mSettingCnt, so the setting buffer is cleared before
            ' the scan fills it.
            ClearHeaderBuffer()
            ClearSettingBuffer()

            GasBase.UserID = m_lastinterval.UserID
            GasBase.StationID = m_lastinterval.StationID
            GasBase.SerialNo = m_lastinterval.SerialNo

            Dim vSec As Long
            ' Visits record offsets SettingSectorSp, SettingSectorSp + LG_SETTING_REC_SZ and so
            ' on. The last offset visited is the last record start that is no greater than
            ' SettingSectorEp + SettingSectorSz - 1.
            For vSec = SettingSectorSp To SettingSectorEp + SettingSectorSz - 1 Step LG_SETTING_REC_SZ
                ' The short sleep and DoEvents let queued window messages run between record reads
                ' during a long scan.
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()

                vData = getFlashDump(fn, vSec, LG_SETTING_REC_SZ)
                ' A record whose first two bytes are both &HFF counts as blank and is skipped. Any
                ' other byte pair makes the record decoded.
                If Not (vData(0) = &HFF And vData(1) = &HFF) Then
                    SetSettingData(vData)
                End If

            Next

            ' When no record was decoded, nothing is written, but the transaction is still
            ' committed and 0 is returned.
            If mSettingCnt > 0 Then
                InsertSettingEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fn)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one record into slot mSettingCnt. logDate decodes the change date starting at byte
    ''' 0, bytes 6–7 form a big-endian point number, and bytes 8 through &amp;HFF are kept as hex
    ''' text. The record needs at least 256 bytes and SettingDatas needs a free slot, or an
    ''' exception reaches the caller. The function always returns True.
    ''' </summary>
    Public Function SetSettingData(ByVal vData() As Byte) As Boolean
        Dim lbTemp As String

        lbTemp = ""

        ' Each byte becomes two uppercase hex digits, giving 496 characters for 248 bytes. For
        ' example, byte 10 gives Hex "A", then "00A", then "0A".
        For i As Integer = 8 To &HFF
            lbTemp &= Right("00" & Hex(vData(i)), 2)
        Next
        With SettingDatas(mSettingCnt)
            .ChangeDate = logDate(vData, 0)
            ' Example: bytes 1 and 2 give 1*256+2 = 258, stored as "00258".
            .Pno = (vData(6) * 256 + vData(7)).ToString.PadLeft(5, "0")
            .SettingData = lbTemp
        End With

        mSettingCnt += 1

        Return True
    End Function

    Private Sub InsertSettingEvent(ByVal logOleDB As General.OleDbCon)
        ' A negative result leads to creating a new header. Otherwise the value is used as the
        ' existing header's SeqNo, and every event row below is linked to it through RelNo.
        Dim vSeq As Long = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadSetting)
        Dim vSql1 As String

        If vSeq < 0 Then
            Dim vSql As String
            ' The next SeqNo is MAX+1. On an empty table MAX returns NULL, so numbering starts at
            ' 1.
            vSql = "SELECT MAX(SEQNO)+1"
            vSql &= " FROM Log_Head"
            Dim vObj As Object = logOleDB.SelectSqlScalar(vSql)
            If vObj Is DBNull.Value Then
                vSeq = 1
            Else
                vSeq = vObj
            End If

            vSql1 = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H,"
            vSql1 &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            vSql1 &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,Gas1Third,"
            vSql1 &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            vSql1 &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            vSql1 &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,Gas2Third,"
            vSql1 &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            vSql1 &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            vSql1 &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,Gas3Third,"
            vSql1 &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            vSql1 &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            vSql1 &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,Gas4Third,"
            vSql1 &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            vSql1 &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            vSql1 &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,Gas5Third,"
            vSql1 &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            vSql1 &= ") Values ("
            vSql1 &= vSeq & ","
            vSql1 &= "'Setting Events',"
            vSql1 &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            vSql1 &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            vSql1 &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            vSql1 &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            vSql1 &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            vSql1 &= 14 & ","
            vSql1 &= "'" & SqlText(Me.Model) & "',"
            vSql1 &= "'" & SqlText(RomNumber.Read) & "',"
            vSql1 &= GasBase.Interval & ","
            vSql1 &= GasBase.Sampling & ","
            vSql1 &= "'-----',"
            vSql1 &= GasBase.Dcount & ","
            vSql1 &= GasBase.LunchBreak & ","
            vSql1 &= GasBase.LEL_lo & ","
            vSql1 &= GasBase.LEL_hi & ","
            vSql1 &= GasBase.ppm_lo & ","
            vSql1 &= GasBase.ppm_hi & ","
            vSql1 &= GasBase.vol_lo & ","
            vSql1 &= GasBase.vol_hi & ","
            vSql1 &= GasBase.A1H & ","
            ' Each sensor adds 21 values in the same order as one GasN column group. The column
            ' list names five groups, so the counts match only when SensorCount is 5. The last
            ' sensor closes the statement with ");".
            For ii As Integer = 0 To SensorCount - 1
                ' An empty name or unit is written as a single space instead of an empty string.
                vSql1 &= "'" & SqlText(IIf(Len(GasLists(ii).Names) > 0, GasLists(ii).Names, " ")) & "','"
                vSql1 &= SqlText(GasLists(ii).FullScale) & "','"
                vSql1 &= SqlText(GasLists(ii).Digit) & "',"
                vSql1 &= IIf(GasLists(ii).Enabled = True, "True", "False") & ","

                vSql1 &= GasLists(ii).Points & ",'"
                vSql1 &= SqlText(IIf(Len(GasLists(ii).Units) > 0, GasLists(ii).Units, " ")) & "','"
                vSql1 &= SqlText(GasLists(ii).Max) & "','"
                vSql1 &= SqlText(GasLists(ii).Avr) & "','"
                vSql1 &= SqlText(GasLists(ii).Min) & "',"
                vSql1 &= "#" & Format(GasLists(ii).MaxDate, LocaleDateFormat) & "#,"
                vSql1 &= "#" & Format(GasLists(ii).MinDate, LocaleDateFormat) & "#,'"
                vSql1 &= SqlText(GasLists(ii).Warning) & "','"
                vSql1 &= SqlText(GasLists(ii).Alarm) & "','"
                vSql1 &= SqlText(GasLists(ii).Stel) & "','"
                vSql1 &= SqlText(GasLists(ii).Twa) & "',"
                vSql1 &= GasLists(ii).Ratio & ",'"
                vSql1 &= SqlText(GasLists(ii).AlarmH) & "',"

                vSql1 &= GasLists(ii).IR_Hi_FullScale & ","
                vSql1 &= GasLists(ii).IR_Hi_Chg & ","
                vSql1 &= GasLists(ii).IR_Hi_Point & ",'"
                vSql1 &= SqlText(GasLists(ii).IR_Hi_Unit) & "'"
                vSql1 &= IIf(ii = SensorCount - 1, ");", ",")
            Next

        Else
            ' For a header that already exists, only its Last timestamp moves to the current time.
            vSql1 = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & vSeq
        End If
        logOleDB.ExecuteSql(vSql1)

        ' A record gets a new Setting_Event row only when no row under this header already has the
        ' same Change_Date. Reading the same dump again therefore adds no duplicates, and two
        ' records with one change date keep only the first.
        For ii As Long = 0 To mSettingCnt - 1
            Dim vTmpSql, vTmpStr As String
            vTmpSql = "SELECT count(*)"
            vTmpSql &= " FROM Setting_Event"
            vTmpSql &= " Where RelNo=" & vSeq
            vTmpSql &= " And Change_Date=#" & Format(SettingDatas(ii).ChangeDate, LocaleDateFormat) & "# ;"
            Dim vChkStr As Object = logOleDB.SelectSqlScalar(vTmpSql)
            Dim vCnt As Long

            If vChkStr = 0 Then
                ' Event SeqNo is also MAX+1, starting at 1 when the table is empty.
                vTmpSql = "SELECT MAX(SEQNO)+1"
                vTmpSql &= " FROM Setting_Event"
                vChkStr = logOleDB.SelectSqlScalar(vTmpSql)
                If vChkStr Is DBNull.Value Then
                    vCnt = 1
                Else
                    vCnt = vChkStr
                End If

                vTmpStr = "Insert Into Setting_Event(SeqNo,RelNo,CHANGE_DATE,PNO,Dates,SETTINGDATA) Values ("
                vTmpStr &= vCnt & ","
                vTmpStr &= vSeq & ","
                vTmpStr &= "#" & Format(SettingDatas(ii).ChangeDate, LocaleDateFormat) & "#,"
                vTmpStr &= "'" & SqlText(SettingDatas(ii).Pno) & "',"
                ' Dates holds the import time, while Change_Date holds the time decoded from the
                ' record.
                vTmpStr &= "#" & Format(Now, LocaleDateFormat) & "#,"
                vTmpStr &= "'" & SqlText(SettingDatas(ii).SettingData) & "');"
                logOleDB.ExecuteSql(vTmpStr)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the text fits inside a quoted SQL literal; for example it's becomes
    ''' it''s. A null result of CStr is returned unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Dim s As String = CStr(value)
        If s Is Nothing Then Return s
        Return s.Replace("'", "''")
    End Function

End Class
