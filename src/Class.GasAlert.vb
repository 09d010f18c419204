' EAGLE2 writes a device's bump test history into an OLE DB log database in two stages.
' InsertBumpHist first makes sure a Log_Head row exists for the device's current settings. It
' reuses the sequence number from CheckDuplicate, or inserts a new header with the next SEQNO. It
' then adds one bump row per recorded entry, skipping any entry already stored for that header and
' date. Both statements are built by concatenating values from GasBase, the six GasLists slots and
' GasDataHist, and SqlQuoted doubles apostrophes in text. Each bump row points to its header
' through RelNo, so the header stage has to finish first.
Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Doubles every apostrophe so the text can sit inside a single-quoted SQL literal. For example
    ''' ab'c becomes ab''c, which the database reads back as ab'c.
    ''' </summary>
    Private Shared Function SqlQuoted(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

#Region "函數定義 - BumpHist"
    ''' <summary>
    ''' calDatePc of #12/31/1899# means no process date was given. Only a non-default calDatePc lets
    ''' cradle and the err value reach a bump row.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date) ' 記錄 "BumpHist" 至 BUMP 內部函數
        Dim iSum As Integer                             ' 記數
        ' A negative result is taken to mean no matching header exists, and a new Log_Head row is
        ' created below. Any other value is reused as the header number, and the header insert is
        ' skipped entirely.
        Dim lSEQNO_Head As Long = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest) ' 是否有重複
        Dim strSQL As String                            ' SQL 指令字串
        Dim objValue As Object                          ' SQL 執行結果

#Region "Insert Log -HEAD的資料 "
        If lSEQNO_Head < 0 Then

            ' The next header number is the current maximum plus one, so a table whose highest
            ' SEQNO is 41 yields 42.
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL += " FROM Log_Head"
            objValue = logOleDB.SelectSqlScalar(strSQL)

            ' On an empty table MAX returns NULL, which arrives as DBNull, so numbering starts at
            ' 1.
            If objValue Is DBNull.Value Then
                lSEQNO_Head = 1
            Else
                lSEQNO_Head = CLng(objValue)
            End If

            ' The column list and the values appended below must stay in the same order. There are
            ' 21 base columns, then 20 per gas for six gases, 141 in all. Adding or moving a
            ' column means changing both lists together.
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
            strSQL += lSEQNO_Head & ","                                                                                                             ' SEQNO
            ' Headers created here always carry the name 'Bump Test', Types 10 and FolderID
            ' '-----'.
            strSQL &= "'Bump Test',"                                                                                                                ' Names
            ' Dates are wrapped in # delimiters as date literals and rendered with
            ' LocaleDateFormat. The same pattern is used for every date in both inserts.
            strSQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"                                                                          ' Dates
            strSQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"                                                                           ' Last
            ' UserID and StationID go through ChkNullsQuotes with 16, and SerialNo through
            ' ChkNulls with 20. The bump insert repeats these exact calls, so both tables receive
            ' the same identity values.
            strSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"                                                                    ' UserID 
            strSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"                                                                 ' StationID 
            strSQL &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"                                                                        ' SerialNo 
            strSQL &= 10 & ","                                                                                                                      ' Types
            strSQL &= "'" & Model & "',"                                                                                                            ' Model 
            strSQL &= RomNumber.Read & ","                                                                                                          ' RomNum
            ' Numeric settings are appended unquoted through VB's default number-to-string
            ' conversion.
            strSQL &= "" & GasBase.Interval & ","                                                                                                   ' Interval
            strSQL &= "" & GasBase.Sampling & ","                                                                                                   ' Sampling
            strSQL &= "'-----',"                                                                                                                    ' FolderID
            strSQL &= "" & GasBase.Dcount & ","                                                                                                     ' Dcount 
            strSQL &= "" & GasBase.LunchBreak & ","                                                                                                 ' LunchBreak
            strSQL &= "" & GasBase.LEL_lo & ","                                                                                                     ' LEL_Low
            strSQL &= "" & GasBase.LEL_hi & ","                                                                                                     ' LEL_High
            strSQL &= "" & GasBase.ppm_lo & ","                                                                                                     ' ppm_low
            strSQL &= "" & GasBase.ppm_hi & ","                                                                                                     ' ppm_high
            strSQL &= "" & GasBase.vol_lo & ","                                                                                                     ' vol_low
            strSQL &= "" & GasBase.vol_hi & ","                                                                                                     ' vol_high
            '------------------------------------------------------------------------------------------------
            ' Gas 1 ~ 6 With Bump Data
            For iSum = 0 To 5
                ' An empty gas name is written as a single space rather than an empty string. The
                ' bump insert writes names as they are, so an unnamed slot differs between the two
                ' tables.
                strSQL &= "'" & IIf(Len(GasLists(iSum).Names) > 0, SqlQuoted(GasLists(iSum).Names), " ") & "',"     '- Gas.Names
                strSQL &= GasLists(iSum).FullScale & ","                                                            ' FullScale As Integer
                ' Digit fills the Gas#Desit column, and the same mapping is used in the bump
                ' insert.
                strSQL &= GasLists(iSum).Digit & ","                                                                ' Digit As Integer
                ' Writes the literal True or False for the Boolean column.
                strSQL &= IIf(GasLists(iSum).Enabled, "True", "False") & ","                                        ' Enabled As Boolean
                ' The trailing ",'" opens the quote that the Units value on the next line closes.
                ' The IR_Hi_Point line below does the same for IR_Hi_Unit.
                strSQL &= GasLists(iSum).Points & ",'"                                                              ' Points As Integer
                strSQL &= IIf(Len(GasLists(iSum).Units) > 0, SqlQuoted(GasLists(iSum).Units), " ") & "',"           ' Units As String
                strSQL &= GasLists(iSum).Max & ","                                                                  '  Max As Single
                strSQL &= GasLists(iSum).Avr & ","                                                                  '  Avr As Single
                strSQL &= GasLists(iSum).Min & ","                                                                  '  Min As Single
                strSQL &= "#" & Format(GasLists(iSum).MaxDate, LocaleDateFormat) & "#,"                             '  MaxDate As Date
                strSQL &= "#" & Format(GasLists(iSum).MinDate, LocaleDateFormat) & "#,"                             '  MinDate As Date
                strSQL &= GasLists(iSum).Warning & ","                                                              '  Warning As Single
                strSQL &= GasLists(iSum).Alarm & ","                                                                '  Alarm As Single
                strSQL &= GasLists(iSum).Stel & ","                                                                 '  Stel As Single
                strSQL &= GasLists(iSum).Twa & ","                                                                  '  Twa As Single
                strSQL &= GasLists(iSum).Ratio & ","                                                                '  Ratio As Single
                strSQL &= GasLists(iSum).IR_Hi_FullScale & ","                                                      ' [hi] FullScale As Integer
                strSQL &= GasLists(iSum).IR_Hi_Chg & ","                                                            ' [hi] Chg As Boolean
                strSQL &= GasLists(iSum).IR_Hi_Point & ",'"                                                         ' [hi] Points As Integer
                strSQL &= SqlQuoted(GasLists(iSum).IR_Hi_Unit) & "'"                                                ' [hi] Units As String
                ' Gas slots 0 to 4 end with a comma, and slot 5 closes the VALUES list with ");".
                ' Removing a gas slot would require changing this test.
                strSQL = CStr(strSQL & IIf(iSum = 5, ");", ","))

            Next iSum
            ' Runs only when a new header was built in this call.
            logOleDB.ExecuteSql(strSQL)
        End If
#End Region

#Region "Insert Log -BumpHist的資料 "
        ' lSEQNO_Bump starts at -1 and is set only when a row is actually going to be inserted.
        Dim iCount As Integer
        Dim lSEQNO_Bump As Long = -1
        ' Walks the mCount recorded bump entries. The index selects both the date in mDates and
        ' the second dimension of GasDataHist.
        For iCount = 0 To mCount - 1

            ' An entry counts as already stored when a bump row has the same RelNo and exactly the
            ' same date. This makes repeated calls for the same device history add only the new
            ' entries.
            strSQL = "SELECT count(*)"                                                                                     '  get count value
            strSQL += " FROM bump"
            strSQL += " Where RelNo=" & CStr(lSEQNO_Head)
            strSQL += " And Dates=#" & Format(mDates(iCount), LocaleDateFormat) & "#"
            objValue = logOleDB.SelectSqlScalar(strSQL)

            ' Only a count of zero leads to an insert. Any existing match skips the entry without
            ' touching it.
            If objValue = 0 Then                                                '   尚無此筆 Bump 紀錄才新增

                ' Bump numbering uses its own MAX+1 scheme and is looked up again for each row.
                ' After one insert the next loop pass gets the next number, for example 7 and then
                ' 8.
                strSQL = "SELECT MAX(SEQNO)+1"                                                                              ' 找出最後編號 Return Max
                strSQL += " FROM bump"
                objValue = logOleDB.SelectSqlScalar(strSQL)

                If objValue Is DBNull.Value Then
                    lSEQNO_Bump = 1
                Else
                    lSEQNO_Bump = CLng(objValue)
                End If

                ' There are 11 base columns, then 14 per gas for six gases, 95 in all. The gas
                ' order here differs from Log_Head, because Ratio and Enable follow Unit and the
                ' bump results follow them.
                strSQL = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"                    '  該 Bump 的編號
                strSQL += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                strSQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                strSQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                strSQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                strSQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                strSQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                strSQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                strSQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                strSQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,Gas5Judge,"
                strSQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
                strSQL += "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6Before,Gas6After,Gas6Judge,"
                strSQL += "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
                strSQL += ") Values ("
                ' SeqNo is the new bump number, and RelNo ties the row to the header found or
                ' created above.
                strSQL &= lSEQNO_Bump & "," & lSEQNO_Head & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' There are three outcomes. If calDatePc is set and the entry is dated on or after
                ' it, cradle, calDatePc and err are stored. If calDatePc is set but the entry is
                ' older, or calDatePc is unset, the row gets an empty cradle, #12/31/1899# and
                ' process_err 0.
                If Not calDatePc = #12/31/1899# Then
                    ' Entries dated before calDatePc are treated as not covered by that process.
                    ' In one batch, an entry on the process day gets the cradle while one from the
                    ' day before does not.
                    If mDates(iCount) >= calDatePc Then         ' Process有更新
                        ' WriteDates takes the current time at insert, and Dates takes the entry's
                        ' own recorded time.
                        strSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(iCount), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & SqlQuoted(cradle) & "',#" & calDatePc & "#," & err & ","
                    Else
                        strSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(iCount), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#" & #12/31/1899# & "#, 0,"
                    End If
                Else
                    strSQL &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(iCount), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#" & #12/31/1899# & "#, 0,"
                End If

                For iSum = 0 To 5
                    ' Names and units are written without the single-space substitution the header
                    ' insert uses.
                    strSQL &= "'" & SqlQuoted(GasLists(iSum).Names) & "',"                                                      '- Gas.Names
                    strSQL &= "" & GasLists(iSum).FullScale & ","                                                               ' FullScale As Integer
                    strSQL &= "" & GasLists(iSum).Digit & ","                                                                   ' Digit As Integer
                    strSQL &= "" & GasLists(iSum).Points & ",'"                                                                 ' Points As Integer
                    strSQL &= "" & SqlQuoted(GasLists(iSum).Units) & "',"                                                       ' Units As String
                    strSQL &= GasLists(iSum).Ratio & ","                                                                        '  Ratio As Single
                    ' The Boolean is concatenated directly, and VB's conversion produces True or
                    ' False, the same literals the header writes.
                    strSQL &= GasLists(iSum).Enabled & ","                                                                      ' Enabled As Boolean
                    ' GasDataHist is indexed by gas slot first, then by entry. Before, After and
                    ' BumpJudge therefore come from this entry's reading for this gas.
                    strSQL &= GasDataHist(iSum, iCount).Before & ","                                                            '  Before As Single
                    strSQL &= GasDataHist(iSum, iCount).After & ","                                                             '  bumpAfter As Single
                    strSQL &= GasDataHist(iSum, iCount).BumpJudge & ","                                                         '  Bumpjudge As Boolean

                    strSQL &= GasLists(iSum).IR_Hi_FullScale & ","                                                              ' [hi] FullScale As Integer
                    strSQL &= GasLists(iSum).IR_Hi_Chg & ","                                                                    ' [hi] Chg As Boolean
                    strSQL &= GasLists(iSum).IR_Hi_Point & ",'"                                                                 ' [hi] Points As Integer
                    strSQL &= SqlQuoted(GasLists(iSum).IR_Hi_Unit) & "'"                                                        ' [hi] Units As String
                    ' Same closing rule as the header, with commas between gases and ");" after
                    ' the sixth.
                    strSQL = CStr(strSQL & IIf(iSum = 5, ");", ","))
                Next iSum
                ' Each new bump row runs as its own statement inside the loop. This is why the
                ' next pass's MAX+1 query already sees this row.
                logOleDB.ExecuteSql(strSQL)

            End If

        Next
#End Region

    End Sub
#End Region

End Class
