' Reads a binary flash dump of the detector and turns two of its sectors into database rows:
' fixed-size power on/off records and marker-tagged snapshot records. Each reader opens the file
' through FreeFile/FileOpen and calls logOleDB.Begin. On success it commits the sub-transaction
' and returns 0; on any exception it logs, rolls back and returns -9, and the Finally block closes
' the file either way. Power records are first collected into GasDatas by SetPowerData, which
' advances mDataCount, and are then written in one pass by InsertPowerEvent. Each snapshot record
' is instead decoded into GasDatasSnap and inserted at once, through a routine chosen by
' GasBase.LunchBreak.
Imports System.IO
Imports DockingE2.BaseCommunication
Imports DockingE2.General.CRCsonic
Imports DockingE2.GX2012
Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region "RAM Using in GX 2012"



#End Region




    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim intFileNo As Integer
        Try
            logOleDB.Begin()
            intFileNo = FreeFile() 'Found an open file handle

            FileOpen(intFileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            Dim ptr As Long
            Dim mSeqNumber As Long
            ' The first two bytes at PowerSectorEp tell whether the end sector holds data; two
            ' 0xFF bytes mean it is blank, so ptr falls back to the start sector.
            Dim vLineBytes() As Byte = getFlashDump(intFileNo, PowerSectorEp, 2)


            If vLineBytes(0) = &HFF& And vLineBytes(1) = &HFF& Then
                ptr = PowerSectorSp
            Else
                ptr = PowerSectorEp
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()

            ' The Log_Head row written later by InsertPowerEvent takes its user, station and
            ' serial number from these fields, so they must be set before the scan.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            Dim fromAdd As Long
            Dim toAdd As Long

            fromAdd = PowerSectorSp
            ' The range runs from the start sector through the last byte of the end sector, so
            ' both sectors are read as one continuous run of LG_POWER_SZ records.
            toAdd = PowerSectorEp + PowerSectorSz - 1

            For intLoop As Long = fromAdd To toAdd Step LG_POWER_SZ
                vLineBytes = getFlashDump(intFileNo, intLoop, LG_POWER_SZ)
                ' Blank records are skipped rather than ending the loop, so records after a gap
                ' are still read. The sequence number is big-endian: bytes 0x01, 0x2C give
                ' 1*256+44 = 300.
                If Not (vLineBytes(0) = &HFF& And vLineBytes(1) = &HFF&) Then
                    'Skip the empty (EOL) records
                    mSeqNumber = CUInt(vLineBytes(0)) * 256 + CUInt(vLineBytes(1))

                    SetPowerData(vLineBytes)
                End If
            Next
            ' With no decoded records nothing is written, so an empty dump adds no Log_Head
            ' header.
            If mDataCount > 0 Then
                InsertPowerEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)

            ' Any failure, including one inside InsertPowerEvent, rolls back the sub-transaction
            ' opened by Begin instead of committing it.
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            Dim closeFile() As Integer = {intFileNo}
            FileClose(closeFile)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one power record into the next GasDatas slot. Bytes 0-1 are the big-endian sequence
    ''' number, logDate reads the timestamp from offset 2, and byte 8 is the on/off flag. mDataCount
    ''' is then advanced so InsertPowerEvent sees the record.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            .GasNo = CUInt(vData(0)) * 256 + CUInt(vData(1))

            .Dates = logDate(vData, 2)
            ' Only a flag byte of exactly 1 gives True; 0 or any other value gives False.
            .Events = IIf(vData(8) = 1, True, False)

            mDataCount += 1
        End With

        Return True

    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a single-quoted SQL literal, e.g. it's
    ''' becomes it''s.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim mNo As Long
        Dim rtnNo As Long
        Dim SqlX As String
        Dim SqlZ As String
        Dim sHeadValue As Object

        Dim i As Long
        Dim j As Integer
        Dim SqlY As String
        Dim sValue As Object

        ' A negative result means no power-event header exists yet and a new one is built;
        ' otherwise rtnNo is the existing SeqNo, whose Last time is only refreshed.
        rtnNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If rtnNo < 0 Then
            '以下寫入主副檔 ------------------------🍎🍎🍎Begin🍎🍎🍎----------------------------
            SqlZ = "SELECT MAX(SEQNO)+1"
            SqlZ = SqlZ & " FROM Log_Head"
            ' The new key is MAX(SEQNO)+1; an empty Log_Head yields DBNull, so numbering starts at
            ' 1.
            sHeadValue = logOleDB.SelectSqlScalar(SqlZ)
            If sHeadValue Is DBNull.Value Then
                rtnNo = 1
            Else
                rtnNo = sHeadValue
            End If


            SqlX = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            '----Normal gas-------------
            SqlX = SqlX & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SqlX = SqlX & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SqlX = SqlX & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            SqlX = SqlX & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SqlX = SqlX & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SqlX = SqlX & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            SqlX = SqlX & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SqlX = SqlX & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SqlX = SqlX & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            SqlX = SqlX & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SqlX = SqlX & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SqlX = SqlX & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            SqlX = SqlX & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SqlX = SqlX & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SqlX = SqlX & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            SqlX = SqlX & ") Values ("
            SqlX = SqlX & rtnNo & ","
            SqlX = SqlX & "'Power Events',"
            SqlX = SqlX & "#" & Format(Now, LocaleDateFormat) & "#,"
            SqlX = SqlX & "#" & Format(Now, LocaleDateFormat) & "#,"
            SqlX = SqlX & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SqlX = SqlX & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SqlX = SqlX & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            SqlX = SqlX & CStr(7) & ","
            ' The Model column depends on m_Customize: 1 gives the customized model name, any
            ' other value gives GX-2012.
            If m_Customize.Read = 1 Then
                SqlX = SqlX & "'Gas Tracer',"
            Else
                SqlX = SqlX & "'GX-2012',"
            End If


            SqlX = SqlX & RomNumber.Read & ","
            ' Interval through vol_hi and FolderID are fixed placeholder values for a power-event
            ' header.
            SqlX = SqlX & "0," 'Interval
            SqlX = SqlX & "0," 'Sampling
            SqlX = SqlX & "'-----'," 'Folderid
            SqlX = SqlX & "0," 'dcount
            SqlX = SqlX & "0," 'lunchbreak
            SqlX = SqlX & "0," 'lel_lo 
            SqlX = SqlX & "0," 'lel_hi
            SqlX = SqlX & "0," 'ppm_lo 
            SqlX = SqlX & "0," 'ppm_hi 
            SqlX = SqlX & "0," 'vol_lo 
            SqlX = SqlX & "0," 'vol_hi 
            ' Each sensor adds 20 values in the same order as the GasN columns above. The column
            ' list names Gas1 to Gas5, so the value count matches only when SensorCount is 5.
            For j = 0 To Me.SensorCount - 1
                ' An empty name or unit is stored as a single space, never as an empty literal.
                SqlX = SqlX & "'" _
                    & IIf(Len(GasLists(j).Names) > 0, SqlText(GasLists(j).Names), " ") & "','" _
                    & GasLists(j).FullScale & "','" _
                    & GasLists(j).Digit & "'," _
                    & IIf(GasLists(j).Enabled = True, "True", "False") & ","
                SqlX = SqlX & GasLists(j).Points & ",'" _
                    & IIf(Len(GasLists(j).Units) > 0, SqlText(GasLists(j).Units), " ") & "',"
                SqlX = SqlX & "'" & GasLists(j).Max & "','" _
                    & GasLists(j).Avr & "','" _
                    & GasLists(j).Min & "',"
                SqlX = SqlX & "#" & Format(GasLists(j).MaxDate, LocaleDateFormat) & "#,#" _
                    & Format(GasLists(j).MinDate, LocaleDateFormat) & "#,'"
                SqlX = SqlX & GasLists(j).Warning & "','" _
                    & GasLists(j).Alarm & "','" _
                    & GasLists(j).Stel & "','" _
                    & GasLists(j).Twa & "'," _
                    & GasLists(j).Ratio & ","

                SqlX = SqlX & GasLists(j).IR_Hi_FullScale & "," _
                    & GasLists(j).IR_Hi_Chg & "," _
                    & GasLists(j).IR_Hi_Point & ",'" _
                    & SqlText(GasLists(j).IR_Hi_Unit) & "'"
                ' The last sensor closes the VALUES list with ");", and every earlier one ends
                ' with a comma.
                SqlX = SqlX & IIf(j = Me.SensorCount - 1, ");", ",")
            Next
        Else
            ' The power event head already exists
            SqlX = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & rtnNo
        End If
        '以上寫入主副檔-------------------------🍎🍎🍎END🍎🍎🍎--------------------------
        ' executing the sql statement
        logOleDB.ExecuteSql(SqlX)
        ' check whether each power event exists.
        ' if not then insert the record into the power event table.
        For i = 0 To mDataCount - 1
            ' Each buffered event is inserted only if no row with the same RelNo and timestamp
            ' exists, so reading the same dump again adds no duplicate events.
            SqlY = "SELECT count(*)"
            SqlY = SqlY & " FROM Power_Event"
            SqlY = SqlY & " Where RelNo=" & rtnNo
            SqlY = SqlY & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"
            sValue = logOleDB.SelectSqlScalar(SqlY)
            If sValue = 0 Then
                SqlY = "SELECT MAX(SEQNO)+1"
                SqlY = SqlY & " FROM Power_Event"

                ' Power_Event keys also come from MAX(SEQNO)+1, with 1 for an empty table, and are
                ' recomputed before every insert.
                sValue = logOleDB.SelectSqlScalar(SqlY)
                If sValue Is DBNull.Value Then
                    mNo = 1
                Else
                    mNo = sValue
                End If

                'Insert the record into Power_Event table
                SqlX = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                ' SeqNo primary key serial number, RelNo relation key with the Log_Head table.
                SqlX = SqlX & mNo & "," & rtnNo & ","
                SqlX = SqlX & CStr(GasDatas(i).GasNo) & "," '  The event sequence number.
                SqlX = SqlX & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                ' CStr of the Boolean writes True or False as the Power_Type value.
                SqlX = SqlX & CStr(GasDatas(i).Events) & ");" ' Power on / off

                ' executing the sql statement
                logOleDB.ExecuteSql(SqlX)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Scans the snapshot sector in LG_SNAP_REC_SZ steps and handles only records that start with
    ''' 0xEE 0xEE. Each record clears the header and snapshot buffers, is decoded and inserted on
    ''' its own, and then the scan goes on. Its result codes are the same as
    ''' PowerOnOffEventFileRead's.
    ''' </summary>
    Public Function SnapShotFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim intFileNo As Integer
        Try
            logOleDB.Begin()

            intFileNo = FreeFile() 'Found an open file handle

            FileOpen(intFileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            Dim fromAdd As Long
            Dim toAdd As Long
            Dim vLineBytes() As Byte

            fromAdd = SnapSectorSp
            toAdd = SnapSectorSp + SnapSectorSz - 1

            Dim actualRecSz As Long

            For intLoop As Long = fromAdd To toAdd Step LG_SNAP_REC_SZ
                Dim ptr As Integer
                vLineBytes = getFlashDump(intFileNo, intLoop, LG_SNAP_REC_SZ)
                If vLineBytes(0) = &HEE& And vLineBytes(1) = &HEE& Then
                    ' Bytes 2-3 hold a big-endian length: 0x00, 0x40 gives 64.
                    actualRecSz = CUInt(vLineBytes(2)) * 256 + CUInt(vLineBytes(3))
                    ClearHeaderBuffer()
                    ClearSnapBuffer()
                    ptr = 0
                    ' Decoding starts at offset 0 of the record. After SetHeader the offset is
                    ' advanced by two more bytes, and SetSnapData continues from there.
                    SetHeader(vLineBytes, ptr, logOleDB, 3)
                    ptr = ptr + 2

                    SetSnapData(vLineBytes, ptr, logOleDB)
                    ' LunchBreak 0 or 1 routes to InsertSnapShot and any higher value to
                    ' InsertLeakSnap, which matches the two layouts SetSnapData decodes.
                    If GasBase.LunchBreak < 2 Then
                        InsertSnapShot(logOleDB)
                    Else
                        InsertLeakSnap(logOleDB)
                    End If
                End If
            Next
            logOleDB.CommitSubTrans()
            Return 0


        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)

            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            Dim closeFile() As Integer = {intFileNo}
            FileClose(closeFile)
        End Try
    End Function
    ''' <summary>
    ''' Decodes the snapshot values starting at st and advances st ByRef past what it consumed. Any
    ''' exception, such as an index beyond the record, is caught and returned as False.
    ''' </summary>
    Public Function SetSnapData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try

            Dim i As Integer
            Dim j As Integer
            Dim IsVoc As Integer
            Dim outValue As Single ' this is only to change from integer to single

            If GasBase.LunchBreak = 0 Or GasBase.LunchBreak = 1 Then
                j = 0
                ' Five 3-byte groups at st, st+3 … st+12 fill sensors 0 to 4. Each group holds a
                ' big-endian raw value followed by an event byte.
                For i = st To st + 15 - 1 Step 3
                    IsVoc = isConcentration(vData(i), vData(i + 1))
                    If IsVoc = 0 Then
                        ' The raw value is scaled by the sensor's decimal points. For example,
                        ' 0x01, 0xF4 is 500, and with Points = 1 it becomes 50.0. A nonzero
                        ' isConcentration result is stored as it is instead of the scaled value.
                        outValue = ((CUInt(vData(i)) * 256 + CUInt(vData(i + 1))) / 10 ^ GasLists(j).Points)
                    Else
                        outValue = IsVoc
                    End If

                    GasDatasSnap(j).Values = outValue
                    GasDatasSnap(j).Events = vData(i + 2)
                    j = j + 1

                Next
                ' 15 bytes of sensor groups plus 2 trailing bytes.
                st = st + 17
            Else
                ' In this layout a single group is read and stored only into sensor index 3; the
                ' other sensors keep their cleared values.
                j = 3
                i = st
                IsVoc = isConcentration(vData(i), vData(i + 1))
                If IsVoc = 0 Then
                    outValue = ((CUInt(vData(i)) * 256 + CUInt(vData(i + 1))) / 10 ^ GasLists(j).Points)
                Else
                    outValue = IsVoc
                End If

                GasDatasSnap(j).Values = outValue
                GasDatasSnap(j).Events = vData(i + 2)
                st = st + 2 + 2 'One for Power and One for Sampling push switch
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
