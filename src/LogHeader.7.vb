' Loads one calibration-history record, picked by the control's SEQNO, and fills the sensor list
' view with one row per enabled gas slot, plus an error row when the record has a negative
' PROCESS_ERR. A first query reads the record's serial number, log date and PC calibration date.
' It sets CalDate and decides whether the second query matches this SEQNO alone or every CHISTORY
' row sharing its PC calibration date and serial. The second query stacks six per-slot SELECTs and
' one error SELECT with UNION ALL. Its rows fill m_lvwSensor, append new sequence numbers to
' m_SEQNOS/m_SEQNOS_CNT, and yield GeneralJudge.
Imports DockingE2.General

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

#Region "Member Declarations"

#End Region


    Private Sub getPCdateCalData()
        Dim bOK As Boolean = False
        Dim strCalDatePC As String = ""
        ' SEQNO is copied once so both queries and the error SELECT use the same value.
        Dim intSEQNO As Integer = SEQNO
        ' Starts as Nothing so the Finally block can tell whether a connection was opened before
        ' it disconnects.
        Dim con As OleDbCon = Nothing

        Try

            Dim rs As System.Data.Common.DbDataReader


            con = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            Dim strSql As String

            strSql = "SELECT"
            strSql = strSql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE, RELNO, CAL_DATE_PC"
            strSql = strSql & " FROM CHISTORY"
            ' SEQNO is an Integer, so it is concatenated without quotes.
            strSql = strSql & " WHERE SEQNO = " & intSEQNO
            rs = con.SelectSql(strSql)

            rs.Read()

            Dim strTemp As String = ""
            Dim bExists As Boolean
            Dim GasIndex As Integer
            Dim StrItem As ListViewItem
            Dim CO2 As Single

            Dim ret, Gas1INSTR As String
            Dim i, j As Integer
            Dim ZeroJudge As Integer

            Dim strCalDate As String
            Dim lunch As Object
            Dim lunchIndex As Short

            ' CalDate starts as the log date and is replaced by CAL_DATE_PC only when that column
            ' holds a date other than the literal in the comparison.
            CalDate = rs.GetValue(rs.GetOrdinal("LOG_DATE"))
            strCalDatePC = rs.GetValue(rs.GetOrdinal("CAL_DATE_PC"))
            If CDate(strCalDatePC) <> #12/31/1899# Then
                CalDate = strCalDatePC
            End If
            ' The serial number read here is used in every per-slot WHERE clause, so only rows
            ' from the same instrument are listed.
            Gas1INSTR = rs.GetValue(rs.GetOrdinal("SERIALNO"))

            ' The first reader is closed before the second query reuses the same variable and
            ' connection.
            rs.Close()

            Dim strUnion As String = ""

            strSql = ""

            ' Each pass aliases slot i's GASiXXX columns to shared names such as SENSOR and
            ' BEFORE_CAL, so all SELECTs line up column for column under UNION ALL. The literal i
            ' becomes GASNO to tag the slot; for i = 3, GAS3FULL becomes FULLSCALE and GASNO is 3.
            ' strUnion is empty on the first pass, so no leading UNION ALL is written.
            For i = 1 To 6
                strSql = strSql & strUnion
                strSql = strSql & "SELECT"
                strSql = strSql & " c.GAS" & i & "NAME AS SENSOR ,"
                strSql = strSql & " c.GAS" & i & "FULL AS FULLSCALE ,"
                strSql = strSql & " c.GAS" & i & "DESIT AS DIGIT ,"
                strSql = strSql & " c.GAS" & i & "POINT AS POINT ,"
                strSql = strSql & " c.GAS" & i & "UNIT AS UNIT ,"
                strSql = strSql & " c.GAS" & i & "RATIO AS RATIO ,"
                strSql = strSql & " c.GAS" & i & "BEFORE AS BEFORE_CAL ,"
                strSql = strSql & " c.GAS" & i & "AFTER AS AFTER_CAL ,"
                strSql = strSql & i & " AS GASNO ,"
                strSql = strSql & " c.GAS" & i & "_IRHIFS AS IRHIFS ,"
                strSql = strSql & " c.GAS" & i & "_IRHICHG AS IRHICHG ,"
                strSql = strSql & " c.GAS" & i & "_IRHIPNT AS IRHIPNT ,"
                strSql = strSql & " c.GAS" & i & "_IRHIUNIT AS IRHIUNIT ,"
                strSql = strSql & " c.LUNCHBREAK,"
                strSql = strSql & " c.GAS" & i & "WARNING AS WARNING ,"
                strSql = strSql & " c.GAS" & i & "ALARM AS ALARM, "
                strSql = strSql & " c.GAS" & i & "THIRD AS THIRD, "
                strSql = strSql & " c.GAS" & i & "APPLIED AS APPLIED, "
                strSql = strSql & " c.GAS" & i & "JUDGE AS JUDGE, "
                strSql = strSql & " c.GAS" & i & "APPLIED_ZERO AS APPLIED_ZERO, "
                strSql = strSql & " c.GAS" & i & "ZERO_JUDGE AS ZERO_JUDGE, "
                strSql = strSql & " c.GAS" & i & "BEFORE_ZERO AS BEFORE_ZERO, "
                strSql = strSql & " c.GAS" & i & "AFTER_ZERO AS AFTER_ZERO, "
                strSql = strSql & " c.SEQNO "
                strSql = strSql & " FROM CHISTORY c, LOG_HEAD h"

                ' With a PC calibration date set, rows from other CHISTORY records with the same
                ' CAL_DATE_PC are included too. All branches require the slot to be enabled, its
                ' BEFORE value not equal to -101 and PROCESS_ERR = 0. The serial's single quotes
                ' are doubled, so O'X is sent as O''X.
                If CDate(strCalDatePC) <> #12/31/1899# Then
                    strSql = strSql & " WHERE c.RELNO = h.SEQNO AND (c.SEQNO = " & intSEQNO & " OR c.CAL_DATE_PC = #" & Format(CDate(strCalDatePC), LocaleDateFormat) & "# ) AND c.GAS" & i & "ENABLE <> 0 AND GAS" & i & "BEFORE <>" & -101 & " AND PROCESS_ERR = 0 AND c.SERIALNO = '" & Replace(Gas1INSTR, "'", "''") & "' "
                Else
                    strSql = strSql & " WHERE c.RELNO = h.SEQNO AND c.SEQNO = " & intSEQNO & " AND c.GAS" & i & "ENABLE <> 0 AND GAS" & i & "BEFORE <>" & -101 & " AND PROCESS_ERR = 0 AND c.SERIALNO = '" & Replace(Gas1INSTR, "'", "''") & "' "
                End If

                ' Set after the first SELECT so later passes, and the error SELECT, are prefixed
                ' with UNION ALL.
                strUnion = " UNION ALL "
            Next

            ' The error SELECT returns a row only when PROCESS_ERR < 0. It places PROCESS_ERR in
            ' the FULLSCALE column and fills the other slot columns with empty strings or zeros,
            ' so the read loop can spot it by a negative FULLSCALE.
            strSql = strSql & strUnion
            strSql = strSql & "SELECT"
            strSql = strSql & " '' AS SENSOR,"
            strSql = strSql & " PROCESS_ERR AS FULLSCALE,"
            strSql = strSql & " '' AS DIGIT ,"
            strSql = strSql & " '' AS POINT ,"
            strSql = strSql & " '' AS UNIT ,"
            strSql = strSql & " '' AS RATIO ,"
            strSql = strSql & " '' AS BEFORE_CAL ,"
            strSql = strSql & " '' AS AFTER_CAL ,"
            strSql = strSql & " 0 AS GASNO,"
            strSql = strSql & " 0 AS IRHIFS ,"
            strSql = strSql & " 0 AS IRHICHG ,"
            strSql = strSql & " 0 AS IRHIPNT ,"
            strSql = strSql & " 0 AS IRHIUNIT ,"
            strSql = strSql & " LUNCHBREAK,"
            strSql = strSql & " 0 AS WARNING ,"
            strSql = strSql & " 0 AS ALARM, "
            strSql = strSql & " 0 AS THIRD, "
            strSql = strSql & " 0 AS APPLIED, "
            strSql = strSql & " 0 AS JUDGE, "
            strSql = strSql & " 0 AS APPLIED_ZERO, "
            strSql = strSql & " 0 AS ZERO_JUDGE, "
            strSql = strSql & " 0 AS BEFORE_ZERO, "
            strSql = strSql & " 0 AS AFTER_ZERO, "
            strSql = strSql & " SEQNO "
            strSql = strSql & " FROM CHISTORY"
            strSql = strSql & " WHERE SEQNO = " & intSEQNO & " AND PROCESS_ERR < 0 "

            ' The error row has GASNO 0, so it sorts ahead of slot rows 1 to 6; the preceding
            ' clause ends in a space, so no separator is needed here.
            strSql = strSql & "ORDER BY GASNO"

            rs = con.SelectSql(strSql)


            ' Existing list content is removed before the refill, so repeated calls do not pile up
            ' rows.
            m_lvwSensor.Clear()

            Dim idxSENSOR, idxFULLSCALE, idxDIGIT, idxPOINT, idxUNIT, idxBEFORE_CAL, idxAFTER_CAL, idxLUNCHBREAK, _
            idxIRHIFS, idxIRHICHG, idxIRHIPNT, idxIRHIUNIT, idxGASNO, idxRATIO, idxAPPLIED_ZERO, idxZERO_JUDGE, _
            idxBEFORE_ZERO, idxAFTER_ZERO, idxWARNING, idxALARM, idxTHIRD, idxAPPLIED, idxJUDGE, idxSEQNO As Integer

            ' Ordinals are looked up once, because the loop reads each column many times per row.
            idxSENSOR = rs.GetOrdinal("SENSOR")
            idxUNIT = rs.GetOrdinal("UNIT")
            idxDIGIT = rs.GetOrdinal("DIGIT")
            idxPOINT = rs.GetOrdinal("POINT")
            idxFULLSCALE = rs.GetOrdinal("FULLSCALE")
            idxBEFORE_CAL = rs.GetOrdinal("BEFORE_CAL")
            idxAFTER_CAL = rs.GetOrdinal("AFTER_CAL")
            idxLUNCHBREAK = rs.GetOrdinal("LUNCHBREAK")
            idxGASNO = rs.GetOrdinal("GASNO")
            idxRATIO = rs.GetOrdinal("RATIO")
            idxIRHIFS = rs.GetOrdinal("IRHIFS")
            idxIRHICHG = rs.GetOrdinal("IRHICHG")
            idxIRHIPNT = rs.GetOrdinal("IRHIPNT")
            idxIRHIUNIT = rs.GetOrdinal("IRHIUNIT")
            idxWARNING = rs.GetOrdinal("WARNING")
            idxALARM = rs.GetOrdinal("ALARM")
            idxTHIRD = rs.GetOrdinal("THIRD")
            idxAPPLIED = rs.GetOrdinal("APPLIED")
            idxJUDGE = rs.GetOrdinal("JUDGE")
            idxAPPLIED_ZERO = rs.GetOrdinal("APPLIED_ZERO")
            idxZERO_JUDGE = rs.GetOrdinal("ZERO_JUDGE")
            idxBEFORE_ZERO = rs.GetOrdinal("BEFORE_ZERO")
            idxAFTER_ZERO = rs.GetOrdinal("AFTER_ZERO")
            idxSEQNO = rs.GetOrdinal("SEQNO")

            GasIndex = 0

            ' ErrCount, FailJudgeCount and PassJudgeCount feed the overall GeneralJudge after the
            ' loop.
            Dim ErrCount As Integer = 0
            Dim FailJudgeCount As Integer = 0
            Dim PassJudgeCount As Integer = 0


            Do While rs.Read

                ' A negative FULLSCALE marks the error row; it gets three "---" cells and one
                ' message and skips the sensor columns and the SEQNO bookkeeping.
                If rs.GetValue(idxFULLSCALE) < 0 Then
                    ErrCount += 1

                    StrItem = m_lvwSensor.Items.Add("---")
                    StrItem.SubItems.Add("---")
                    StrItem.SubItems.Add("---")

                    ' Codes -4 to -7 have their own text; any other negative PROCESS_ERR is shown
                    ' as SYSTEM ERROR.
                    Select Case CInt(rs.GetValue(idxFULLSCALE))
                        Case -4
                            StrItem.SubItems.Add("INSUFFICIENT FLOW")
                        Case -5
                            StrItem.SubItems.Add("COMMUNICATION ERROR")
                        Case -6
                            StrItem.SubItems.Add("ZERO CALIBRATION FAIL")
                        Case -7
                            StrItem.SubItems.Add("TIMEOUT")
                        Case Else
                            StrItem.SubItems.Add("SYSTEM ERROR")
                    End Select

                Else

                    ' LUNCHBREAK values 0, 1 and 2 map to the indexes passed to catData and
                    ' UnitStr. Any other value leaves lunchIndex as set by an earlier row, or as 0
                    ' on the first one.
                    lunch = rs.GetValue(idxLUNCHBREAK)
                    If lunch = 0 Then
                        lunchIndex = -173
                    ElseIf lunch = 1 Then
                        lunchIndex = -174
                    ElseIf lunch = 2 Then
                        lunchIndex = -175
                    End If
                    ' The first column joins the sensor name with the full scale, formatted by the
                    ' pattern for POINT, and the unit in parentheses. For SENSOR "CO", FULLSCALE
                    ' 500 and UNIT "ppm", it shows CO(500ppm) if that pattern renders 500.
                    StrItem = m_lvwSensor.Items.Add(rs.GetValue(idxSENSOR) & "(" & Format(rs.GetValue(idxFULLSCALE), g_ClsOther.GasValueFormat(rs.GetValue(idxPOINT))) & rs.GetValue(idxUNIT) & ")")

                    ' -101 or below is the no-reading value and is shown as "---" instead of being
                    ' formatted.
                    If rs.GetValue(idxBEFORE_CAL) <= -101 Then
                        StrItem.SubItems.Add("---")
                    Else
                        ' The raw value is formatted to the slot's precision and range, then
                        ' passed through catData and checked against the full scale. A unit is
                        ' appended only if the result is still numeric, so non-numeric text stays
                        ' bare.
                        ret = g_ClsOther.catData(lunchIndex, g_ClsOther.GasValueAtFormat(rs.GetValue(idxBEFORE_CAL), rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False), GasIndex, True)
                        ret = g_ClsOther.CheckGasFullScale_(ret, g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), 0.0F)
                        If IsNumeric(ret) Then
                            ret = ret + g_ClsOther.UnitStr(lunchIndex, GasIndex, rs.GetValue(idxBEFORE_CAL), rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                        End If
                        StrItem.SubItems.Add(ret)
                    End If

                    ' The PASS/FAIL cell for each slot depends only on whether AFTER_CAL holds a
                    ' reading above -101; a missing after-calibration value counts as FAIL.
                    If rs.GetValue(idxAFTER_CAL) <= -101 Then
                        StrItem.SubItems.Add("---")
                        StrItem.SubItems.Add("FAIL")
                        FailJudgeCount += 1
                    Else
                        ret = g_ClsOther.catData(lunchIndex, g_ClsOther.GasValueAtFormat(rs.GetValue(idxAFTER_CAL), rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False), GasIndex, True)
                        ret = g_ClsOther.CheckGasFullScale_(ret, g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), 0.0F)
                        If IsNumeric(ret) Then
                            ret = ret + g_ClsOther.UnitStr(lunchIndex, GasIndex, rs.GetValue(idxAFTER_CAL), rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                        End If

                        StrItem.SubItems.Add(ret)
                        StrItem.SubItems.Add("PASS")
                        PassJudgeCount += 1

                    End If

                    ' A null WARNING becomes -101 so GasValueAtFormat gets a number. Unlike the
                    ' before and after cells, UnitStr gets the fixed index -173 here, not
                    ' lunchIndex. Non-numeric text has "-----" swapped for "*****".
                    CO2 = IIf(rs.GetValue(idxWARNING) Is DBNull.Value, -101, rs.GetValue(idxWARNING))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)


                    ' ALARM is handled exactly as WARNING, including the null-to--101 step and the
                    ' "*****" substitution.
                    CO2 = IIf(rs.GetValue(idxALARM) Is DBNull.Value, -101, rs.GetValue(idxALARM))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)

                    ' THIRD follows the same formatting as WARNING and ALARM.
                    CO2 = IIf(rs.GetValue(idxTHIRD) Is DBNull.Value, -101, rs.GetValue(idxTHIRD))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)

                    ' For APPLIED_ZERO only, an "OVER" result on a sensor named CO2 is shown as
                    ' N2(100vol%). Other non-numeric text gets the usual "*****" substitution.
                    CO2 = IIf(rs.GetValue(idxAPPLIED_ZERO) Is DBNull.Value, -101, rs.GetValue(idxAPPLIED_ZERO))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    ElseIf ret = "OVER" Then
                        If rs.GetValue(idxSENSOR) = "CO2" Then
                            ret = "N2(100vol%)"
                        End If
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)

                    ' BEFORE_ZERO and AFTER_ZERO below both use the WARNING formatting path.
                    CO2 = IIf(rs.GetValue(idxBEFORE_ZERO) Is DBNull.Value, -101, rs.GetValue(idxBEFORE_ZERO))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)

                    CO2 = IIf(rs.GetValue(idxAFTER_ZERO) Is DBNull.Value, -101, rs.GetValue(idxAFTER_ZERO))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    Else
                        ret = Replace(ret, "-----", "*****")
                    End If
                    StrItem.SubItems.Add(ret)

                    ' ZERO_JUDGE 1 shows FAIL and 2 shows PASS. Null, which becomes -101, and any
                    ' other value show "*****". This cell does not affect the pass and fail
                    ' counters.
                    ZeroJudge = IIf(rs.GetValue(idxZERO_JUDGE) Is DBNull.Value, -101, rs.GetValue(idxZERO_JUDGE))
                    If ZeroJudge = 1 Then
                        StrItem.SubItems.Add("FAIL")
                    ElseIf ZeroJudge = 2 Then
                        StrItem.SubItems.Add("PASS")
                    Else
                        StrItem.SubItems.Add("*****")
                    End If

                    ' APPLIED is formatted like the other thresholds, but non-numeric text is kept
                    ' as is, without the "*****" substitution.
                    CO2 = IIf(rs.GetValue(idxAPPLIED) Is DBNull.Value, -101, rs.GetValue(idxAPPLIED))
                    ret = g_ClsOther.GasValueAtFormat(CO2, rs.GetValue(idxPOINT), g_ClsOther.catFS(rs.GetValue(idxFULLSCALE), GasIndex), rs.GetValue(idxIRHICHG), rs.GetValue(idxIRHIPNT), rs.GetValue(idxIRHIFS), "", False)
                    If IsNumeric(ret) Then
                        ret = ret + g_ClsOther.UnitStr(-173, GasIndex, CO2, rs.GetValue(idxFULLSCALE), rs.GetValue(idxIRHIUNIT), rs.GetValue(idxUNIT), False)
                    End If
                    StrItem.SubItems.Add(ret)

                    ' Each sensor row's SEQNO is appended to m_SEQNOS only if it is not already
                    ' there, found by a linear scan.
                    bExists = True


                    For j = 0 To m_SEQNOS_CNT - 1
                        If m_SEQNOS(j) = CInt(rs.GetValue(idxSEQNO)) Then bExists = False
                    Next

                    If bExists = True Then
                        ' The array grows by one slot per new entry. With m_SEQNOS {12, 15} and
                        ' count 2, SEQNO 15 is skipped, while 18 is stored at index 2 and the
                        ' count becomes 3. Nothing here resets the array, so entries carry over
                        ' between calls.
                        ReDim Preserve m_SEQNOS(m_SEQNOS_CNT)
                        m_SEQNOS(m_SEQNOS_CNT) = rs.GetValue(idxSEQNO)
                        m_SEQNOS_CNT += 1
                    End If
                End If
            Loop
            rs.Close()

            ' Any error row makes the result ERROR. Otherwise PASS needs at least one passing slot
            ' and no failing one. Every other case gives FAIL, including a mix such as 3 passes
            ' and 1 fail, or no sensor rows at all.
            If ErrCount <> 0 Then
                strCalDate = "ERROR"
            Else
                If (PassJudgeCount > 0) And (FailJudgeCount = 0) Then
                    strCalDate = "PASS"
                ElseIf (PassJudgeCount > 0) And (FailJudgeCount > 0) Then
                    strCalDate = "FAIL"
                Else
                    strCalDate = "FAIL"
                End If
            End If

            GeneralJudge = strCalDate


        Finally
            ' Runs on success and on exception alike; with no Catch, any exception still reaches
            ' the caller after the disconnect.
            If con IsNot Nothing Then con.Disconnect()
        End Try
    End Sub

End Class
