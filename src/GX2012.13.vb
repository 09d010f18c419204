' Records a snapshot of the device's current readings in the log database. It first checks for a
' matching snapshot header and writes rows only when none is found: one Log_Head row describing
' the device and every sensor, then one SnapShot row that points back to it. Each row's key is the
' table's largest SeqNo plus one. SQL text is built by string concatenation, with single quotes
' doubled through Replace or EscapeQuotes. GasBase, GasLists, GasDatasSnap, SensorCount,
' m_Customize and RomNumber are only read here, so they must be filled before InsertSnapShot runs.
Partial Public Class GX2012
    Inherits BaseDevice

#Region " Variables Declaration "

#End Region


#Region "ISAP"
    ''' <summary>
    ''' Inserts the header before the snapshot because the snapshot's RelNo column is given the
    ''' header's LogID. When a duplicate header is found, nothing at all is written, including the
    ''' snapshot row.
    ''' </summary>
    Private Sub InsertSnapShot(ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim i As Integer
        Dim SnapID As Long
        Dim LogID As Long
        Dim HeadSql As String
        Dim ValueSql As String
        ' A negative result from CheckDuplicate for the snapshot header type is the only case that
        ' goes on to insert rows.
        LogID = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSnapShot)

        If LogID < 0 Then
            '新增Log_HEAD
            HeadSql = "SELECT MAX(SEQNO)+1"
            HeadSql = HeadSql & " FROM Log_Head"
            Dim result As Object = logOleDB.SelectSqlScalar(HeadSql)
            ' On an empty table MAX(SEQNO)+1 is NULL and comes back as DBNull, so numbering starts
            ' at 1; if the largest SeqNo is 41, the new header gets 42.
            If TypeOf (result) Is DBNull Then LogID = 1 Else LogID = CType(result, Long)

            ' Each of the five gas blocks names 20 columns, and the loop below adds exactly 20
            ' values per sensor in the same order, so the column and value counts agree only when
            ' SensorCount is five.
            HeadSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            HeadSql = HeadSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            HeadSql = HeadSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            HeadSql = HeadSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            HeadSql = HeadSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            HeadSql = HeadSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            HeadSql = HeadSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            HeadSql = HeadSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            HeadSql = HeadSql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            HeadSql = HeadSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            HeadSql = HeadSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            HeadSql = HeadSql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            HeadSql = HeadSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            HeadSql = HeadSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            HeadSql = HeadSql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            HeadSql = HeadSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            HeadSql = HeadSql & ") Values ("

            HeadSql = HeadSql & LogID & ","
            ' An empty name is stored as a single space, not an empty string; the same rule
            ' applies to FolderID and to each sensor's name and units.
            HeadSql = HeadSql & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are written as #-delimited date literals in LocaleDateFormat, so this format
            ' must match what the database accepts for date text.
            HeadSql = HeadSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            HeadSql = HeadSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            HeadSql = HeadSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            HeadSql = HeadSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            HeadSql = HeadSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            HeadSql = HeadSql & 11 & ","
            'Types Model
            If m_Customize.Read = 1 Then
                HeadSql = HeadSql & "'Gas Tracer',"
            Else
                HeadSql = HeadSql & "'GX-2012',"
            End If
            HeadSql = HeadSql & Me.RomNumber.Read & ","

            HeadSql = HeadSql & GasBase.Interval & ","
            HeadSql = HeadSql & GasBase.Sampling & ","
            HeadSql = HeadSql & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            HeadSql = HeadSql & GasBase.Dcount & ","
            HeadSql = HeadSql & GasBase.LunchBreak & ","
            HeadSql = HeadSql & GasBase.LEL_lo & ","
            HeadSql = HeadSql & GasBase.LEL_hi & ","
            HeadSql = HeadSql & GasBase.ppm_lo & ","
            HeadSql = HeadSql & GasBase.ppm_hi & ","
            HeadSql = HeadSql & GasBase.vol_lo & ","
            HeadSql = HeadSql & GasBase.vol_hi & ","

            For i = 0 To SensorCount - 1
                ' Enabled becomes an unquoted True or False literal, while FullScale and Digit are
                ' stored as quoted text with their quotes doubled.
                HeadSql = HeadSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & EscapeQuotes(GasLists(i).FullScale) & "','" & EscapeQuotes(GasLists(i).Digit) & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                HeadSql = HeadSql & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                HeadSql = HeadSql & "'" & EscapeQuotes(GasLists(i).Max) & "','" & EscapeQuotes(GasLists(i).Avr) & "','" & EscapeQuotes(GasLists(i).Min) & "',"
                HeadSql = HeadSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                HeadSql = HeadSql & EscapeQuotes(GasLists(i).Warning) & "','" & EscapeQuotes(GasLists(i).Alarm) & "','" & EscapeQuotes(GasLists(i).Stel) & "','" & EscapeQuotes(GasLists(i).Twa) & "'," & GasLists(i).Ratio & ","

                ' The four IR_Hi fields close each sensor's block; only the unit is quoted, and
                ' the other three are written as bare numbers.
                HeadSql = HeadSql & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                ' The last sensor closes the VALUES list with ");" instead of a comma, so
                ' SensorCount - 1 must be the final index used.
                HeadSql = HeadSql & IIf(i = (SensorCount - 1), ");", ",")
            Next
            logOleDB.ExecuteSql(HeadSql)

            '新增snapshot
            '取得最大值+1
            HeadSql = "SELECT MAX(SEQNO)+1"
            HeadSql = HeadSql & " FROM SnapShot"
            ' The SnapShot key follows the same MAX+1 scheme as the header, starting at 1 when the
            ' table is empty.
            result = logOleDB.SelectSqlScalar(HeadSql)

            If TypeOf (result) Is DBNull Then SnapID = 1 Else SnapID = CType(result, Long)

            ValueSql = "Insert Into SnapShot (SeqNo,"
            ValueSql = ValueSql & "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates ,"
            ValueSql = ValueSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
            ValueSql = ValueSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
            ValueSql = ValueSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
            ValueSql = ValueSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
            ValueSql = ValueSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts) values ("

            ValueSql = ValueSql & SnapID & ","
            ' RelNo holds the header key just inserted, which ties this snapshot to its Log_Head
            ' row.
            ValueSql = ValueSql & LogID & ","
            ValueSql = ValueSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            ValueSql = ValueSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ValueSql = ValueSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"

            ' WriteDates records the moment of writing, taken from the local clock, while Dates
            ' repeats the device's own date from GasBase.
            ValueSql = ValueSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            ValueSql = ValueSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"



            ' Each sensor adds eight values: name, full scale, digit, points, units, enabled flag,
            ' then the reading and its status from GasDatasSnap.
            For i = 0 To SensorCount - 1
                ValueSql = ValueSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                ValueSql = ValueSql & "'" & EscapeQuotes(GasLists(i).FullScale) & "',"
                ValueSql = ValueSql & "'" & EscapeQuotes(GasLists(i).Digit) & "',"
                ValueSql = ValueSql & GasLists(i).Points & ",'"
                ValueSql = ValueSql & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                ValueSql = ValueSql & IIf(GasLists(i).Enabled, "True", "False") & ","
                ValueSql = ValueSql & "'" & EscapeQuotes(GasDatasSnap(i).Values) & "',"
                ' Events is written unquoted as the status column, and the last sensor ends the
                ' statement with ");".
                ValueSql = ValueSql & GasDatasSnap(i).Events & IIf(i = (SensorCount - 1), ");", ",")
            Next
            logOleDB.ExecuteSql(ValueSql)

        End If


    End Sub

    ''' <summary>
    ''' Turns any value into text with CStr and doubles each single quote, so a'b becomes a''b and
    ''' stays inside a quoted SQL literal.
    ''' </summary>
    Private Shared Function EscapeQuotes(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function



#End Region


End Class
