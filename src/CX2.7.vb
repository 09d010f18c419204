Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

#Region "Structures"
#End Region

    '2009-05-18 Add col.(BumpJudge)'
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer
        Dim j As Integer
        Dim seq As Long
        Dim RelNo As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        Dim AddString As String
        Dim strSql As String
        Dim Result As Object
        Dim strField As String

        If RelNo < 0 Then
            strSql = "SELECT MAX(SEQNO)+1"
            strSql += " FROM Log_Head"
            Result = logOleDB.SelectSqlScalar(strSql)
            If Result Is DBNull.Value Then RelNo = 1 Else RelNo = Result
            '입력
            AddString = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            AddString += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            AddString += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            AddString += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            AddString += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio"
            AddString += ") Values ("
            AddString = AddString & RelNo & ","
            AddString += "'Bump Test',"
            AddString = AddString & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#" & ","
            AddString = AddString & "#" & Format(GasBase.Last, LocaleDateFormat) & "#" & ","
            AddString = AddString & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            AddString = AddString & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            AddString = AddString & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            AddString = AddString & 10 & ","
            AddString = AddString & "'" & Replace(Model, "'", "''") & "',"
            AddString = AddString & RomNumber.Read & ","
            AddString = AddString & GasBase.Interval & ","
            AddString = AddString & GasBase.Sampling & ","
            AddString = AddString & "'-----',"
            AddString = AddString & GasBase.Dcount & ","
            AddString = AddString & GasBase.LunchBreak & ","
            AddString = AddString & GasBase.LEL_lo & ","
            AddString = AddString & GasBase.LEL_hi & ","
            AddString = AddString & GasBase.ppm_lo & ","
            AddString = AddString & GasBase.ppm_hi & ","
            AddString = AddString & GasBase.vol_lo & ","
            AddString = AddString & GasBase.vol_hi & ","
            For i = 0 To SensorCount - 1
                AddString = AddString & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                AddString = AddString & GasLists(i).FullScale & "','"
                AddString = AddString & GasLists(i).Digit & "',"
                AddString = AddString & IIf(GasLists(i).Enabled, "True", "False") & ","
                AddString = AddString & GasLists(i).Points & ",'"
                AddString = AddString & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                AddString = AddString & GasLists(i).Max & "','"
                AddString = AddString & GasLists(i).Avr & "','"
                AddString = AddString & GasLists(i).Min & "',"
                AddString = AddString & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#"
                AddString = AddString & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                AddString = AddString & GasLists(i).Warning & "','"
                AddString = AddString & GasLists(i).Alarm & "','"
                AddString = AddString & GasLists(i).Stel & "','"
                AddString = AddString & GasLists(i).Twa & "',"
                AddString = AddString & GasLists(i).Ratio
                AddString = AddString & IIf(i = SensorCount - 1, ");", ",")
            Next i

            logOleDB.ExecuteSql(AddString)

        End If


        For i = 0 To mCount - 1

            strField = "SELECT count(*)"
            strField += " FROM bump"
            strField += " Where RelNo=" & RelNo
            strField += " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
            Result = logOleDB.SelectSqlScalar(strField)

            If Result = 0 Then
                'SEQNO
                strSql = "SELECT MAX(SEQNO)+1"
                strSql += " FROM bump"
                Result = logOleDB.SelectSqlScalar(strSql)
                If Result Is DBNull.Value Then seq = 1 Else seq = Result


                '입력
                AddString = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                AddString += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                AddString += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge"
                AddString += ") Values ("
                AddString = AddString & seq & "," & RelNo & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        AddString = AddString & "#" & Format(Now, LocaleDateFormat) & "#" & ","
                        AddString = AddString & "#" & Format(mDates(i), LocaleDateFormat) & "#" & ","
                        AddString = AddString & GasBase.LunchBreak & ","
                        AddString = AddString & "'" & Replace(cradle, "'", "''") & "',"
                        AddString = AddString & "#" & Format(calDatePc, LocaleDateFormat) & "#" & ","
                        AddString = AddString & err & ","
                    Else
                        AddString = AddString & "#" & Format(Now, LocaleDateFormat) & "#" & ","
                        AddString = AddString & "#" & Format(mDates(i), LocaleDateFormat) & "#" & ","
                        AddString = AddString & GasBase.LunchBreak & ","
                        AddString = AddString & "'',#12/31/1899#, 0,"
                    End If
                Else
                    AddString = AddString & "#" & Format(Now, LocaleDateFormat) & "#" & ","
                    AddString = AddString & "#" & Format(mDates(i), LocaleDateFormat) & "#" & ","
                    AddString = AddString & GasBase.LunchBreak & ","
                    AddString = AddString & "'',#12/31/1899#, 0,"
                End If
                For j = 0 To SensorCount - 1
                    AddString = AddString & "'" & Replace(GasLists(j).Names, "'", "''") & "','" & GasLists(j).FullScale & "','" & GasLists(j).Digit & "',"
                    AddString = AddString & GasLists(j).Points & ",'" & Replace(GasLists(j).Units, "'", "''") & "',"
                    AddString = AddString & GasLists(j).Ratio & ","
                    AddString = AddString & GasLists(j).Enabled & ",'" & GasDataHist(j, i).Before & "','" & GasDataHist(j, i).After & "',"
                    AddString = AddString & GasDataHist(j, i).BumpJudge
                    AddString = AddString & IIf(j = SensorCount - 1, ");", ",")
                Next j

                logOleDB.ExecuteSql(AddString)
            Else

            End If
        Next i
    End Sub

End Class
