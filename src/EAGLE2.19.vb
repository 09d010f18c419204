' Writes a device's calibration results into the OLE DB log database by building SQL text and
' running it through the passed connection wrapper. InsertCalHist first finds or creates a
' Log_Head header row. It then adds one cHistory row per stored record, and each row points back
' to that header through RelNo. InsertLastCalHist replaces the cLatestHist row for the device's
' serial, user and station with values taken from the device's Read properties. Both methods
' number new rows as MAX(SEQNO)+1 of the target table and fall back to 1 when the table is empty.
Imports System.IO.Ports

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' The header is handled first because its number becomes RelNo on every history row. cradle
    ''' and calDatePc only affect the cHistory rows, never the header.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As DockingE2.General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim idx As Integer
        Dim relNo As Long, seqNo As Long
        Dim strSQL As String, oValue As Object
        Dim strSQL2 As String
        Dim i As Integer

        '-----------------------------------------------------------------
        '-- Head
        '-----------------------------------------------------------------
        If GasBase.Sampling = 0 Then
            ' A Sampling of zero looks for an existing history header; any other value looks for a
            ' bump-test header.
            relNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
        Else
            relNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        End If

        ' A negative relNo means CheckDuplicate found no matching header, so a new one is written.
        ' Otherwise the returned number is reused as RelNo below and no header is inserted.
        If relNo < 0 Then
            strSQL2 = "SELECT MAX(SEQNO)+1"
            strSQL2 += " FROM Log_Head"
            oValue = logOleDB.SelectSqlScalar(strSQL2)
            ' MAX over an empty table yields NULL, which comes back as DBNull, so numbering starts
            ' at 1. If the highest SeqNo is 41, the scalar is already 42.
            If oValue Is DBNull.Value Then
                relNo = 1
            Else
                relNo = CLng(oValue)
            End If

            ' Values are appended by position, so these 21 fixed columns and 20 columns per gas
            ' must stay in the same order as the appends below. A new column needs a value at the
            ' matching spot.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            strSQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSQL += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            strSQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strSQL += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strSQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            strSQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strSQL += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strSQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            strSQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strSQL += "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strSQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
            strSQL += "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            strSQL += "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            strSQL += "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
            strSQL += ") Values ("
            ' The new header's SeqNo is the same number the data rows below store as RelNo.
            strSQL += relNo & ","
            strSQL += "'Calibration Histories',"
            strSQL += "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strSQL += "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strSQL += "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL += "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ' Doubling single quotes keeps an apostrophe in the serial from ending the SQL string
            ' literal.
            strSQL += "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' Types is always written as 3 and FolderID as '-----' for these headers.
            strSQL += 3 & ","
            strSQL += "'" & Replace(Model, "'", "''") & "',"
            strSQL += RomNumber.Read & ","
            strSQL += GasBase.Interval & ","
            strSQL += GasBase.Sampling & ","
            strSQL += "'-----',"
            strSQL += GasBase.Dcount & ","
            strSQL += GasBase.LunchBreak & ","
            strSQL += GasBase.LEL_lo & ","
            strSQL += GasBase.LEL_hi & ","
            strSQL += GasBase.ppm_lo & ","
            strSQL += GasBase.ppm_hi & ","
            strSQL += GasBase.vol_lo & ","
            strSQL += GasBase.vol_hi & ","

            'Gas 1 to Gas 6
            For idx = 0 To 5
                ' An empty gas name or unit is written as a single space here, while the cHistory
                ' rows below write it as-is.
                strSQL &= "'" & IIf(Len(GasLists(idx).Names) > 0, Replace(GasLists(idx).Names, "'", "''"), " ") & "',"
                strSQL &= GasLists(idx).FullScale & ","
                strSQL &= GasLists(idx).Digit & ","
                ' Enabled becomes the SQL words True or False.
                strSQL &= IIf(GasLists(idx).Enabled, "True", "False") & ","
                strSQL &= GasLists(idx).Points & ",'" & IIf(Len(GasLists(idx).Units) > 0, Replace(GasLists(idx).Units, "'", "''"), " ") & "',"
                strSQL &= GasLists(idx).Max & "," & GasLists(idx).Avr & "," & GasLists(idx).Min & ","
                ' Dates are formatted with LocaleDateFormat and wrapped in # delimiters, the date
                ' literal form this SQL uses throughout.
                strSQL &= "#" & Format(GasLists(idx).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(idx).MinDate, LocaleDateFormat) & "#,"
                strSQL &= GasLists(idx).Warning & "," & GasLists(idx).Alarm & "," & GasLists(idx).Stel & "," & GasLists(idx).Twa & "," & GasLists(idx).Ratio & ","

                strSQL &= CStr(GasLists(idx).IR_Hi_FullScale) & ","
                strSQL &= CStr(GasLists(idx).IR_Hi_Chg) & ","
                strSQL &= CStr(GasLists(idx).IR_Hi_Point) & ",'"
                strSQL &= Replace(GasLists(idx).IR_Hi_Unit, "'", "''") & "'"
                ' Each gas block ends with a comma except the sixth, which closes the Values list.
                ' Index 2 appends "," and index 5 appends ");".
                strSQL &= IIf(idx = 5, ");", ",")
            Next idx

            logOleDB.ExecuteSql(strSQL)
        End If

        '-----------------------------------------------------------------
        '-- Data
        '-----------------------------------------------------------------
        For i = 0 To mCount - 1
            '-- need to check duplicate for time data.
            strSQL2 = "SELECT count(*)"
            strSQL2 += " FROM cHistory"
            ' A record is skipped when this header already has a cHistory row with the same Dates.
            ' Re-running against a reused relNo therefore adds only timestamps not yet stored.
            strSQL2 &= " Where RelNo=" & relNo
            strSQL2 &= " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
            oValue = logOleDB.SelectSqlScalar(strSQL2)
            If oValue = 0 Then
                ' The next SeqNo is looked up again on every record because the previous
                ' iteration's insert raised the maximum.
                strSQL2 = "SELECT MAX(SEQNO)+1"
                strSQL2 += " FROM cHistory"
                oValue = logOleDB.SelectSqlScalar(strSQL2)
                If oValue Is DBNull.Value Then
                    seqNo = 1
                Else
                    seqNo = CLng(oValue)
                End If

                ' Six columns follow SerialNo (WriteDates, Dates, LunchBreak, cradle, cal_Date_Pc,
                ' process_err), then 13 per gas. The branches below must always supply those six
                ' values.
                strSQL = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                strSQL += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                strSQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                strSQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                strSQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                strSQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                strSQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                strSQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                strSQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                strSQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,"
                strSQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
                strSQL += "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6Before,Gas6After,"
                strSQL += "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
                strSQL += ") Values ("
                strSQL += seqNo & ","
                strSQL += relNo & ",'"
                strSQL += g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                strSQL += g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                strSQL += Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
                ' The fixed 1899 date literal acts as a no-date marker here. The cradle, calDatePc
                ' and err values are written only when a real date is passed and the record is at
                ' or after it. A record stamped one minute before calDatePc gets an empty cradle,
                ' the marker date and process_err 0, just as when no date is given.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        ' WriteDates is the time of this insert (Now), while Dates is the record's
                        ' own timestamp.
                        strSQL += "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & calDatePc & "#," & err & ","
                    Else
                        strSQL += "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#" & #12/31/1899# & "#, 0,"
                    End If
                Else
                    strSQL += "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(i), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#" & #12/31/1899# & "#, 0,"
                End If

                'Gas 1 to Gas 6
                For idx = 0 To 5
                    ' Per gas the order is name, full scale, digit, points, unit, ratio, enabled,
                    ' before, after, then the four IR values.
                    strSQL &= "'" & Replace(GasLists(idx).Names, "'", "''") & "',"
                    strSQL &= GasLists(idx).FullScale & "," & GasLists(idx).Digit & "," & GasLists(idx).Points & ",'" & Replace(GasLists(idx).Units, "'", "''") & "',"
                    strSQL &= GasLists(idx).Ratio & ","
                    ' Concatenating the Boolean directly yields the text True or False.
                    strSQL &= GasLists(idx).Enabled & ","
                    ' GasDataHist is indexed by gas first and record second, so index i picks this
                    ' record's before and after readings.
                    strSQL &= GasDataHist(idx, i).Before & "," & GasDataHist(idx, i).After & ","

                    'IR
                    strSQL &= CStr(GasLists(idx).IR_Hi_FullScale) & ","
                    strSQL &= CStr(GasLists(idx).IR_Hi_Chg) & ","
                    strSQL &= CStr(GasLists(idx).IR_Hi_Point) & ",'"
                    strSQL &= Replace(GasLists(idx).IR_Hi_Unit, "'", "''") & "'"
                    strSQL &= IIf(idx = 5, ");", ",")
                Next idx

                logOleDB.ExecuteSql(strSQL)
            End If

        Next i
    End Sub

    ''' <summary>
    ''' Builds the snapshot from the device's Read properties and from SerialNo, User and Station,
    ''' not from GasBase or the stored history arrays.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim idx As Integer
        Dim seqNo As Long
        Dim strSQL As String, oValue As Object

        ' The delete uses the same serial, user and station expressions as the insert below. After
        ' a run, that combination therefore holds only the row just written.
        strSQL = "Delete From cLatestHist Where "
        strSQL &= " SerialNo='" & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "'"
        strSQL &= " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        strSQL &= " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(strSQL)


        strSQL = "SELECT MAX(SEQNO)+1"
        strSQL += " FROM cLatestHist"

        oValue = logOleDB.SelectSqlScalar(strSQL)
        ' Numbering works as in InsertCalHist: an empty table gives DBNull and the row gets SeqNo
        ' 1.
        If oValue Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(oValue)

        ' The fixed columns run SeqNo, UserID, SerialNo, StationID, unlike cHistory's order. Each
        ' of the seven gases then has 15 columns, matched by position in the loop.
        strSQL = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        strSQL &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        strSQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        strSQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,"
        strSQL &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        strSQL &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After,"
        strSQL &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        strSQL &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4AutoCal,Gas4CalDate,Gas4Before,Gas4After,"
        strSQL &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        strSQL &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5AutoCal,Gas5CalDate,Gas5Before,Gas5After,"
        strSQL &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
        strSQL &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6AutoCal,Gas6CalDate,Gas6Before,Gas6After,"
        strSQL &= "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit,"
        strSQL &= "Gas7Name,Gas7Full,Gas7Desit,Gas7Point,Gas7Unit,Gas7Ratio,Gas7Enable,Gas7AutoCal,Gas7CalDate,Gas7Before,Gas7After,"
        strSQL &= "Gas7_IRHiFs, Gas7_IRHiChg, Gas7_IRHiPnt, Gas7_IRHiUnit"
        strSQL &= ") Values ("
        strSQL &= seqNo & ",'"
        strSQL &= g_ClsOther.ChkNullsQuotes(User, 16) & "','"
        strSQL &= Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "','"
        strSQL &= g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        strSQL &= "#" & Format(Now(), LocaleDateFormat) & "#,"
        ' CalLimit is filled from CalibrationPeriodCheckMethod.Read.
        strSQL &= CalibrationPeriodCheckMethod.Read & ","

        ' This snapshot covers seven channels, indexes 0 to 6, while InsertCalHist writes six.
        For idx = 0 To 6 'IR
            strSQL &= "'" & Replace(Name.Read.Data(idx), "'", "''") & "',"
            strSQL &= FullScale.Read.Data(idx) & ","
            strSQL &= Digit.Read.Data(idx) & ","
            strSQL &= Point.Read.Point(idx) & ",'"
            strSQL &= Replace(Unit.Read.Data(idx), "'", "''") & "',"

            ' Only channel 0 reads a ratio; every other channel stores -101 in its Ratio column.
            If idx = 0 Then 'only ir gas 1
                strSQL &= Ratio.Read.Data(idx) & ","
            Else
                strSQL &= -101 & ","
            End If

            ' A channel counts as enabled when its GasCombination sensor value is above zero. A
            ' value of 0 stores False.
            strSQL &= IIf(GasCombination.Read.Sensor(idx) > 0, "True", "False") & ","
            strSQL &= AutoCALDensity.Read.SensorValue(idx) & ","


            ' Each channel gets its own calibration date, before value and after value from
            ' LastCalibration.
            strSQL &= "#" & Format(LastCalibration.Read.CalDate(idx), LocaleDateFormat) & "#,"
            strSQL &= LastCalibration.Read.Before(idx) & ","
            strSQL &= LastCalibration.Read.After(idx) & ","

            ' IR high-range data exists only for channels 4 to 6, which map to IRAutoRange indexes
            ' 0 to 2. Channel 5 reads index 1. Lower channels store -101 in all four columns, with
            ' the unit column holding the text '-101'.
            If idx >= 4 Then
                strSQL &= IRAutoRange.Read.IR_HiFullScale(idx - 4) & ","
                strSQL &= IRAutoRange.Read.changeDenst(idx - 4) & ","
                strSQL &= IRAutoRange.Read.IR_HiPoint(idx - 4) & ",'"
                strSQL &= Replace(IRAutoRange.Read.IR_HiUnit(idx - 4), "'", "''") & "'"
            Else
                strSQL &= -101 & ","
                strSQL &= -101 & ","
                strSQL &= -101 & ",'"
                strSQL &= -101 & "'"
            End If

            ' The seventh channel, index 6, closes the Values list; the others end with a comma.
            strSQL &= IIf(idx = 6, ");", ",")
        Next idx

        logOleDB.ExecuteSql(strSQL)

    End Sub


End Class
