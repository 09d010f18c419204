' Reads tab-separated instrument log files, turns each record into one row of the USB table, and
' talks to network devices over a framed TCP command protocol. ReadLog collects a record's
' labelled lines into tab-joined fields, pads them to a common column count, and calls InsertData
' once a pass/fail verdict is known. InsertData skips rows already stored for the same serial,
' time and item, and inserts new ones inside a transaction. PingSDM pings an address, then on port
' LANPORT sends commands framed with STX, ETX, a CalcSum checksum and EOT, through SendCommand,
' which collects the reply up to EOT. UsbDependents lists USB device paths from WMI, or from the
' registry when WMI raises NotImplementedException.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Data.Odbc
Imports System.Net.Sockets
Imports System.Threading

Public Module mdlSMUSBVIEW
    ''' <summary>
    ''' TCP port that PingSDM connects to.
    ''' </summary>
    Private Const LANPORT As Integer = 1024
    Friend g_Drive As String
    Friend g_isCancel As Boolean

    '--------------------------
    ' Declare Escape Character
    '--------------------------
    Friend Const STX As Char = Chr(&H2)
    ''' <summary>
    ''' PingSDM frames a command as STX, text, ETX, a two-digit hex checksum over STX through ETX,
    ''' and EOT. SendCommand treats EOT as the end of a reply.
    ''' </summary>
    Friend Const ETX As Char = Chr(&H3)
    Friend Const ETB As Char = Chr(&H17)
    Friend Const EOT As Char = Chr(&H4)
    Friend Const ACK As Char = Chr(&H6)
    Friend Const NAK As Char = Chr(&H15)
    Friend Const CR As Char = Chr(&HD)
    Friend Const SUBS As Char = Chr(&H1A)


    ''' <summary>
    ''' Makes raw protocol text readable in SendCommand's debug log by swapping each framing
    ''' character for a bracketed name, e.g. STX &amp; "0000R2,R," &amp; ETX becomes
    ''' "[STX]0000R2,R,[ETX]". CR is not replaced.
    ''' </summary>
    Friend Function ReplaceEscStr(ByVal buf As String) As String

        buf = buf.Replace(STX, "[STX]")
        buf = buf.Replace(ETX, "[ETX]")
        buf = buf.Replace(ETB, "[ETB]")
        buf = buf.Replace(EOT, "[EOT]")
        buf = buf.Replace(ACK, "[ACK]")
        buf = buf.Replace(NAK, "[NAK]")
        ' SUBS is written as "[SUB]", not "[SUBS]".
        buf = buf.Replace(SUBS, "[SUB]")
        Return buf

    End Function

    '----------------------------------------------------------------------
    '[Summary] : Ctrlファイルを読み込む
    '----------------------------------------------------------------------
    Public Function ReadLog(ByVal Drv As String, ByVal FileName As String) As Boolean
        ' Holds the field count of the last GAS NAME/TEST TYPE line, or 0 after a MODEL line.
        ' Column padding runs only while it is below 7.
        Dim RecEnd As Short
        Dim W_Cnt As Integer              'ワーク変数
        Dim smModel As String = ""        'SMモデル名
        Dim smSerial As String = ""       'SMシリアルNo
        Dim smStationID As String = ""    'Station ID
        Dim smUserID As String = ""       'User ID
        Dim smCalSerial As String = ""
        Dim smStartDateTime As String = ""
        Dim smGasName As String = ""      'Gas Name
        Dim smGasCon As String = ""       'Gas Concentration
        Dim smBeforeCal As String = ""    'Before Calibration
        Dim smAfterCal As String = ""     'After Calibration
        Dim smFullScale As String = ""    'Full ScaleValue
        Dim smResultTime As String = ""   'Result Time
        Dim smPassFail As String = ""     'PassFail
        Dim smBumpBefore As String = ""
        Dim timeSep As String = ""
        ' Raw result cells indexed by column, where index 1 is the first value after the label.
        ' The PASS/FAIL case reads it to turn a PASS over an asterisk-only result into FAIL.
        Dim csvSplit() As String = Nothing
        Dim slash As String = ""
        Dim Temp() As String
        Dim bPingMachine As Boolean

        ' Default taken from characters 8 to 18 of the file name (Mid is 1-based). An SDM SERIAL
        ' NO line overrides it, and a MODEL line does not reset it, so the value carries over to
        ' later records in the same file.
        slash = Mid(FileName, 8, 11)
        ' Dir returns "" when the file is absent, and the function then returns its default False.
        ' Drv is joined directly to FileName, so it must end with a path separator.
        If Dir(Drv & FileName, FileAttribute.Normal) <> "" Then
            Dim fs As New System.IO.StreamReader(Drv & FileName, System.Text.Encoding.Default)

            Try
                Dim str As String = fs.ReadLine

                ' ReadLine returns Nothing at end of file, which ends the loop.
                Do Until str Is Nothing
                    ' Temp(0) is a fixed-width label ending in a colon. After UCase it must match
                    ' a Case string exactly, spaces included.
                    Temp = Split(str, vbTab)
                    ' A line with no tab gives one element and goes to the Else branch, which pads
                    ' the record and may store it.
                    If Temp.Length > 1 Then
                        Select Case UCase(Temp(0))
                            ' A MODEL line starts a new record, so every accumulated field except
                            ' slash is cleared.
                            Case "MODEL        :"
                                smModel = Trim(Temp(1))
                                RecEnd = 0
                                smSerial = ""
                                smStationID = ""
                                smUserID = ""
                                smCalSerial = ""
                                smStartDateTime = ""
                                smGasName = ""
                                smGasCon = ""
                                smAfterCal = ""
                                smBumpBefore = ""
                                smPassFail = ""
                                smBeforeCal = ""
                                smFullScale = ""
                                smResultTime = ""
                                timeSep = ""
                            Case "SERIAL NO    :"
                                smSerial = Temp(1)
                                ' For this one model the serial keeps only its first 16
                                ' characters. A shorter value makes Substring throw, and the outer
                                ' Catch then stops reading the rest of the file.
                                If smModel = "CX-5" Then
                                    smSerial = smSerial.Substring(0, 16)
                                End If

                            Case "STATION ID   :"
                                smStationID = Temp(1)
                            Case "USER ID      :"
                                smUserID = Temp(1)
                            Case "SDM SERIAL NO:"
                                slash = Temp(1)
                            Case "DATE TIME    :"
                                ' Date and time come in separate tab fields and are joined with a
                                ' space. A text that does not parse becomes the 1900-01-01 Date
                                ' converted back to a string in the current culture, which
                                ' InsertData later reads with CDate. A line with fewer than three
                                ' fields throws and ends the file.
                                smCalSerial = Temp(1) & " " & Temp(2)
                                If Not IsDate(smCalSerial) Then
                                    smCalSerial = New Date(1900, 1, 1)
                                End If

                            Case "ITEM         :"
                                smStartDateTime = Temp(1)
                            ' RecEnd counts the label too: a label plus four gas cells gives 5.
                            ' smGasName keeps everything after the first tab, and csvSplit is
                            ' resized to the same length with empty cells.
                            Case "GAS NAME     :", "TEST TYPE    :"
                                RecEnd = Temp.Length

                                smGasName = Mid(str, InStr(str, vbTab) + 1)
                                ReDim csvSplit(Temp.Length - 1)
                                For W_Cnt = 1 To Temp.Length - 1
                                    csvSplit(W_Cnt) = ""
                                Next
                            Case "FULL SCALE   :"
                                ' The six-asterisk run is replaced first. Replacing five first
                                ' would turn "******" into "---*".
                                str = Replace(str, "******", "---")
                                str = Replace(str, "*****", "---")
                                smFullScale = Mid(str, InStr(str, vbTab) + 1)
                            Case "TEST GAS     :", "CAL GAS      :"

                                str = Replace(str, "******", "---")
                                str = Replace(str, "*****", "---")
                                smGasCon = Mid(str, InStr(str, vbTab) + 1)
                            ' Three labels share smAfterCal. csvSplit takes the raw Temp cells,
                            ' asterisks kept, because str has already been rewritten.
                            Case "TEST RESULT  :", "AFTER CAL    :", "PRE CAL      :"
                                str = Replace(str, "******", "---")
                                str = Replace(str, "*****", "---")
                                smAfterCal = Mid(str, InStr(str, vbTab) + 1)
                                ReDim csvSplit(Temp.Length - 1)
                                For W_Cnt = 1 To Temp.Length - 1
                                    csvSplit(W_Cnt) = Temp(W_Cnt)
                                Next
                            Case "BEFORE CAL   :"
                                str = Replace(str, "******", "---")
                                str = Replace(str, "*****", "---")
                                smBeforeCal = Mid(str, InStr(str, vbTab) + 1)
                            ' Builds one verdict per column. CAP, FLOW and TXER count as FAIL, and
                            ' so does PASS when the result cell in the same column was "*****" or
                            ' "******". csvSplit must have at least Temp.Length cells, or the
                            ' index throws and reading stops.
                            Case "PASS/FAIL?   :"
                                Dim pacf As String = ""
                                For W_Cnt = 1 To Temp.Length - 1 'TAB 数をカウント
                                    If Temp(W_Cnt) = "CAP" OrElse Temp(W_Cnt) = "FLOW" OrElse Temp(W_Cnt) = "TXER" OrElse (Temp(W_Cnt) = "PASS" AndAlso (csvSplit(W_Cnt) = "*****" Or csvSplit(W_Cnt) = "******")) Then
                                        pacf &= "FAIL" & vbTab
                                    Else
                                        pacf &= Temp(W_Cnt) & vbTab
                                    End If

                                Next
                                ' Example: columns PASS and PASS over results "12.0" and "*****"
                                ' give pacf "PASS\tFAIL\t", so the verdict is "PASS & FAIL". With
                                ' neither word present the verdict stays "" and the record is not
                                ' stored.
                                If InStr(pacf, "FAIL") > 0 And InStr(pacf, "PASS") > 0 Then
                                    smPassFail = "PASS & FAIL"
                                ElseIf InStr(pacf, "FAIL") > 0 Then
                                    smPassFail = "FAIL"
                                ElseIf InStr(pacf, "PASS") > 0 Then
                                    smPassFail = "PASS"
                                Else
                                    Debug.Print(pacf)
                                    smPassFail = ""
                                End If
                                str = Replace(str, "****", "---")
                                smBumpBefore = Mid(str, InStr(str, vbTab) + 1)
                            ' Up to five result-time lines are joined into one tab-separated
                            ' field. timeSep is empty for the first line, so there is no leading
                            ' tab. Two lines give "d1 t1\td2 t2".
                            Case "RESULT TIME1 :", "RESULT TIME2 :", "RESULT TIME3 :", "RESULT TIME4 :", "RESULT TIME5 :"
                                smResultTime &= timeSep & Temp(1) & " " & Temp(2)
                                timeSep = vbTab

                        End Select
                    Else
                        ' While the gas line had fewer than 7 fields, blank "   " cells are
                        ' appended so that each field splits into more columns. InsertData trims
                        ' these cells to empty strings. The cell count depends on the model, and
                        ' the padding repeats for every tab-less line of the record.
                        If RecEnd < 7 Then
                            If smModel = "CX-2" Then
                                ' Four extra cells for this model. smAfterCal is padded only when
                                ' smBeforeCal is non-empty, and that test happens before
                                ' smBeforeCal itself is padded.
                                smGasName &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "           ' CX-2
                                smGasCon &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                If smBeforeCal <> "" Then
                                    smAfterCal &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                End If
                                smBeforeCal &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smBumpBefore &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smFullScale &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smResultTime &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                            ElseIf smModel = "GP-03" Or smModel = "OX-03" Or smModel = "HS-03" Or smModel = "CO-03" Then
                                smGasName &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smGasCon &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smAfterCal &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                If smBeforeCal <> "" Then
                                    smBeforeCal &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                End If
                                smBumpBefore &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smFullScale &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                smResultTime &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                            ElseIf smModel = "GX-3R Pro" Then
                                ' With concentrations present, one cell is added to each field.
                                ' Without them, gas name and bump get four cells, and time, scale,
                                ' concentration and both calibration fields are replaced by six
                                ' blank cells.
                                If smGasCon <> "" Then
                                    smGasName &= vbTab & "   "
                                    smBumpBefore &= vbTab & "   "
                                    smFullScale &= vbTab & "   "
                                    smResultTime &= vbTab & "   "
                                    smGasCon &= vbTab & "   "
                                    smAfterCal &= vbTab & "   "
                                    If smBeforeCal <> "" Then
                                        smBeforeCal &= vbTab & "   "
                                    End If
                                Else
                                    smGasName &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smBumpBefore &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smResultTime = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smFullScale = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smGasCon = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smAfterCal = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smBeforeCal = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "

                                End If

                            ElseIf smModel = "GX-3R" Then
                                ' Same split as the branch above, but two cells are added when
                                ' concentrations are present.
                                If smGasCon <> "" Then
                                    smGasName &= vbTab & "   " & vbTab & "   "
                                    smBumpBefore &= vbTab & "   " & vbTab & "   "
                                    smFullScale &= vbTab & "   " & vbTab & "   "
                                    smResultTime &= vbTab & "   " & vbTab & "   "
                                    smGasCon &= vbTab & "   " & vbTab & "   "
                                    smAfterCal &= vbTab & "   " & vbTab & "   "
                                    If smBeforeCal <> "" Then
                                        smBeforeCal &= vbTab & "   " & vbTab & "   "
                                    End If
                                Else
                                    smGasName &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smBumpBefore &= vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smResultTime = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smFullScale = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smGasCon = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smAfterCal = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "
                                    smBeforeCal = "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   " & vbTab & "   "

                                End If
                            ElseIf smModel = "GX-2012" Then
                                ' One extra cell for each field.
                                smGasName &= vbTab & "   "
                                smGasCon &= vbTab & "   "
                                smAfterCal &= vbTab & "   "
                                If smBeforeCal <> "" Then
                                    smBeforeCal &= vbTab & "   "
                                End If
                                smBumpBefore &= vbTab & "   "
                                smFullScale &= vbTab & "   "
                                smResultTime &= vbTab & "   "
                            Else
                                ' InStr's position is treated as True when non-zero. If
                                ' concentration already holds three blank cells from an earlier
                                ' pass, gas name is cut back to its first cell plus three blanks
                                ' before two more are added. Example: "A\tB\tC\tD" becomes "A"
                                ' followed by five blank cells.
                                If InStr(smGasCon, vbTab & "   " & vbTab & "   " & vbTab & "   ") Then
                                    smGasName = Left(smGasName, InStr(smGasName, vbTab) - 1) & vbTab & "   " & vbTab & "   " & vbTab & "   "

                                End If
                                smGasName &= vbTab & "   " & vbTab & "   "
                                smGasCon &= vbTab & "   " & vbTab & "   "
                                smAfterCal &= vbTab & "   " & vbTab & "   "
                                If smBeforeCal <> "" Then
                                    smBeforeCal &= vbTab & "   " & vbTab & "   "
                                End If
                                smBumpBefore &= vbTab & "   " & vbTab & "   "
                                smFullScale &= vbTab & "   " & vbTab & "   "
                                smResultTime &= vbTab & "   " & vbTab & "   "
                            End If
                        End If

                        ' A record is stored once a verdict exists. Full scale and result time are
                        ' padded to at least seven cells: a two-cell value loops from 2 to 6 and
                        ' gains five cells.
                        If smPassFail <> "" Then
                            Dim spltTime() As String = Split(smFullScale, vbTab)
                            Dim spltResult() As String = Split(smResultTime, vbTab)
                            For W_Cnt = spltTime.Length To 6
                                smFullScale &= vbTab & "   "
                            Next
                            For W_Cnt = spltResult.Length To 6
                                smResultTime &= vbTab & "   "
                            Next
                            ' Passed by position: smCalSerial becomes TIMEDATE, smStartDateTime
                            ' ITEM, smAfterCal the BUMP_BEFORE columns, smBumpBefore the RESULT
                            ' columns, and slash SERIALSM. Further tab-less lines in the same
                            ' record call this again, and the duplicate check then stops a second
                            ' row.
                            bPingMachine = InsertData(smModel, _
                                                        smSerial, _
                                                        smStationID, _
                                                        smUserID, _
                                                        smCalSerial, _
                                                        smStartDateTime, _
                                                        smGasName, _
                                                        smGasCon, _
                                                        smAfterCal, _
                                                        smBumpBefore, _
                                                        smFullScale, _
                                                        smResultTime, _
                                                        slash, _
                                                        smPassFail, _
                                                        smBeforeCal)
                            ' True once any record of the file is newly inserted. Duplicates and
                            ' failed inserts do not change the result.
                            If bPingMachine Then
                                ReadLog = True
                            End If

                        End If

                    End If

                    str = fs.ReadLine()
                Loop
            Catch ex As Exception
                ' Any parse error ends reading of this file. Rows already inserted stay in the
                ' table.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Finally
                ' The reader is closed whether parsing finished or failed.
                fs.Close()
            End Try

        End If

    End Function


    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '...' SQL literal: it's becomes it''s.
    ''' </summary>
    Private Function SqlStr(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function


    ''' <summary>
    ''' Returns True only when a new row is committed. It returns False when a row with the same
    ''' serial, time and item already exists, or on any error, which rolls the transaction back.
    ''' </summary>
    Private Function InsertData( _
                                ByVal Md As String, _
                                ByVal Sno As String, _
                                ByVal sid As String, _
                                ByVal uid As String, _
                                ByVal Td As String, _
                                ByVal It As String, _
                                ByVal gas As String, _
                                ByVal con As String, _
                                ByVal bb As String, _
                                ByVal rs As String, _
                                ByVal fs As String, _
                                ByVal rt As String, _
                                ByVal Sm As String, _
                                ByVal Judge As String, _
                                ByVal bc As String _
                                ) As Boolean
        Dim strGas() As String
        Dim strCon() As String
        Dim strBumpBefore() As String
        Dim strResult() As String
        Dim strBeforeCal() As String
        Dim strFullScale() As String
        Dim strResultTime() As String
        Dim dbCon As General.OleDbCon = Nothing
        Dim rtn As Boolean = False
        Dim w_max As Integer                                  'ワークカウンタ
        Dim Cmd As String
        Dim w_cnt As Object
        Try
            ' A connection is opened for each call and released in Finally.
            dbCon = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Cmd = "SELECT * FROM USB "
            Cmd &= " WHERE SERIALNO = '" & SqlStr(Sno) & "'"
            ' Td is read with CDate and written in the sortable "s" pattern with the T replaced by
            ' a space, so it forms a #...# date literal for the lookup.
            Cmd &= " AND TIMEDATE = #" & Format(CDate(Td), "s").Replace("T", " ") & "#"
            Cmd &= " AND ITEM = '" & SqlStr(It) & "'"
            ' The insert runs only when this lookup's scalar result equals 0.
            If dbCon.SelectSqlScalar(Cmd) = 0 Then
                dbCon.BeginTrans()


                'Max SEQNO(Primary Key)をさがす
                Cmd = "SELECT MAX(SEQNO)+1 AS NEW_SAMPLE_NO FROM USB"
                ' MAX(SEQNO)+1 is NULL on an empty table, which gives 1. Otherwise a maximum of 41
                ' gives 42.
                w_cnt = dbCon.SelectSqlScalar(Cmd)
                If w_cnt Is DBNull.Value Then
                    w_max = 1
                Else
                    w_max = w_cnt
                End If

                ' Each tab-joined field becomes per-gas cells. Split of "" still yields one empty
                ' cell.
                strGas = Split(gas, vbTab)
                strCon = Split(con, vbTab)
                strBumpBefore = Split(bb, vbTab)
                strResult = Split(rs, vbTab)
                strBeforeCal = Split(bc, vbTab)
                strFullScale = Split(fs, vbTab)
                strResultTime = Split(rt, vbTab)


                ' 7 fixed columns plus six groups of 7 plus 3 trailing columns make 52. The VALUES
                ' list matches that count only when strGas has exactly six cells; any other count
                ' makes the statement fail and roll back.
                Cmd = "INSERT INTO USB (SEQNO, MODEL, SERIALNO, STATIONID, USERID, TIMEDATE, ITEM,"
                Cmd &= " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1, CAL_BEFORE1, FULLSCALE1, RESULTTIME1,"
                Cmd &= " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2, CAL_BEFORE2, FULLSCALE2, RESULTTIME2,"
                Cmd &= " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3, CAL_BEFORE3, FULLSCALE3, RESULTTIME3,"
                Cmd &= " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4, CAL_BEFORE4, FULLSCALE4, RESULTTIME4,"
                Cmd &= " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5, CAL_BEFORE5, FULLSCALE5, RESULTTIME5,"
                Cmd &= " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6, CAL_BEFORE6, FULLSCALE6, RESULTTIME6,"
                Cmd &= " SERIALSM, CDATE, JUDGE"
                Cmd &= ") VALUES ("
                Cmd &= "" & w_max & ","
                Cmd &= "'" & SqlStr(Md) & "',"
                Cmd &= "'" & SqlStr(Sno) & "',"
                Cmd &= "'" & SqlStr(sid) & "',"
                Cmd &= "'" & SqlStr(uid) & "',"
                ' Td goes in as text between # marks, without the reformatting used in the lookup.
                Cmd &= "#" & Td & "#,"
                Cmd &= "'" & SqlStr(It) & "',"
                ' Every array is indexed by the gas cell position, so any field with fewer cells
                ' than strGas throws here. ReadLog's padding keeps these lengths aligned.
                For cont As Integer = 0 To strGas.Length - 1
                    Cmd &= "'" & SqlStr(Trim(strGas(cont))) & "',"
                    Cmd &= "'" & SqlStr(Trim(strCon(cont))) & "',"
                    Cmd &= "'" & SqlStr(Trim(strBumpBefore(cont))) & "',"
                    Cmd &= "'" & SqlStr(Trim(strResult(cont))) & "',"
                    ' When there is no before-calibration text at all, each CAL_BEFORE column gets
                    ' NULL and strBeforeCal is not indexed.
                    If bc = "" Then
                        Cmd &= "NULL,"
                    Else
                        Cmd &= "'" & SqlStr(Trim(strBeforeCal(cont))) & "',"
                    End If
                    Cmd &= "'" & SqlStr(Trim(strFullScale(cont))) & "',"
                    Cmd &= "'" & SqlStr(Trim(strResultTime(cont))) & "',"
                Next


                Cmd &= "'" & SqlStr(Sm) & "',"
                ' CDATE records the local time of insertion.
                Cmd &= "#" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "#,"
                Cmd &= "'" & SqlStr(Judge) & "')"
                dbCon.ExecuteSql(Cmd)
                dbCon.CommitTrans()
                rtn = True
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            ' Any failure undoes the transaction, and rtn stays False.
            dbCon.RollbackTrans()
        Finally
            If Not dbCon Is Nothing Then dbCon.Disconnect()
        End Try

        Return rtn

    End Function

    ''' <summary>
    ''' Subtracts each character code from 0 and keeps the low byte, which is the two's complement
    ''' of the byte sum. Example: "AB" sums to 131, and -131 And 255 gives 125 (hex 7D). strCmd is
    ''' not modified.
    ''' </summary>
    Public Function CalcSum(ByRef strCmd As String) As Integer
        Dim io As Integer
        Dim buf As Integer

        buf = 0
        For io = 0 To strCmd.Length - 1
            buf = buf - Asc(strCmd(io))
        Next io
        buf = buf And 255

        CalcSum = buf


    End Function


    ''' <summary>
    ''' Drops the first 10 and last 4 characters. In PingSDM's frames these are STX, four digits and
    ''' "XX,R,", and ETX, two hex digits and EOT. A 20-character reply yields 6 characters; 14 or
    ''' fewer yields "".
    ''' </summary>
    Public Function GetCmdData(ByRef strCmd As String) As String
        If strCmd.Length > 14 Then
            GetCmdData = strCmd.Substring(10, strCmd.Length - 14)
        Else
            GetCmdData = ""
        End If
    End Function

    ''' <summary>
    ''' Sends strCmd as Shift-JIS bytes, then polls every 10 ms and appends ASCII-decoded chunks
    ''' until a chunk contains EOT. Returns True with the collected text, or False with strRecvData
    ''' cleared.
    ''' </summary>
    Public Function SendCommand(ByRef objSck As TcpClient, ByVal strCmd As String, ByRef strRecvData As String, ByVal ip As String) As Boolean

        Dim ns As NetworkStream
        Dim bin() As Byte
        Dim sss As New System.Diagnostics.Stopwatch
        Dim cntr As Integer
        Dim rtn As Boolean = False
        Dim iMarker As Integer
        Dim strRecvBuf As String
        Dim ComPath As String               'CSV
        Dim obFileComm As FileStream = Nothing
        Dim objWrite As StreamWriter = Nothing
        Dim ComPath2 As String               'CSV
        Dim obFileRet As FileStream = Nothing
        Dim objWriteRet As StreamWriter = Nothing


        strRecvData = ""

        ns = objSck.GetStream
        bin = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetBytes(strCmd)
        ns.Write(bin, 0, bin.GetLength(0))
        If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
            Try
                ' Log path is StartupDirectory\log\SDM plus ip plus "Command" plus yyyyMMdd plus
                ' ".log", one file per address per day. Logging errors are swallowed so the
                ' exchange goes on.
                ComPath = StartupDirectory & "\log\SDM" & ip & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                obFileComm = New FileStream(ComPath, FileMode.Append)
                objWrite = New StreamWriter(obFileComm, System.Text.Encoding.Default)
                objWrite.WriteLine(Format(Now, "HH:mm:ss.ff") & " > " & ReplaceEscStr(strCmd))
                objWrite.Close()
                objWrite = Nothing
                obFileComm = Nothing
            Catch ex As Exception

            End Try
        End If

        cntr = 0
        sss.Start()
        ' The stopwatch is reset after each chunk, so 5000 ms is the longest silence allowed, not
        ' the total wait.
        Do Until sss.ElapsedMilliseconds >= 5000
            If objSck.Available > 0 Then
                ' The buffer is sized to the bytes available at this moment.
                Dim tmp(objSck.Available - 1) As Byte
                ns.Read(tmp, 0, tmp.GetLength(0))
                strRecvBuf = System.Text.Encoding.ASCII.GetString(tmp)
                strRecvData &= strRecvBuf

                ' EOT is searched for only in the newest chunk.
                iMarker = InStr(strRecvBuf, EOT)
                If iMarker > 0 Then
                    rtn = True
                    Exit Do
                End If
                cntr = 0
                sss.Reset()
            End If
            Threading.Thread.Sleep(10)
            cntr += 10
        Loop

        ' A reply without EOT is cleared, so callers never receive partial text.
        If rtn = False Then
            strRecvData = ""
        End If

        If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
            Try
                ' The reply goes to the same daily file as the command, marked "<" instead of ">".
                ComPath2 = StartupDirectory & "\log\SDM" & ip & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                obFileRet = New FileStream(ComPath2, FileMode.Append)
                objWriteRet = New StreamWriter(obFileRet, System.Text.Encoding.Default)
                objWriteRet.WriteLine(Format(Now, "HH:mm:ss.ff") & " < " & ReplaceEscStr(strRecvData))
                objWriteRet.Close()
                objWriteRet = Nothing
                obFileRet = Nothing
            Catch ex As Exception

            End Try
        End If

        SendCommand = rtn

    End Function

    ''' <summary>
    ''' Does nothing for Nothing. Otherwise it closes a connected client and clears the caller's
    ''' variable through ByRef.
    ''' </summary>
    Public Sub SockSafeClose(ByRef objSck As TcpClient)

        If Not (objSck Is Nothing) Then
            If objSck.Connected Then
                objSck.Close()
            End If
            objSck = Nothing
        End If

    End Sub

    ''' <summary>
    ''' PingSDM returns SystemError, Unreachable, Timeout or UnknownError from the ping step,
    ''' otherwise NotSdm or IsSdm. None and PingSuccess are only starting values there.
    ''' </summary>
    Public Enum PingSdmStatus As Integer
        None
        IsSdm
        NotSdm
        PingSuccess
        Unreachable
        Timeout
        UnknownError
        SystemError
    End Enum

    ''' <summary>
    ''' Any value outside the enum gives "".
    ''' </summary>
    Public Function PingSdmMsg(ByVal reason As PingSdmStatus) As String
        Select Case reason

            Case PingSdmStatus.None
                PingSdmMsg = "None"

            Case PingSdmStatus.IsSdm
                PingSdmMsg = "Is SDM"

            Case PingSdmStatus.NotSdm
                PingSdmMsg = "Not SDM"

            Case PingSdmStatus.PingSuccess
                PingSdmMsg = "Ping Success"

            Case PingSdmStatus.SystemError
                PingSdmMsg = "System Error"

            Case PingSdmStatus.Timeout
                PingSdmMsg = "Timeout"

            Case PingSdmStatus.UnknownError
                PingSdmMsg = "Unknown Error"

            Case PingSdmStatus.Unreachable
                PingSdmMsg = "Unreachable"

            Case Else
                PingSdmMsg = ""

        End Select

    End Function

    ''' <summary>
    ''' After a successful ping, sends an identification command and, if the reply payload holds the
    ''' expected model text, a second command whose reply supplies tmpSno. A socket created here is
    ''' closed before returning; a socket passed in by the caller is left open.
    ''' </summary>
    Public Function PingSDM(ByVal IP As String, ByRef tmpSno As String, Optional ByRef objSck As TcpClient = Nothing) As PingSdmStatus

        Dim objPing As System.Net.NetworkInformation.Ping
        Dim PingReply As PingReply
        Dim rtn As Boolean = False
        Dim port As Integer = -1
        Dim bCreatedSck As Boolean
        Dim PingSTts As PingSdmStatus = PingSdmStatus.None
        Dim strCmd As String
        Dim strBuf As String

        Try
            objPing = New System.Net.NetworkInformation.Ping
            PingReply = objPing.Send(IP)

            ' Success moves on to the TCP check. The other ping statuses are returned as they are.
            Select Case PingReply.Status
                Case IPStatus.Success
                    rtn = True
                    PingSTts = PingSdmStatus.PingSuccess
                Case IPStatus.DestinationHostUnreachable
                    PingSTts = PingSdmStatus.Unreachable
                Case IPStatus.TimedOut
                    PingSTts = PingSdmStatus.Timeout
                Case Else
                    PingSTts = PingSdmStatus.UnknownError
            End Select

        Catch ex As Exception
            PingSTts = PingSdmStatus.SystemError
        End Try

        If PingSTts = PingSdmStatus.PingSuccess Then

            ' From here any failed send, unexpected reply or logged exception leaves NotSdm.
            PingSTts = PingSdmStatus.NotSdm

            If objSck Is Nothing Then
                objSck = New TcpClient
                bCreatedSck = True
            Else
                bCreatedSck = False
            End If
            Try
                objSck.Connect(IP, mdlSMUSBVIEW.LANPORT)
                ' Frame example: the checksum of STX through ETX goes through Hex and is padded to
                ' two digits, so a sum of 10 gives "0A", and EOT ends the frame.
                strCmd = STX & "0000R2,R," & ETX
                strBuf = Hex(CalcSum(strCmd))
                strBuf = strBuf.PadLeft(2, "0"c)
                strCmd &= strBuf & EOT
                rtn = SendCommand(objSck, strCmd, strBuf, IP)
                If rtn Then
                    ' InStr's position is treated as True when non-zero. GetCmdData strips the
                    ' framing before the search.
                    If InStr(GetCmdData(strBuf), "SDM-3R") Then
                        PingSTts = PingSdmStatus.IsSdm
                        strCmd = STX & "0000IN,R," & ETX
                        strBuf = Hex(CalcSum(strCmd))
                        strBuf = strBuf.PadLeft(2, "0"c)
                        strCmd &= strBuf & EOT
                        rtn = SendCommand(objSck, strCmd, strBuf, IP)
                        If Not rtn Then
                        Else
                            ' Takes 20 characters from index 10 of the raw reply. A reply shorter
                            ' than 30 characters throws and is logged, and the status stays IsSdm.
                            tmpSno = strBuf.Substring(10, 20)
                        End If
                    End If
                End If

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Finally
                If bCreatedSck Then
                    SockSafeClose(objSck)
                End If
            End Try

        End If

        PingSDM = PingSTts


    End Function

    ''' <summary>
    ''' Held while the device list and its registry keys are read: Mono's registry fails a key that
    ''' another thread opens while one thread closes it, and every cradle's polling reads them.
    ''' </summary>
    Friend ReadOnly UsbRegistryLock As New Object

    ''' <summary>
    ''' The Dependent paths WMI's Win32_USBControllerDevice gives for the USB devices present, e.g.
    ''' \\PC\root\cimv2:Win32_PnPEntity.DeviceID="USB\\VID_23B1&amp;PID_0003\\XYZ1". Where WMI can't be
    ''' had (Mono), the same paths are made from the device keys under HKLM\SYSTEM\CurrentControlSet\Enum.
    ''' Callers read the keys under UsbRegistryLock.
    ''' </summary>
    Friend Function UsbDependents() As List(Of String)
        Dim list As New List(Of String)
        Try
            ' Each association gives one Dependent path string.
            For Each mo As Management.ManagementObject In New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice").Get()
                list.Add(CStr(mo("Dependent")))
            Next
        Catch ex As NotImplementedException
            ' FTDIBUS devices are listed before USB ones. The "\\" is two literal backslashes,
            ' because VB strings do not escape, which matches the escaped form inside WMI paths.
            ' Entries lack WMI's machine and namespace prefix.
            For Each bus As String In New String() {"FTDIBUS", "USB"}
                Dim busKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Enum\" & bus)
                ' A bus without an Enum key is skipped.
                If busKey Is Nothing Then Continue For
                For Each dev As String In busKey.GetSubKeyNames()
                    For Each inst As String In busKey.OpenSubKey(dev).GetSubKeyNames()
                        list.Add("Win32_PnPEntity.DeviceID=""" & bus & "\\" & dev & "\\" & inst & """")
                    Next
                Next
                busKey.Close()
            Next
        End Try
        Return list
    End Function

End Module
