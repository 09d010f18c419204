' Saves bump-test results held on the device object into the log database through the OleDbCon
' wrapper. A Log_Head header row for the device is either found through CheckDuplicate or built
' from GasBase and GasLists. Then one bump row is added for each stored test that is not already
' in the table. Every bump row carries the header's number in RelNo, so the header step must
' finish first. New sequence numbers are read as MAX(SEQNO)+1 just before each insert.
Imports DockingE2.General
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class GX2012
    Inherits BaseDevice
#Region "Interface Commands in ComPort"
#Region "Variables"

#End Region

#Region "Save Bump Data from VB Readings Form"
    ''' <summary>
    ''' Reads mCount, mDates, GasDataHist, GasBase, GasLists and SensorCount as they stand, so the
    ''' readings must be loaded on the object before this is called. The cradle text and calDatePc
    ''' are stored only on bump rows whose test date is at or after calDatePc.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)

        Dim SeqNo As Long
        ' Holds the Log_Head number that every bump row written below points back to, whether that
        ' header already existed or is created here.
        Dim RelNo As Long


        ' record at Log Head
        'is there same DataLog
        RelNo = Me.CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest)
        ' A negative result from CheckDuplicate means no matching header exists yet, so one is
        ' created. Otherwise the returned number is reused and no header is written.
        If RelNo < 0 Then
            Dim strSql As String
            Dim obj As Object
            strSql = "SELECT MAX(SEQNO)+1"
            strSql = strSql & " FROM Log_Head"
            obj = logOleDB.SelectSqlScalar(strSql)
            ' MAX over an empty table returns DBNull, so the first header gets number 1. If the
            ' highest SEQNO is 41, the query returns 42.
            If obj Is System.DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(obj)
            End If
            ' The column list names five gas groups, so the values appended in the sensor loop
            ' line up only when SensorCount is five.
            strSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSql = strSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSql = strSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSql = strSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            strSql = strSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSql = strSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSql = strSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            strSql = strSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strSql = strSql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strSql = strSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            strSql = strSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strSql = strSql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strSql = strSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            strSql = strSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strSql = strSql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strSql = strSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            strSql = strSql & ") Values ("
            strSql = strSql & RelNo & ","
            strSql = strSql & "'Bump Test',"
            ' Dates are written between # signs as date literals, formatted with LocaleDateFormat.
            strSql = strSql & "#" & Format(Me.GasBase.Dates, LocaleDateFormat) & "#,"
            strSql = strSql & "#" & Format(Me.GasBase.Last, LocaleDateFormat) & "#,"
            strSql = strSql & "'" & g_ClsOther.ChkNullsQuotes(Me.GasBase.UserID, 16) & "',"
            strSql = strSql & "'" & g_ClsOther.ChkNullsQuotes(Me.GasBase.StationID, 16) & "',"
            strSql = strSql & "'" & g_ClsOther.ChkNulls(Me.GasBase.SerialNo, 20) & "',"
            ' Types is written as a fixed 10 for every header saved by this routine.
            strSql = strSql & 10 & ","
            ' The Model column gets one of two literal labels, chosen by m_Customize.Read being 1
            ' or not.
            If m_Customize.Read = 1 Then
                strSql = strSql & "'Gas Tracer',"
            Else
                strSql = strSql & "'GX-2012',"
            End If
            strSql = strSql & RomNumber.Read & ","
            strSql = strSql & Me.GasBase.Interval & ","
            strSql = strSql & Me.GasBase.Sampling & ","
            ' FolderID is always written as a fixed dash string here.
            strSql = strSql & "'-----',"
            strSql = strSql & Me.GasBase.Dcount & ","
            strSql = strSql & Me.GasBase.LunchBreak & ","
            strSql = strSql & Me.GasBase.LEL_lo & ","
            strSql = strSql & Me.GasBase.LEL_hi & ","
            strSql = strSql & Me.GasBase.ppm_lo & ","
            strSql = strSql & Me.GasBase.ppm_hi & ","
            strSql = strSql & Me.GasBase.vol_lo & ","
            strSql = strSql & Me.GasBase.vol_hi & ","
            For i As Integer = 0 To Me.SensorCount - 1
                ' An empty gas name or unit is stored as a single space. Single quotes are doubled
                ' so the text stays inside its SQL string.
                strSql = strSql & "'" & IIf(Len(Me.GasLists(i).Names) > 0, Replace(Me.GasLists(i).Names, "'", "''"), " ") & "','"
                strSql = strSql & Me.GasLists(i).FullScale & "','"
                strSql = strSql & Me.GasLists(i).Digit & "',"
                strSql = strSql & IIf(Me.GasLists(i).Enabled, "True", "False") & ","
                strSql = strSql & Me.GasLists(i).Points & ",'"
                strSql = strSql & IIf(Len(Me.GasLists(i).Units) > 0, Replace(Me.GasLists(i).Units, "'", "''"), " ") & "',"
                strSql = strSql & "'" & Me.GasLists(i).Max & "','"
                strSql = strSql & Me.GasLists(i).Avr & "','"
                strSql = strSql & Me.GasLists(i).Min & "',"
                strSql = strSql & "#" & Format(Me.GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                strSql = strSql & "#" & Format(Me.GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                strSql = strSql & Me.GasLists(i).Warning & "','"
                strSql = strSql & Me.GasLists(i).Alarm & "','"
                strSql = strSql & Me.GasLists(i).Stel & "','"
                strSql = strSql & Me.GasLists(i).Twa & "',"
                strSql = strSql & Me.GasLists(i).Ratio & ","
                strSql = strSql & Me.GasLists(i).IR_Hi_FullScale & ","
                strSql = strSql & Me.GasLists(i).IR_Hi_Chg & ","
                strSql = strSql & Me.GasLists(i).IR_Hi_Point & ",'"
                strSql = strSql & Replace(Me.GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                ' Only the last sensor closes the VALUES list with ");". Every earlier sensor adds
                ' a comma, so the statement is complete only after the loop ends.
                strSql = strSql & IIf(i = Me.SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(strSql)
        End If

        ' record at Bump file
        For hCount As Integer = 0 To Me.mCount - 1
            Dim strSql As String
            Dim obj As Object
            strSql = "SELECT count(*)"
            strSql = strSql & " FROM bump"
            strSql = strSql & " Where RelNo=" & RelNo
            ' A test counts as already saved when a bump row has the same RelNo and the same test
            ' date. This keeps a second save of the same readings from adding duplicate rows.
            strSql = strSql & " And Dates=#" & Format(Me.mDates(hCount), LocaleDateFormat) & "#"
            obj = logOleDB.SelectSqlScalar(strSql)
            ' The insert runs only when that count is zero.
            If obj = 0 Then
                strSql = "SELECT MAX(SEQNO)+1"
                strSql = strSql & " FROM bump"
                obj = logOleDB.SelectSqlScalar(strSql)
                ' Bump SeqNo is worked out the same way as the header number: 1 for an empty
                ' table, otherwise the highest value plus one. It is read again for each test, so
                ' rows inserted earlier in this loop are counted.
                If obj Is System.DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = CLng(obj)
                End If

                strSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                strSql = strSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                strSql = strSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                strSql = strSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                strSql = strSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                strSql = strSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                strSql = strSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                strSql = strSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                strSql = strSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                strSql = strSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,Gas5Judge,"
                strSql = strSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
                strSql = strSql & ") Values ("
                strSql = strSql & SeqNo & ","
                strSql = strSql & RelNo & ",'"
                strSql = strSql & g_ClsOther.ChkNullsQuotes(Me.GasBase.UserID, 16) & "','"
                strSql = strSql & g_ClsOther.ChkNullsQuotes(Me.GasBase.StationID, 16) & "','"
                strSql = strSql & g_ClsOther.ChkNulls(Me.GasBase.SerialNo, 20) & "',"

                ' When calDatePc equals #12/31/1899#, the cradle text is left empty, Date_Pc is
                ' set to that same date and process_err to 0.
                If calDatePc <> #12/31/1899# Then
                    ' Only tests dated at or after calDatePc are tied to this cradle. With
                    ' calDatePc at 10:00, a test at 10:05 gets the cradle text and calDatePc,
                    ' while a test at 09:55 gets the empty values.
                    If Me.mDates(hCount) >= calDatePc Then
                        ' WriteDates records the PC clock at save time. Dates records the test
                        ' time read from the device.
                        strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(Me.mDates(hCount), LocaleDateFormat) & "#,"
                        strSql = strSql & Me.GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                    Else
                        strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(Me.mDates(hCount), LocaleDateFormat) & "#,"
                        strSql = strSql & Me.GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                Else
                    strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(Me.mDates(hCount), LocaleDateFormat) & "#,"
                    strSql = strSql & Me.GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                End If

                ' Builds one column group per sensor in the same order as the column list. Unlike
                ' the header, empty names and units are not replaced by a space.
                For i As Integer = 0 To Me.SensorCount - 1
                    strSql = strSql & "'" & Replace(Me.GasLists(i).Names, "'", "''") & "','"
                    strSql = strSql & Me.GasLists(i).FullScale & "','"
                    strSql = strSql & Me.GasLists(i).Digit & "','"
                    strSql = strSql & Me.GasLists(i).Points & "','"
                    strSql = strSql & Replace(Me.GasLists(i).Units, "'", "''") & "','"
                    strSql = strSql & Me.GasLists(i).Ratio & "',"
                    ' Enabled is written through the Boolean's own string conversion, not through
                    ' the explicit IIf used in the header.
                    strSql = strSql & Me.GasLists(i).Enabled & ",'"
                    ' GasDataHist is indexed by sensor first and test second. Before, After and
                    ' BumpJudge therefore belong to this sensor for test hCount.
                    strSql = strSql & Me.GasDataHist(i, hCount).Before & "','"
                    strSql = strSql & Me.GasDataHist(i, hCount).After & "',"
                    strSql = strSql & Me.GasDataHist(i, hCount).BumpJudge & ","
                    strSql = strSql & Me.GasLists(i).IR_Hi_FullScale & ","
                    strSql = strSql & Me.GasLists(i).IR_Hi_Chg & ","
                    strSql = strSql & Me.GasLists(i).IR_Hi_Point & ",'"
                    strSql = strSql & Replace(Me.GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                    ' As in the header, the last sensor closes the statement, and the finished row
                    ' is executed once per new test.
                    strSql = strSql & IIf(i = Me.SensorCount - 1, ");", ",")
                Next
                logOleDB.ExecuteSql(strSql)
            Else
                'nothing
            End If
        Next

    End Sub
#End Region

#End Region

End Class
