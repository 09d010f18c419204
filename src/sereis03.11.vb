' Reads trouble, power on/off and snapshot records from a binary flash-dump file and stores them
' as rows in an OLE DB log database. Each FileRead function opens a transaction and the file, then
' scans fixed-size records with getFlashDump. It fills the shared buffers GasBase, GasDatas and
' GasDatasSnap through the Set functions, which also advance mDataCount. The Insert routines then
' reuse a Log_Head header row (found by CheckDuplicate) or create one with SeqNo set to MAX+1, and
' add child event rows that are not already present. The transaction is committed on success; on
' any exception it is rolled back and -9 is returned.
Option Strict Off
Option Explicit On

Imports System.IO
Imports DockingE2.General

Partial Public Class sereis03
    Inherits BaseDevice

    '======================================================================
    '   TROUBLE
    '======================================================================
    '   Insert Trouble Event Data
    '----------------------------------------------------------------------
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)

        Dim gasno As Integer
        Dim seqNo As Long
        Dim gasindex As Long
        ' A negative result from CheckDuplicate means no matching trouble header exists, so a new
        ' Log_Head row is built below. Otherwise the existing header's SeqNo becomes the RelNo of
        ' every event row.
        Dim relindex As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)
        Dim cQuery As String
        Dim cValues As String
        '
        Dim obj_val As Object
        Dim sqlstr As String
        '
        If relindex < 0 Then
            '
            sqlstr = "SELECT MAX(SEQNO)+1"
            ' MAX(SEQNO)+1 yields DBNull on an empty table, so the first header gets 1; with an
            ' existing maximum of 41 the new header gets 42.
            sqlstr &= " FROM Log_Head"
            obj_val = logOleDB.SelectSqlScalar(sqlstr)
            If obj_val Is DBNull.Value Then
                relindex = 1
            Else
                relindex = CLng(obj_val)
            End If
            '
            cQuery = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            ' The sensor loop below appends 20 values per sensor, in the same order as these Gas1
            ' columns.
            cQuery &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            cQuery &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            cQuery &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            cQuery &= ") Values ("
            cQuery &= relindex & ","
            cQuery &= "'Trouble Events',"
            ' Date values are wrapped in # so the database reads them as date literals, formatted
            ' with the station's locale date format.
            cQuery &= "#" & Format(GasBase.Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
            cQuery &= "#" & Format(GasBase.Last, mdlCalibrationStation.LocaleDateFormat) & "#,"
            cQuery &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            cQuery &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ' ChkNulls limits the serial number to 20 characters before single quotes are doubled
            ' for the SQL literal.
            cQuery &= "'" & SqlLiteral(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            ' Types 6 marks a trouble header; power headers written by InsertPowerEvent use 7.
            cQuery &= 6 & ","
            cQuery &= "'" & SqlLiteral(Model) & "',"
            cQuery &= RomNumber.Read & ","
            cQuery &= GasBase.Interval & ","
            cQuery &= GasBase.Sampling & ","
            cQuery &= "'-----',"
            cQuery &= GasBase.Dcount & ","
            cQuery &= GasBase.LunchBreak & ","
            cQuery &= GasBase.LEL_lo & ","
            cQuery &= GasBase.LEL_hi & ","
            cQuery &= GasBase.ppm_lo & ","
            cQuery &= GasBase.ppm_hi & ","
            cQuery &= GasBase.vol_lo & ","
            cQuery &= GasBase.vol_hi & ","

            For gasno = 0 To SensorCount - 1
                ' An empty name or unit is replaced by a single space. FullScale and Digit are
                ' written as quoted text, while Enabled becomes a bare True or False.
                cQuery &= "'" & SqlLiteral(IIf(Len(GasLists(gasno).Names) > 0, GasLists(gasno).Names, " ")) & "','" & GasLists(gasno).FullScale & "','" & GasLists(gasno).Digit & "'," & IIf(GasLists(gasno).Enabled, "True", "False") & ","
                cQuery &= GasLists(gasno).Points & ",'" & SqlLiteral(IIf(Len(GasLists(gasno).Units) > 0, GasLists(gasno).Units, " ")) & "','"
                cQuery &= GasLists(gasno).Max & "','" & GasLists(gasno).Avr & "','" & GasLists(gasno).Min & "',"
                cQuery &= "#" & Format(GasLists(gasno).MaxDate, mdlCalibrationStation.LocaleDateFormat) & "#,#" & Format(GasLists(gasno).MinDate, mdlCalibrationStation.LocaleDateFormat) & "#,'"
                cQuery &= GasLists(gasno).Warning & "','" & GasLists(gasno).Alarm & "','" & GasLists(gasno).Stel & "','" & GasLists(gasno).Twa & "'," & GasLists(gasno).Ratio & ","

                cQuery &= GasLists(gasno).IR_Hi_FullScale & "," & GasLists(gasno).IR_Hi_Chg & "," & GasLists(gasno).IR_Hi_Point & ",'" & SqlLiteral(GasLists(gasno).IR_Hi_Unit) & "'"              '2.0.9.3
                ' The last sensor closes the VALUES list with ");"; every earlier sensor is
                ' followed by a comma.
                cQuery = cQuery & IIf(gasno = SensorCount - 1, ");", ",")
            Next

            ' The header is written only in the new-header branch; an existing trouble header is
            ' left unchanged, unlike the power path.
            logOleDB.ExecuteSql(cQuery)
        End If


        ' For each buffered event, existing rows with the same RelNo, GasNo, Dates and Alarm_Type
        ' are counted. A row is inserted only when the count is zero, so reading the same file
        ' again adds no duplicates.
        For gasindex = 0 To mDataCount - 1
            '
            cValues = "SELECT count(*)"
            cValues &= " FROM Trouble_Event"
            cValues &= " Where RelNo=" & relindex
            cValues &= " And GasNo=" & GasDatas(gasindex).GasNo
            cValues &= " And Dates=#" & Format(GasDatas(gasindex).Dates, mdlCalibrationStation.LocaleDateFormat) & "#"
            cValues &= " And Alarm_Type = " & GasDatas(gasindex).Events & ";"
            '
            obj_val = logOleDB.SelectSqlScalar(cValues)
            '
            If obj_val = 0 Then
                ' SeqNo is queried again before every insert, so each new row sees the one
                ' inserted in the previous iteration.
                sqlstr = "SELECT MAX(SEQNO)+1"
                sqlstr &= " FROM Trouble_Event"
                obj_val = logOleDB.SelectSqlScalar(sqlstr)
                If obj_val Is DBNull.Value Then
                    seqNo = 1
                Else
                    seqNo = CLng(obj_val)
                End If

                cQuery = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                cQuery &= seqNo & ","
                cQuery &= relindex & ","
                cQuery &= GasDatas(gasindex).GasNo & ","
                ' Gas number 15 is stored with the fixed name 'Body'. Any other number is used
                ' directly as an index into GasLists, so it must be a valid sensor index.
                If GasDatas(gasindex).GasNo = 15 Then
                    cQuery &= "'Body',"
                Else                                                                        ''2.1.1.8'2011.02.14
                    ' The stored name combines the sensor name, unit, full scale and decimal
                    ' points through GasNameAndUnitStr.
                    cQuery &= "'" & SqlLiteral(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(gasindex).GasNo).Names, _
                    GasLists(GasDatas(gasindex).GasNo).Units, GasLists(GasDatas(gasindex).GasNo).FullScale, GasLists(GasDatas(gasindex).GasNo).Points)) & "',"          '2.0.9.3
                End If

                cQuery &= GasDatas(gasindex).Events & ","
                cQuery &= "#" & Format(GasDatas(gasindex).Dates, mdlCalibrationStation.LocaleDateFormat) & "#)"
                logOleDB.ExecuteSql(cQuery)
            End If
        Next

    End Sub

    '======================================================================
    '    POWER ON/OFF EVENT
    '======================================================================
    '   Read Power On/Off Event File
    '
    '       Parameter: Dev. ID, Power On/Off Event File Path
    '       Return: Success or failure
    '----------------------------------------------------------------------
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, _
                        ByVal logOleDB As OleDbCon, _
                        ByVal fpath As String) As Integer
        ' On success returns 0, after committing every power record to the database; on any
        ' exception returns -9.
        Dim pHandle As Integer
        Dim idx As Long, eAdd1 As Long
        Dim vData() As Byte
        Dim dbtime As Long
        Try
            logOleDB.Begin()
            ' FreeFile supplies an unused file number, which the Finally block closes.
            pHandle = FreeFile()
            FileOpen(pHandle, fpath, OpenMode.Binary, OpenAccess.Read)
            vData = getFlashDump(pHandle, PowerSectorEp, 2)
            ' Two erased bytes (0xFF 0xFF) at PowerSectorEp select PowerSectorSp for eAdd1; any
            ' other content selects PowerSectorEp.
            If (vData(0) = &HFF And vData(1) = &HFF) Then
                eAdd1 = PowerSectorSp                   '2.0.9.5
            Else                                        '2.0.9.5
                eAdd1 = PowerSectorEp                   '2.0.9.5
            End If                                      '2.0.9.5
            ' SetPowerData appends at index mDataCount, so the header and event buffers are
            ' cleared before the scan.
            Call ClearHeaderBuffer()
            Call ClearEventBuffer()
            ' The header identity comes from the current user, the station and the serial number
            ' read from the device.
            GasBase.UserID = [User]
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read
            'Log Start Address
            For idx = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                ' The scan runs from PowerSectorSp through the end of the sector that starts at
                ' PowerSectorEp, in steps of LG_POWER_SZ. A record whose first two bytes are 0xFF
                ' 0xFF is treated as erased and skipped.
                vData = getFlashDump(pHandle, idx, LG_POWER_SZ)
                '------------------------------------------------------------------------------------------------2.1.1.39 시작
                If (vData(0) = &HFF And vData(1) = &HFF) Then
                Else
                    dbtime = CLng(vData(0)) * 256 + vData(1)
                    Call SetPowerData(vData)
                End If
            Next
            ' The header and events are written only when at least one non-erased record was
            ' found.
            If mDataCount > 0 Then
                InsertPowerEvent(logOleDB)
            End If
            ' The commit pairs with Begin above. The Catch branch logs the error and rolls back,
            ' so a failure part-way through the scan leaves no partial rows.
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            '------------------------------------------------------------------------------------------------2.1.1.39 끝
            FileClose(pHandle)
        End Try
    End Function

    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            ' Bytes 0 and 1 form a big-endian counter; for example 0x01, 0x02 gives 258.
            ' InsertPowerEvent stores it as LogCnt. The caller skips 0xFF 0xFF records, so 65535
            ' never arrives here.
            .GasNo = CInt(CLng(vData(0)) * 256 + vData(1))
            ' The timestamp is decoded by logDate starting at byte 2.
            .Dates = logDate(vData, 2)
            ' Byte 8 equal to 1 gives True; any other value gives False. This is later written as
            ' Power_Type.
            .Events = IIf(vData(8) = 1, True, False)
        End With
        ' Each call appends one entry, so GasDatas must have room for every non-erased record in
        ' the scanned range.
        mDataCount = mDataCount + 1
        Return True
    End Function
    '----------------------------------------------------------------------
    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)

        Dim gasno As Integer
        Dim seqNo As Long
        Dim gasindex As Long
        Dim relindex As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        Dim cQuery As String
        Dim cValues As String
        '
        Dim obj_val As Object
        Dim sqlstr As String
        '
        If relindex < 0 Then
            '
            sqlstr = "SELECT MAX(SEQNO)+1"
            sqlstr &= " FROM Log_Head"
            obj_val = logOleDB.SelectSqlScalar(sqlstr)
            If obj_val Is DBNull.Value Then
                relindex = 1
            Else
                relindex = CLng(obj_val)
            End If
            '
            cQuery = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            cQuery &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            cQuery &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            cQuery &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            cQuery &= ") Values ("
            cQuery &= relindex & ","
            cQuery &= "'Power Events',"
            ' Power headers use the current time for both Dates and Last rather than a device
            ' time, and every numeric setting is written as 0.
            cQuery &= "#" & Format(Now(), mdlCalibrationStation.LocaleDateFormat) & "#,"
            cQuery &= "#" & Format(Now(), mdlCalibrationStation.LocaleDateFormat) & "#,"
            cQuery &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            cQuery &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            cQuery &= "'" & SqlLiteral(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            cQuery &= 7 & ","
            cQuery &= "'" & SqlLiteral(Model) & "',"
            cQuery &= RomNumber.Read & ","
            cQuery &= "0,"
            cQuery &= "0,"
            cQuery &= "'-----',"
            cQuery &= "0,"              'dcount
            cQuery &= "0,"              'LunchBreak
            cQuery &= "0,"              'lel_lo
            cQuery &= "0,"              'lel_hi
            cQuery &= "0,"              'ppm_lo
            cQuery &= "0,"              'ppm_hi
            cQuery &= "0,"              'vol_lo
            cQuery &= "0,"              'vol_hi

            For gasno = 0 To SensorCount - 1
                cQuery &= "'" & SqlLiteral(IIf(Len(GasLists(gasno).Names) > 0, GasLists(gasno).Names, " ")) & "','" & GasLists(gasno).FullScale & "','" & GasLists(gasno).Digit & "'," & IIf(GasLists(gasno).Enabled, "True", "False") & ","
                cQuery &= GasLists(gasno).Points & ",'" & SqlLiteral(IIf(Len(GasLists(gasno).Units) > 0, GasLists(gasno).Units, " ")) & "','"
                cQuery &= GasLists(gasno).Max & "','" & GasLists(gasno).Avr & "','" & GasLists(gasno).Min & "',"
                cQuery &= "#" & Format(GasLists(gasno).MaxDate, mdlCalibrationStation.LocaleDateFormat) & "#,#" & Format(GasLists(gasno).MinDate, mdlCalibrationStation.LocaleDateFormat) & "#,'"
                cQuery &= GasLists(gasno).Warning & "','" & GasLists(gasno).Alarm & "','" & GasLists(gasno).Stel & "','" & GasLists(gasno).Twa & "'," & GasLists(gasno).Ratio & ","

                cQuery &= GasLists(gasno).IR_Hi_FullScale & "," & GasLists(gasno).IR_Hi_Chg & "," & GasLists(gasno).IR_Hi_Point & ",'" & SqlLiteral(GasLists(gasno).IR_Hi_Unit) & "'"              '2.0.9.3
                cQuery = cQuery & IIf(gasno = SensorCount - 1, ");", ",")
            Next

        Else
            ' When a power header already exists, only its Last column is set to the current time.
            cQuery = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now(), mdlCalibrationStation.LocaleDateFormat) & "# where SeqNo = " & relindex
        End If
        ' Runs either the new-header insert or the Last update, depending on the branch above.
        logOleDB.ExecuteSql(cQuery)

        For gasindex = 0 To mDataCount - 1
            '
            cValues = "SELECT count(*)"
            ' Duplicates are detected by RelNo and Dates only, so of two records with the same
            ' timestamp only the first is stored.
            cValues &= " FROM Power_Event"
            cValues &= " Where RelNo=" & relindex
            cValues &= " And Dates=#" & Format(GasDatas(gasindex).Dates, mdlCalibrationStation.LocaleDateFormat) & "# ;"
            '
            obj_val = logOleDB.SelectSqlScalar(cValues)
            '
            If obj_val = 0 Then
                sqlstr = "SELECT MAX(SEQNO)+1"
                sqlstr &= " FROM Power_Event"
                obj_val = logOleDB.SelectSqlScalar(sqlstr)
                If obj_val Is DBNull.Value Then
                    seqNo = 1
                Else
                    seqNo = CLng(obj_val)
                End If

                cQuery = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                cQuery &= seqNo & ","
                cQuery &= relindex & ","
                ' GasNo holds the record counter taken from bytes 0-1 in SetPowerData, not a gas
                ' index.
                cQuery &= GasDatas(gasindex).GasNo & ","
                cQuery &= "#" & Format(GasDatas(gasindex).Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
                ' The Boolean Events value is concatenated as the text True or False.
                cQuery &= GasDatas(gasindex).Events & ");"
                logOleDB.ExecuteSql(cQuery)
            End If
        Next

    End Sub
    '
    '======================================================================
    '   SNAPSHOT
    '======================================================================
    '   Read Snapshot File
    '
    '       Parameter: Dev. ID, Snapshot File Path
    '       Return: Success or failure
    '----------------------------------------------------------------------
    Public Function SnapShotFileRead(ByVal id As Integer, _
                        ByVal logOleDB As OleDbCon, _
                        ByVal fpath As String) As Integer
        Dim pHandle As Integer
        Dim idx As Long
        Dim vData() As Byte, dbg As Integer
        Dim dbtime As Long
        Try
            logOleDB.Begin()
            pHandle = FreeFile()
            FileOpen(pHandle, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Snapshot records fill the sector in steps of LG_SNAP_REC_SZ. Only records that begin
            ' with the marker 0xEE 0xEE are parsed; all others are ignored.
            For idx = SnapSectorSp To SnapSectorSp + SnapSectorSz - 1 Step LG_SNAP_REC_SZ
                vData = getFlashDump(pHandle, idx, LG_SNAP_REC_SZ)
                If (vData(0) = &HEE) And (vData(1) = &HEE) Then
                    dbtime = CLng(vData(2)) * 256 + vData(3)
                    ' Every snapshot record carries its own header, so both buffers are cleared
                    ' for each record.
                    Call ClearHeaderBuffer()
                    Call ClearSnapBuffer()
                    dbg = 0
                    ' dbg starts at 0 for the header. The two bytes after it are then skipped, and
                    ' SetSnapData receives dbg by reference and advances it past the readings.
                    Call SetHeader(vData, dbg, logOleDB, 3)
                    dbg = dbg + 2
                    Call SetSnapData(vData, dbg, logOleDB)
                    ' LunchBreak, filled by SetHeader, chooses the layout: values below 2 go to
                    ' the normal snapshot table, others to the leak snapshot.
                    If GasBase.LunchBreak < 2 Then
                        InsertSnapShot(logOleDB)
                    Else
                        InsertLeakSnap(logOleDB)                                    '2.1.1.30
                    End If

                End If
            Next

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(pHandle)
        End Try
    End Function

    Public Function SetSnapData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean       '2.1.2.2 ByVal logOleDB As OleDbCon 추가
        Dim idx As Integer
        Dim j As Integer
        Dim RetValue As Single, statusCode As Integer
        Try
            If GasBase.LunchBreak = 0 Or GasBase.LunchBreak = 1 Then

                j = 0
                ' Five channels of three bytes each start at offsets st, st+3, …, st+12. Each
                ' channel holds a big-endian reading followed by an event byte.
                For idx = st To st + 15 - 1 Step 3
                    ' A nonzero status from isConcentration replaces the reading with that status
                    ' code.
                    statusCode = isConcentration(vData(idx), vData(idx + 1))
                    If statusCode = 0 Then
                        ' The raw value is divided by 10 to the sensor's decimal points; for
                        ' example 0x01 0xF4 = 500 with 1 point gives 50.0.
                        RetValue = (CLng(vData(idx)) * 256 + vData(idx + 1)) / (10 ^ GasLists(j).Points)
                    Else
                        RetValue = statusCode
                    End If
                    GasDatasSnap(j).Values = RetValue
                    GasDatasSnap(j).Events = vData(idx + 2)
                    j = j + 1
                Next

                ' st moves 17 bytes from where the readings started: 15 for the five channels plus
                ' 2 more.
                st = st + 17                            '17:Reserved Space
            Else
                ' The other layout holds a single reading. It is stored in slot 3 and scaled with
                ' GasLists(3).Points.
                statusCode = isConcentration(vData(st), vData(st + 1))
                If statusCode = 0 Then
                    RetValue = (CLng(vData(st)) * 256 + vData(st + 1)) / (10 ^ GasLists(3).Points)
                Else
                    RetValue = statusCode
                End If
                GasDatasSnap(3).Values = RetValue
                GasDatasSnap(3).Events = vData(st + 2)
                ' st moves past the 2 value bytes and the event byte, plus one more, 4 in total.
                st = st + 2 + 2                          '2:Reserved Space
            End If
            Return True
        Catch ex As Exception
            ' Any exception, such as an index past the end of vData, returns False;
            ' SnapShotFileRead does not check the result.
            Return False
        End Try
    End Function

    '----------------------------------------------------------------------

    Private Shared Function SqlLiteral(ByVal text As String) As String
        ' Nothing is returned unchanged. Any other text has each single quote doubled so it fits
        ' inside a '...' SQL literal; for example it's becomes it''s.
        If text Is Nothing Then Return text
        Return text.Replace("'", "''")
    End Function

End Class
