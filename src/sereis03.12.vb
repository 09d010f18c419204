' Writes one-time snapshot records into an OleDb log database: a summary row in Log_Head plus a
' linked detail row in SnapShot or in LEAK. Both insert methods read the shared GasBase, GasLists,
' GasDatasSnap and SensorCount members of the class and first ask CheckDuplicate whether a
' matching header already exists; if one does, nothing is written. Each new row gets its key as
' the current table maximum plus one. The detail row's RelNo carries that same header key, which
' ties it to its Log_Head row. MakeCalErrHeader resets the GasBase header fields and the date
' buffer that these writers draw on.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DockingE2.General
Imports DockingE2.Identifier
Imports DockingE2.mdlCalibrationStation
Imports DockingE2.clsReadWriteString
Imports DockingE2.FileUtility
Imports DockingE2.property_EQP

Partial Public Class sereis03
    Inherits BaseDevice
#Region "New Defines"

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a '...' SQL literal. For example,
    ''' O'Brien becomes O''Brien, which the database reads back as the original text.
    ''' </summary>
    Private Shared Function EscapeQuotes(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function


    'write Snap_shot
    Private Sub InsertSnapShot(ByVal logOleDB As OleDbCon)
        ' Builds a Log_Head header row and a SnapShot detail row by string concatenation and sends
        ' each one through ExecuteSql.
        Dim i As Integer
        Dim LogNo As Long
        Dim SeqNo As Long
        Dim strSQL As String
        Dim CollectionID As Object

        ' A negative result means no header of this snapshot type exists yet. Any value of zero or
        ' more skips both inserts, so calling this again for the same data adds no rows.
        LogNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSnapShot) ' same logno >> ?
        If LogNo < 0 Then
            ' The next key is the current maximum plus one. If the largest SEQNO is 41, the new
            ' header gets 42. On an empty table MAX returns NULL, which arrives as DBNull and is
            ' handled just below.
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM Log_Head"

            CollectionID = logOleDB.SelectSqlScalar(strSQL)
            If CollectionID Is System.DBNull.Value Then
                LogNo = 1
            Else
                LogNo = CLng(CollectionID)
            End If

            ' The column list holds one block of twenty Gas1 columns. The loop below appends
            ' twenty values per sensor in the same order: name, full scale, digit, enable, points,
            ' unit, max/avg/min, two dates, warning, alarm, STEL, TWA, ratio and four IR
            ' high-range fields.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            strSQL = strSQL & ") Values ("
            strSQL = strSQL & LogNo & ","
            ' An empty name is written as a single space, so this column never gets a zero-length
            ' string.
            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasBase.Names) > 0, GasBase.Names, " ")) & "',"
            ' Dates are wrapped in # delimiters, the date literal syntax of Access/Jet SQL, and
            ' are formatted with LocaleDateFormat.
            strSQL = strSQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSQL = strSQL & "'" & EscapeQuotes(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            ' Header type code for the snapshot path; InsertLeakSnap writes 13 in this position
            ' instead.
            strSQL = strSQL & 11 & ","
            strSQL = strSQL & "'" & EscapeQuotes(Model) & "',"
            strSQL = strSQL & RomNumber.Read & ","
            strSQL = strSQL & GasBase.Interval & ","
            strSQL = strSQL & GasBase.Sampling & ","
            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasBase.FolderID) > 0, GasBase.FolderID, " ")) & "',"
            strSQL = strSQL & GasBase.Dcount & ","

            strSQL = strSQL & GasBase.LunchBreak & ","
            strSQL = strSQL & GasBase.LEL_lo & ","
            strSQL = strSQL & GasBase.LEL_hi & ","
            strSQL = strSQL & GasBase.ppm_lo & ","
            strSQL = strSQL & GasBase.ppm_hi & ","
            strSQL = strSQL & GasBase.vol_lo & ","
            strSQL = strSQL & GasBase.vol_hi & ","

            ' FullScale, Digit, Max, Avr, Min, Warning, Alarm, Stel and Twa are quoted here as
            ' text. In the SnapShot insert below, FullScale and Digit are written unquoted.
            For i = 0 To SensorCount - 1
                strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "',"
                strSQL = strSQL & "'" & GasLists(i).FullScale & "',"
                strSQL = strSQL & "'" & GasLists(i).Digit & "',"
                strSQL = strSQL & IIf(GasLists(i).Enabled, "True", "False") & ","

                strSQL = strSQL & GasLists(i).Points & ",'"
                strSQL = strSQL & EscapeQuotes(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "',"
                strSQL = strSQL & "'" & GasLists(i).Max & "','"
                strSQL = strSQL & GasLists(i).Avr & "','"
                strSQL = strSQL & GasLists(i).Min & "',"
                strSQL = strSQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#," & "'"
                strSQL = strSQL & GasLists(i).Warning & "','"
                strSQL = strSQL & GasLists(i).Alarm & "','"
                strSQL = strSQL & GasLists(i).Stel & "','"
                strSQL = strSQL & GasLists(i).Twa & "',"
                strSQL = strSQL & GasLists(i).Ratio & ","

                strSQL = strSQL & GasLists(i).IR_Hi_FullScale & ","
                strSQL = strSQL & GasLists(i).IR_Hi_Chg & ","
                strSQL = strSQL & GasLists(i).IR_Hi_Point & ",'"
                strSQL = strSQL & EscapeQuotes(GasLists(i).IR_Hi_Unit) & "'"
                ' Only the last sensor closes the VALUES list with ");". Every earlier sensor
                ' appends a comma so the next sensor's values can follow.
                strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(strSQL)

            ' The SnapShot key is computed separately from the Log_Head key. The two sequences are
            ' independent, and each starts at 1 on an empty table.
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM SnapShot"

            CollectionID = logOleDB.SelectSqlScalar(strSQL)
            If CollectionID Is System.DBNull.Value Then
                SeqNo = 1
            Else
                SeqNo = CLng(CollectionID)
            End If

            ' The columns name five sensor blocks of eight fields each: name, full scale, digit,
            ' points, unit, enable, value and event status. The loop appends these per sensor in
            ' exactly that order.
            strSQL = "Insert Into SnapShot (SeqNo,"
            strSQL = strSQL & "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates ,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
            strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
            strSQL = strSQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
            strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
            strSQL = strSQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts) values ("

            ' RelNo receives LogNo, the key just used for the header, which links this snapshot to
            ' its Log_Head row.
            strSQL = strSQL & SeqNo & "," & LogNo & ","

            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ' The serial number is passed here with a 16 limit, while the header insert passes 20
            ' to ChkNulls.
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"


            ' WriteDates records the time of writing (Now), while Dates keeps the measurement time
            ' taken from GasBase.
            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"

            ' Value and event status come from GasDatasSnap. The descriptive fields come from
            ' GasLists at the same index, so the two arrays must line up by sensor.
            For i = 0 To SensorCount - 1
                strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "',"
                strSQL = strSQL & GasLists(i).FullScale & ","
                strSQL = strSQL & GasLists(i).Digit & ","
                strSQL = strSQL & GasLists(i).Points & ",'"
                strSQL = strSQL & EscapeQuotes(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "',"
                strSQL = strSQL & IIf(GasLists(i).Enabled, "True", "False")
                strSQL = strSQL & "," & GasDatasSnap(i).Values & ","
                strSQL = strSQL & GasDatasSnap(i).Events & IIf(i = SensorCount - 1, ");", ",")
            Next i

            logOleDB.ExecuteSql(strSQL)

        End If

    End Sub
    ''' <summary>
    ''' Builds the same Log_Head header as InsertSnapShot but with type code 13. It then writes a
    ''' single LEAK detail row that holds only the fourth sensor's data in the Gas4 columns, plus
    ''' the folder and a mode label.
    ''' </summary>
    Private Sub InsertLeakSnap(ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim LogNo As Long
        Dim SeqNo As Long
        Dim strSQL As String
        Dim CollectionID As Object

        ' LEAK
        LogNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadLeakSnapShot) ' same logno >> ?
        ' Same duplicate guard as the snapshot path, checked against the leak-snapshot header
        ' type.
        If LogNo < 0 Then
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM Log_Head"

            CollectionID = logOleDB.SelectSqlScalar(strSQL)
            If CollectionID Is System.DBNull.Value Then
                LogNo = 1
            Else
                LogNo = CLng(CollectionID)
            End If

            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            strSQL = strSQL & ") Values ("
            strSQL = strSQL & LogNo & ","
            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasBase.Names) > 0, GasBase.Names, " ")) & "',"
            strSQL = strSQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSQL = strSQL & "'" & EscapeQuotes(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            strSQL = strSQL & 13 & ","
            strSQL = strSQL & "'" & EscapeQuotes(Model) & "',"
            strSQL = strSQL & RomNumber.Read & ","
            strSQL = strSQL & GasBase.Interval & ","
            strSQL = strSQL & GasBase.Sampling & ","
            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasBase.FolderID) > 0, GasBase.FolderID, " ")) & "',"
            strSQL = strSQL & GasBase.Dcount & ","

            strSQL = strSQL & GasBase.LunchBreak & ","
            strSQL = strSQL & GasBase.LEL_lo & ","
            strSQL = strSQL & GasBase.LEL_hi & ","
            strSQL = strSQL & GasBase.ppm_lo & ","
            strSQL = strSQL & GasBase.ppm_hi & ","
            strSQL = strSQL & GasBase.vol_lo & ","
            strSQL = strSQL & GasBase.vol_hi & ","

            For i = 0 To SensorCount - 1
                strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "',"
                strSQL = strSQL & "'" & GasLists(i).FullScale & "',"
                strSQL = strSQL & "'" & GasLists(i).Digit & "',"
                strSQL = strSQL & IIf(GasLists(i).Enabled, "True", "False") & ","

                strSQL = strSQL & GasLists(i).Points & ",'"
                strSQL = strSQL & EscapeQuotes(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "',"
                strSQL = strSQL & "'" & GasLists(i).Max & "','"
                strSQL = strSQL & GasLists(i).Avr & "','"
                strSQL = strSQL & GasLists(i).Min & "',"
                strSQL = strSQL & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#," & "'"
                strSQL = strSQL & GasLists(i).Warning & "','"
                strSQL = strSQL & GasLists(i).Alarm & "','"
                strSQL = strSQL & GasLists(i).Stel & "','"
                strSQL = strSQL & GasLists(i).Twa & "',"
                strSQL = strSQL & GasLists(i).Ratio & ","

                strSQL = strSQL & GasLists(i).IR_Hi_FullScale & ","
                strSQL = strSQL & GasLists(i).IR_Hi_Chg & ","
                strSQL = strSQL & GasLists(i).IR_Hi_Point & ",'"
                strSQL = strSQL & EscapeQuotes(GasLists(i).IR_Hi_Unit) & "'"
                strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(strSQL)

            ' The LEAK table keeps its own SEQNO sequence, computed the same way: maximum plus
            ' one, or 1 when the table is empty.
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM LEAK"

            CollectionID = logOleDB.SelectSqlScalar(strSQL)
            If CollectionID Is System.DBNull.Value Then
                SeqNo = 1
            Else
                SeqNo = CLng(CollectionID)
            End If

            strSQL = "Insert Into LEAK (SeqNo,"
            ' Unlike SnapShot, LEAK also stores FolderID and Mode, and it has just one sensor
            ' block.
            strSQL = strSQL & "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates, FolderID, Mode ,"
            strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts) values ("

            strSQL = strSQL & SeqNo & "," & LogNo & ","

            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"


            strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"

            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasBase.FolderID) > 0, GasBase.FolderID, " ")) & "',"
            ' The mode is 'PEAK' only when LunchBreak equals 2. Any other value, including the 0
            ' set by MakeCalErrHeader, is stored as 'BASE'.
            strSQL = strSQL & IIf(GasBase.LunchBreak = 2, "'PEAK'", "'BASE'") & ","

            ' The index is fixed at 3, the fourth entry, to match the Gas4 columns. GasLists and
            ' GasDatasSnap must therefore hold at least four entries, whatever SensorCount is.
            i = 3
            strSQL = strSQL & "'" & EscapeQuotes(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "',"
            strSQL = strSQL & GasLists(i).FullScale & ","
            strSQL = strSQL & GasLists(i).Digit & ","
            strSQL = strSQL & GasLists(i).Points & ",'"
            strSQL = strSQL & EscapeQuotes(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "',"
            strSQL = strSQL & IIf(GasLists(i).Enabled, "True", "False") & ","
            strSQL = strSQL & GasDatasSnap(i).Values & ","
            ' The statement is closed here directly, because only one sensor block is written.
            strSQL = strSQL & GasDatasSnap(i).Events & ");"

            logOleDB.ExecuteSql(strSQL)
        End If
    End Sub
    ''' <summary>
    ''' Prepares GasBase as a fresh header: the key is reset to 0, the user, station and serial are
    ''' copied from the device, and the interval is read from IntervalTrendCycle. LunchBreak is
    ''' cleared to 0, so a later LEAK write from this state would label its mode 'BASE'.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0

        ' Restarts the date buffer with exactly one entry, the given date, and sets the count to
        ' match.
        mDates(0) = dates
        mCount = 1
    End Sub
#End Region
End Class
