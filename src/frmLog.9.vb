' Fills the log screen's detail header (lhdHeader) and its sensor ListView for the history entry
' the user has selected in the tree (tvwHistory) and the list (lvwHistory). The code first turns a
' segment of the selected tree node's path into a local type code by matching it against localized
' message texts. That code then picks which header table is read, which panels of lhdHeader are
' shown, how the per-sensor query is built, which columns are created and how each row is
' formatted. It works in two database passes over one OleDbCon connection: a single header row,
' then one row per enabled gas channel built with UNION ALL. The header pass must come first,
' because the type 1 trend-file path, ModelNo and the sample count and interval text boxes that
' later steps read are filled from it. After the rows are added, a few model- and label-specific
' row adjustments run, the columns are auto-sized and mnuHeaderSetup is called; the connection is
' closed in Finally whether or not an exception escapes.
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Private Sub RefreshHistoryDetail()

        Dim ProcessError As Boolean = False
        Dim RelNo As Integer
        Dim ModelNo As Integer

        Dim LogTypeFileName As String

        '選択されているツリーの種類を調べる
        Dim LogType As Integer
        Dim CalDate As Date
        Dim CalDateStr As String = ""
        ' Reading FullPath here requires a selected tree node, because a Nothing SelectedNode
        ' throws before any of the header is reset.
        Dim NodePath As String = tvwHistory.SelectedNode.FullPath
        Dim Model As String
        Dim GeneralJudge As String

        'データベースオブジェクトの定義
        Dim Sql As String

        Dim Reader As System.Data.Common.DbDataReader

        Dim tmpStr As String
        ' Although the name says double, this is a Single; the calibration branch fills it with
        ' threshold values where DBNull becomes -101.
        Dim dblData As Single
        Dim intJudgeVal As Integer
        Dim i As Short
        Dim intGas As Integer

        Dim itmMyListItem As System.Windows.Forms.ListViewItem
        Dim strMyContec As String
        Dim lvSub As System.Windows.Forms.ListViewItem.ListViewSubItem

        Dim intFile As Integer
        Dim intRecordCount As Integer
        Dim sngTrendData As Single
        ' Holds the first argument passed to catData and UnitStr for calibration rows, chosen per
        ' row from the LUNCHBREAK column (0, 1, 2 give -173, -174, -175).
        Dim ProcessErrorSts As Short
        Dim intProcessErr As Integer
        ' Upper detection limit per sensor row, where DBNull becomes -101; it is passed as the
        ' last argument of CheckGasFullScale_ and MinusOverCheck for types 1, 4 and 7.
        Dim fslimit As Single
        Dim strIRHIFS As String
        ' Despite the str prefix, this is an Integer that carries the RATIO column (or 0) into
        ' every catFS, catData and UnitStr call for the current row.
        Dim strIRHICHG As Integer

        Dim logFile As String '更新してしまったデータを保管するテーブル
        ' Every control and property written below with a leading dot belongs to lhdHeader, so the
        ' detail header object is the shared state that this routine fills.
        With lhdHeader

            'ヘッダーの内容を消去
            For intGas = 0 To 6
                ' Slots 0 to 6 of Warning and Alarm are blanked first, so even a type that exits
                ' early does not show the previous entry's values.
                .Warning(intGas) = ""
                .Alarm(intGas) = ""
            Next intGas

            ' The default print state: the detail print button is hidden and the plain print
            ' button is shown; the type cases below set pnlPrint and btnPrint.Enabled as each type
            ' needs.
            .btnPrintDetail.Visible = False
            .btnPrint.Visible = True

            ' Reset on every refresh, before the type is known.
            .SdmUsb = 0

            ' The segment that identifies the log type sits at a different depth depending on
            ' rdbType. Trace with the option checked: for "A\1\x.log", InStrRev finds the last "\"
            ' at position 4, Substring(0, 3) gives "A\1", then Mid from one past the "\" at
            ' position 2 gives "1". Unchecked: for "A\x.log", InStrRev gives 2, and Substring(2)
            ' (0-based) gives "x.log". A path with no "\" makes InStrRev return 0, so in the
            ' checked case Substring gets a length of -1 and throws.
            If rdbType.Checked Then
                'ログファイルを含む場合の処理

                'ログファイル名の最後の"\"の前を切り出す（（末尾に\が存在する場合 例）xxxx\1\yyyy.log）
                LogTypeFileName = NodePath.Substring(0, InStrRev(NodePath, "\") - 1)

                'その文字列から"\"より前の文字列を削除　例）xxxx\1\yyyy.log　のとき「1\yyyy.log」を削除
                LogTypeFileName = Mid(LogTypeFileName, InStrRev(LogTypeFileName, "\") + 1)
            Else
                '末尾の文字列から"\"より前の文字列を削除　例）xxxx\yyyy.log　のときyyyy.logを取得
                LogTypeFileName = NodePath.Substring(InStrRev(NodePath, "\"))
            End If

            ' The segment is compared with localized message texts, not fixed strings, so matching
            ' depends on the current message language. Three matches leave the routine before any
            ' database work. An unmatched name leaves LogType at 0, which matches none of the
            ' query cases below.
            Select Case LogTypeFileName

                Case g_ClsAppMessage.GetMessage("String061")
                    ' Each local code set in these Case lines is read again by every later Select
                    ' Case; codes 1, 2, 4, 5, 6, 7, 8 and 9 are used, and 3 is not assigned here.
                    LogType = 4

                Case g_ClsAppMessage.GetMessage("String062")
                    LogType = 1

                Case g_ClsAppMessage.GetMessage("String063")
                    LogType = 2

                Case g_ClsAppMessage.GetMessage("String064")
                    LogType = 6

                Case g_ClsAppMessage.GetMessage("String065")
                    Exit Sub
                Case g_ClsAppMessage.GetMessage("String233")
                    Exit Sub
                Case g_ClsAppMessage.GetMessage("String234")
                    Exit Sub
                Case g_ClsAppMessage.GetMessage("String066")
                    LogType = 5

                Case g_ClsAppMessage.GetMessage("String069")
                    LogType = 7

                Case g_ClsAppMessage.GetMessage("String070")
                    LogType = 8

                Case g_ClsAppMessage.GetMessage("String080")
                    LogType = 9

            End Select

            'データベース接続

            RelNo = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text

            ' The second column of the selected row is copied into logFile, which nothing below
            ' reads again.
            logFile = lvwHistory.SelectedItems(0).SubItems(1).Text

            ' Overwritten later for type 2 by the CAL_DATE_PC column of CHISTORY, which is then
            ' used to look up ALARM_CHECK.
            CalDateStr = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
            ' This list-column date is used only for types 4 and 7; all other types replace
            ' CalDate with LOG_DATE from the header row, and type 2 hands that value to
            ' lhdHeader.CalDate.
            CalDate = CDate(lvwHistory.SelectedItems(0).SubItems(5).Text)
            ' The model text compared below against fixed model strings controls the ratio value,
            ' the trend record count and the final row merge.
            Model = lvwHistory.SelectedItems(0).SubItems(4).Text
            ' Copied to lhdHeader.GeneralJudge only for type 2.
            GeneralJudge = lvwHistory.SelectedItems(0).SubItems(6).Text

            ' The connection is created inside Try so that Finally can close it; if the
            ' constructor itself throws, oleDb is still Nothing and Finally skips Disconnect.
            ' There is no Catch, so any failure below reaches the caller after cleanup.
            Dim oleDb As General.OleDbCon = Nothing

            Try
                oleDb = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

                Sql = ""

                ' The header query per type: types 1, 4, 7, 8 and 9 read LOG_HEAD by SEQNO, type 2
                ' reads CHISTORY, type 6 reads BUMP, and type 5 reads IDS by ID with its columns
                ' aliased to the same SERIALNO, STATIONID, USERID and LOG_DATE names, so the
                ' shared field code below works for every type.
                Select Case LogType
                    ' Brackets around INTERVAL, NAMES and LAST quote the column names for the
                    ' database engine.
                    Case 1, 4, 7, 8, 9
                        Sql = "SELECT"
                        Sql = Sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE,"
                        Sql = Sql & " DCOUNT, [INTERVAL], FOLDERID, [NAMES], [LAST], A1H"
                        Sql = Sql & " FROM LOG_HEAD"
                        Sql = Sql & " WHERE SEQNO = " & RelNo

                    Case 2
                        Sql = "SELECT"
                        Sql = Sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE, RELNO, CAL_DATE_PC"
                        Sql = Sql & " FROM CHISTORY"
                        Sql = Sql & " WHERE SEQNO = " & RelNo

                    Case 6
                        Sql = "SELECT"
                        Sql = Sql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE"
                        Sql = Sql & " FROM BUMP"
                        Sql = Sql & " WHERE SEQNO = " & RelNo

                    ' STATION and USER are renamed with AS so that the common STATIONID and USERID
                    ' lookups below find them.
                    Case 5
                        Sql = "SELECT"
                        Sql = Sql & " SERIALNO, STATION AS STATIONID, USER AS USERID, LOAD_DATE AS LOG_DATE, [NOTE], OPERATOR"
                        Sql = Sql & " FROM IDS "
                        Sql = Sql & " WHERE ID = " & RelNo

                End Select

                ' Chooses the label beside the date field; type 5 and any unmatched type fall to
                ' the last branch.
                If LogType = 1 Then
                    lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String106")
                ElseIf LogType = 4 Or LogType = 7 Then
                    lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String107")
                ElseIf LogType = 2 Or LogType = 6 Or LogType = 8 Or LogType = 9 Then
                    lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String108")
                Else
                    lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String068")
                End If

                '実行
                Reader = oleDb.SelectSql(Sql)

                ' Moves to the first row; the GetValue calls that follow assume the header row
                ' exists.
                Reader.Read()

                tmpStr = ""

                ' For type 1 the trend-file path is built now, while the header row is still open,
                ' because the per-sensor loop opens that file after this reader has been closed
                ' and reused.
                If LogType = 1 Then

                    ' DBNull2Zero turns a missing A1H into 0, so ModelNo is 0 unless the header
                    ' stores a value; for types 4 and 7 it is read again below and decides the
                    ' last column title.
                    ModelNo = g_ClsStringHandler.DBNull2Zero(Reader.GetValue(Reader.GetOrdinal("A1H")))

                    Dim folderIndex, namesIndex As Integer
                    Dim strFolderId, strName As String
                    Dim strserial As String

                    folderIndex = Reader.GetOrdinal("FOLDERID")
                    namesIndex = Reader.GetOrdinal("NAMES")
                    strFolderId = Reader.GetValue(folderIndex)
                    strName = Reader.GetValue(namesIndex)
                    strserial = Reader.GetValue(Reader.GetOrdinal("SERIALNO"))
                    ' The path is assembled from the base name of the data file, "_Trend\", the
                    ' sanitized serial, the SwitchRL form of the folder ID, and the sanitized name
                    ' plus ".Dat". For example, base B, serial S1, folder F and name N give
                    ' B_Trend\S1\SwitchRL(F)\N.Dat.
                    tmpStr = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(strserial)) & "\" & g_ClsOther.SwitchRL(strFolderId) & "\" & modTrendFile.ValideName(strName) & ".Dat"

                End If

                'LOG_HEADテーブル

                .txtSerialNo.Text = Reader.GetValue(Reader.GetOrdinal("SERIALNO"))
                ' DBNull2NullStr keeps a missing station or user from failing the text assignment,
                ' but SERIALNO on the line above is assigned without that guard.
                .txtStationID.Text = g_ClsStringHandler.DBNull2NullStr(Reader.GetValue(Reader.GetOrdinal("STATIONID")))
                .txtUserID.Text = g_ClsStringHandler.DBNull2NullStr(Reader.GetValue(Reader.GetOrdinal("USERID")))

                ' Types 4 and 7 show a range: when LAST differs from the fixed placeholder date
                ' the text reads "start to last", otherwise it ends with " to " and no end date.
                ' Dates use the general ("G") format of the current culture.
                If LogType = 4 Or LogType = 7 Then
                    ModelNo = g_ClsStringHandler.DBNull2Zero(Reader.GetValue(Reader.GetOrdinal("A1H")))
                    If Reader.GetValue(Reader.GetOrdinal("LAST")) <> #1/1/1900# Then
                        .txtDateTime.Text = Format(Reader.GetValue(Reader.GetOrdinal("LOG_DATE")), "G") & " to " & _
                                   Format(Reader.GetValue(Reader.GetOrdinal("LAST")), "G")
                    Else
                        .txtDateTime.Text = Format(Reader.GetValue(Reader.GetOrdinal("LOG_DATE")), "G") & " to "
                    End If
                Else
                    ' LOG_DATE replaces the list-column date here, so for type 2 the header and
                    ' lhdHeader.CalDate reflect the database value.
                    CalDate = CType(Reader.GetValue(Reader.GetOrdinal("LOG_DATE")), Date)
                    .txtDateTime.Text = Format(CalDate, "G")
                End If

                'タイプ別処理
                Select Case LogType

                    ' Types 1 and 4 show the trend panel with both sample count and interval; the
                    ' count and interval text written here is later parsed back as numbers by the
                    ' type 1 detail branch.
                    Case 1, 4
                        .pnlOperator.Visible = False
                        .pnlPrint.Visible = False
                        .pnlHistoryDetailTrend.Visible = True

                        .lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String113")
                        .txtSampleCount.Text = Reader.GetValue(Reader.GetOrdinal("DCOUNT"))
                        .lblSampleCount.Visible = True
                        .txtSampleCount.Visible = True
                        .txtSampleInterval.Text = Reader.GetValue(Reader.GetOrdinal("INTERVAL"))
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True

                    ' Type 7 shows the interval but hides the count, and sets lhdHeader.LogType to
                    ' 2. The header's code numbering differs from this routine's local LogType, so
                    ' the two must not be mixed up.
                    Case 7
                        .pnlOperator.Visible = False
                        .pnlPrint.Visible = True
                        .btnPrint.Enabled = True
                        ' Header codes set in this block: 7 becomes 2, 8 becomes 3, 9 becomes 4, 2
                        ' becomes 0 and 6 becomes 1; types 1, 4 and 5 leave the header's previous
                        ' value.
                        .LogType = 2

                        .pnlHistoryDetailTrend.Visible = True
                        .lblSampleCount.Visible = False
                        .txtSampleCount.Visible = False
                        .lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String110")
                        .txtSampleInterval.Text = Reader.GetValue(Reader.GetOrdinal("INTERVAL"))
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True

                    ' A snapshot type: no trend panel, print enabled, the sensor list shown.
                    Case 8

                        .pnlOperator.Visible = False
                        .pnlPrint.Visible = True
                        .btnPrint.Enabled = True
                        .LogType = 3

                        .pnlHistoryDetailTrend.Visible = False
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True


                    ' Leak type; its detail query reads only the gas 4 columns of LEAK.
                    Case 9
                        .pnlOperator.Visible = False
                        .pnlPrint.Visible = True
                        .btnPrint.Enabled = True
                        .LogType = 4

                        .pnlHistoryDetailTrend.Visible = False
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True

                    ' Calibration type: besides the print settings it passes RELNO, SEQNO,
                    ' GeneralJudge and CalDate to lhdHeader. The certificate button starts enabled
                    ' here and can be disabled again by error rows in the detail loop.
                    Case 2

                        .pnlOperator.Visible = False
                        .pnlHistoryDetailTrend.Visible = False
                        .pnlPrint.Visible = True
                        .btnPrint.Enabled = True
                        .LogType = 0
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True
                        .btnCertificate.Enabled = True

                        ' The RELNO column of CHISTORY (the LOG_HEAD key joined later), not the
                        ' local RelNo, which holds this history row's SEQNO.
                        .RELNO = Reader.GetValue(Reader.GetOrdinal("RELNO"))
                        .SEQNO = CInt(RelNo)
                        .GeneralJudge = GeneralJudge
                        .CalDate = CalDate
                        Dim seriaNo As String
                        '校正日時
                        CalDateStr = Reader.GetValue(Reader.GetOrdinal("CAL_DATE_PC"))

                        'AlarmCheckテーブルのデータから判定を画面に設定する
                        seriaNo = Reader.GetValue(Reader.GetOrdinal("SERIALNO"))

                        Dim readerAlarm As System.Data.Common.DbDataReader

                        ' Looks up the alarm-check row for the same serial and calibration time.
                        ' Single quotes in the serial are doubled (O'Neil becomes O''Neil) to stay
                        ' inside the string literal, and the date is written in LocaleDateFormat
                        ' between # delimiters, the date literal syntax of the OLE DB engine in
                        ' use.
                        Sql = " SELECT LIGHT, BUZZER FROM ALARM_CHECK " & _
                              "WHERE SERIALNO = '" & Replace(seriaNo, "'", "''") & "' AND DATE_PC = #" & Format(CDate(CalDateStr), LocaleDateFormat) & "#"
                        'データ検索
                        readerAlarm = oleDb.SelectSql(Sql)

                        ' With a row, each of the two flags becomes PASS when true and FAIL
                        ' otherwise; with no matching row both show "*****".
                        If readerAlarm.Read = True Then
                            .AlarmJudge = IIf(readerAlarm.GetValue(0), "PASS", "FAIL")
                            .BuzzerJudge = IIf(readerAlarm.GetValue(1), "PASS", "FAIL")
                        Else
                            .AlarmJudge = "*****"
                            .BuzzerJudge = "*****"
                        End If
                        ' The second reader is closed before the main header reader is closed
                        ' below.
                        readerAlarm.Close()

                        'ﾚｺｰﾄﾞｾｯﾄ終了

                    Case 6
                        ' Bump type: the same print settings as the other printable types, with
                        ' header code 1.
                        .pnlOperator.Visible = False
                        .pnlHistoryDetailTrend.Visible = False
                        .pnlPrint.Visible = True
                        .btnPrint.Enabled = True
                        .LogType = 1
                        .txtMemo.Visible = False
                        .lvwSensor.Visible = True

                    ' The IDS type has no sensor rows: the list becomes a single wide column and
                    ' is hidden, the note text goes to txtMemo, and the whole second pass is
                    ' skipped by the LogType <> 5 test below.
                    Case 5
                        .pnlPrint.Visible = False
                        .pnlHistoryDetailTrend.Visible = False
                        .pnlOperator.Visible = True

                        .txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(Reader.GetValue(Reader.GetOrdinal("OPERATOR")))
                        tmpStr = g_ClsStringHandler.DBNull2NullStr(Reader.GetValue(Reader.GetOrdinal("NOTE")))
                        ' tmpStr already holds the note, so the reader can be closed before the
                        ' controls are rebuilt.
                        Reader.Close()

                        .lvwSensor.Clear()
                        ' The 500-pixel width lasts only until the auto-size loop near the end
                        ' resets every column.
                        .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 500, HorizontalAlignment.Center)

                        ' txtMemo and lvwSensor are toggled as a pair, so only one of them is
                        ' visible for this type.
                        .txtMemo.Visible = True
                        .lvwSensor.Visible = False
                        .txtMemo.Text = tmpStr

                End Select

                'クローズ
                Reader.Close()
                'レコードセット作成

                If LogType <> 5 Then

                    ' Each case builds a query whose rows all share the column aliases read by the
                    ' loop below, so the loop can use one set of ordinals whatever branch produced
                    ' the row.
                    Select Case LogType

                        ' Types 4 and 7 read per-gas summary values (average, minimum, maximum and
                        ' their dates, thresholds, STEL, TWA) from the same LOG_HEAD row.
                        Case 4, 7
                            Dim strIRHICHGBefore As String = ""
                            Sql = ""
                            For intGas = 1 To 6
                                ' The separator is empty on the first pass and " UNION ALL "
                                ' afterwards, so six SELECTs are joined with five separators and
                                ' no leading one.
                                Sql = Sql & strIRHICHGBefore
                                Sql = Sql & "SELECT"
                                Sql = Sql & " GAS" & CStr(intGas) & "NAME AS SENSOR ,"                 'センサー
                                Sql = Sql & " GAS" & CStr(intGas) & "FULL AS FULLSCALE ,"           'フルスケール
                                Sql = Sql & " GAS" & CStr(intGas) & "UPPERLIMIT AS UPPERLIMIT ,"    '検知範囲上限
                                Sql = Sql & " GAS" & CStr(intGas) & "DESIT AS DIGIT ,"              '表示桁
                                Sql = Sql & " GAS" & CStr(intGas) & "POINT AS POINT ,"              '低位表示点
                                Sql = Sql & " GAS" & CStr(intGas) & "UNIT AS UNIT ,"                '単位
                                Sql = Sql & " GAS" & CStr(intGas) & "AVR AS AVR ,"                  '平均値
                                Sql = Sql & " GAS" & CStr(intGas) & "MAX AS MAXVAL ,"               '最大値
                                Sql = Sql & " GAS" & CStr(intGas) & "MIN AS MINVAL ,"               '最小値
                                Sql = Sql & " GAS" & CStr(intGas) & "WARNING AS WARNING ,"          '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "ALARM AS ALARM ,"              '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "THIRD AS ALARM_H ,"            '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "TWA AS TWA ,"                  '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "STEL AS STEL ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "MAXDATE AS MAXDATE ,"               '最大値
                                Sql = Sql & " GAS" & CStr(intGas) & "MINDATE AS MINDATE ,"               '最小値
                                Sql = Sql & " GAS" & CStr(intGas) & "RATIO AS RATIO ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIFS AS IRHIFS ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHICHG AS IRHICHG ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIPNT AS IRHIPNT ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIUNIT AS IRHIUNIT ,"
                                ' The loop index becomes a constant GASNO column, used for the
                                ' ORDER BY and, for type 1, to choose which channel to read from
                                ' the trend file.
                                Sql = Sql & CStr(intGas) & " AS GASNO"
                                Sql = Sql & " FROM LOG_HEAD"
                                ' A channel whose ENABLE flag is 0 adds no row. For example, with
                                ' gases 1 and 3 enabled the result has two rows with GASNO 1 and
                                ' 3.
                                Sql = Sql & " WHERE SEQNO = " + CStr(RelNo) & " AND GAS" & CStr(intGas) & "ENABLE" & " <> 0 "
                                ' Assigned after the first SELECT, so every later one is prefixed
                                ' with it.
                                strIRHICHGBefore = " UNION ALL "
                            Next
                            ' An ORDER BY after the last SELECT sorts the whole union, so rows
                            ' appear in gas order regardless of branch order.
                            Sql = Sql & "ORDER BY GASNO"

                        ' The snapshot type reads five channels from SNAPSHOT, keyed by RELNO
                        ' rather than SEQNO, with the live value (VALD) and a status (STS).
                        Case 8
                            Dim strIRHICHGBefore As String = ""
                            Sql = ""
                            For intGas = 1 To 5
                                Sql = Sql & strIRHICHGBefore
                                Sql = Sql & "SELECT"
                                Sql = Sql & " GAS" & CStr(intGas) & "NAME AS SENSOR ,"                 'センサー
                                Sql = Sql & " GAS" & CStr(intGas) & "FULL AS FULLSCALE ,"           'フルスケール
                                Sql = Sql & " GAS" & CStr(intGas) & "DESIT AS DIGIT ,"              '表示桁
                                Sql = Sql & " GAS" & CStr(intGas) & "POINT AS POINT ,"              '低位表示点
                                Sql = Sql & " GAS" & CStr(intGas) & "UNIT AS UNIT ,"                '単位
                                Sql = Sql & " GAS" & CStr(intGas) & "ENABLE AS ENABLE ,"                'センサー
                                Sql = Sql & " GAS" & CStr(intGas) & "VAL AS VALD ,"            'RT値
                                Sql = Sql & " GAS" & CStr(intGas) & "STS AS STS ,"       '状態
                                Sql = Sql & CStr(intGas) & " AS GASNO"
                                Sql = Sql & " FROM SNAPSHOT"
                                ' The " <> 0 " text ends with a space, which keeps the appended
                                ' ORDER BY from running into it.
                                Sql = Sql & " WHERE RELNO = " + CStr(RelNo) & " AND GAS" & CStr(intGas) & "ENABLE" & " <> 0 "
                                strIRHICHGBefore = " UNION ALL "
                            Next
                            Sql = Sql & "ORDER BY GASNO"

                        ' The leak type reads one fixed channel, gas 4 of LEAK, plus MODE, so no
                        ' union or ORDER BY is needed.
                        Case 9
                            Sql = ""
                            Sql = Sql & "SELECT"
                            Sql = Sql & " GAS4NAME AS SENSOR ,"                 'センサー
                            Sql = Sql & " GAS4FULL AS FULLSCALE ,"           'フルスケール
                            Sql = Sql & " GAS4DESIT AS DIGIT ,"              '表示桁
                            Sql = Sql & " GAS4POINT AS POINT ,"              '低位表示点
                            Sql = Sql & " GAS4UNIT AS UNIT ,"                '単位
                            Sql = Sql & " GAS4ENABLE AS ENABLE ,"                'センサー
                            Sql = Sql & " GAS4VAL AS VALD ,"            'RT値
                            Sql = Sql & " GAS4STS AS STS ,"       '状態
                            Sql = Sql & " MODE ,"       'モード
                            Sql = Sql & " 4 AS GASNO"
                            Sql = Sql & " FROM LEAK"
                            ' No ENABLE filter here, so the row appears whatever GAS4ENABLE holds.
                            Sql = Sql & " WHERE RELNO = " + CStr(RelNo)

                        ' The trend type uses the same LOG_HEAD columns as types 4 and 7 minus the
                        ' average, minimum and maximum; its displayed value comes from the trend
                        ' file instead.
                        Case 1

                            Dim loginterval, logcount As Integer

                            ' Implicit conversions of the text written in the header pass; text
                            ' that is not numeric throws here.
                            logcount = lhdHeader.txtSampleCount.Text
                            loginterval = lhdHeader.txtSampleInterval.Text

                            Dim strIRHICHGBefore As String = ""
                            Sql = ""
                            For intGas = 1 To 6
                                Sql = Sql & strIRHICHGBefore
                                Sql = Sql & "SELECT"
                                Sql = Sql & " GAS" & CStr(intGas) & "NAME AS SENSOR ,"                 'センサー
                                Sql = Sql & " GAS" & CStr(intGas) & "FULL AS FULLSCALE ,"           'フルスケール
                                Sql = Sql & " GAS" & CStr(intGas) & "UPPERLIMIT AS UPPERLIMIT ,"    '検知範囲上限
                                Sql = Sql & " GAS" & CStr(intGas) & "DESIT AS DIGIT ,"              '表示桁
                                Sql = Sql & " GAS" & CStr(intGas) & "POINT AS POINT ,"              '低位表示点
                                Sql = Sql & " GAS" & CStr(intGas) & "UNIT AS UNIT ,"                '単位
                                Sql = Sql & " GAS" & CStr(intGas) & "WARNING AS WARNING ,"          '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "ALARM AS ALARM ,"              '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "THIRD AS ALARM_H ,"            '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "TWA AS TWA ,"                  '警報
                                Sql = Sql & " GAS" & CStr(intGas) & "STEL AS STEL ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "RATIO AS RATIO ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIFS AS IRHIFS ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHICHG AS IRHICHG ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIPNT AS IRHIPNT ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIUNIT AS IRHIUNIT ,"
                                Sql = Sql & CStr(intGas) & " AS GASNO"
                                Sql = Sql & " FROM LOG_HEAD"
                                Sql = Sql & " WHERE SEQNO = " + CStr(RelNo) & " AND GAS" & CStr(intGas) & "ENABLE" & " <> 0 "
                                strIRHICHGBefore = " UNION ALL "
                            Next

                            ' Sorts the union by channel, as in the other branches.
                            Sql = Sql & "ORDER BY GASNO"

                        ' The calibration query joins CHISTORY to LOG_HEAD (c.RELNO = h.SEQNO) and
                        ' adds one extra SELECT for process errors, so the result holds either the
                        ' good channel rows or a single error row.
                        Case 2

                            Dim strIRHICHGBefore As String = ""
                            Sql = ""
                            For intGas = 1 To 6
                                Sql = Sql & strIRHICHGBefore
                                Sql = Sql & "SELECT"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "NAME AS SENSOR ,"                 'センサー
                                Sql = Sql & " c.GAS" & CStr(intGas) & "FULL AS FULLSCALE ,"           'フルスケール
                                Sql = Sql & " c.GAS" & CStr(intGas) & "DESIT AS DIGIT ,"              '表示桁
                                Sql = Sql & " c.GAS" & CStr(intGas) & "POINT AS POINT ,"              '低位表示点
                                Sql = Sql & " c.GAS" & CStr(intGas) & "UNIT AS UNIT ,"                '単位
                                Sql = Sql & " c.GAS" & CStr(intGas) & "RATIO AS RATIO ,"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "BEFORE AS BEFORE_CAL ,"            '校正前
                                Sql = Sql & " c.GAS" & CStr(intGas) & "AFTER AS AFTER_CAL ,"              '校正後
                                Sql = Sql & CStr(intGas) & " AS GASNO ,"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "_IRHIFS AS IRHIFS ,"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "_IRHICHG AS IRHICHG ,"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "_IRHIPNT AS IRHIPNT ,"
                                Sql = Sql & " c.GAS" & CStr(intGas) & "_IRHIUNIT AS IRHIUNIT ,"
                                ' LUNCHBREAK is the same for every channel; repeating it in each
                                ' SELECT keeps the union's column list the same.
                                Sql = Sql & " c.LUNCHBREAK,"                '休止補正種類
                                Sql = Sql & " c.GAS" & CStr(intGas) & "WARNING AS WARNING ,"          '警報
                                Sql = Sql & " c.GAS" & CStr(intGas) & "ALARM AS ALARM, "          '警報
                                Sql = Sql & " c.GAS" & CStr(intGas) & "THIRD AS THIRD, "          '警報
                                Sql = Sql & " c.GAS" & CStr(intGas) & "APPLIED AS APPLIED, "
                                Sql = Sql & " c.GAS" & CStr(intGas) & "JUDGE AS JUDGE, "
                                Sql = Sql & " c.GAS" & CStr(intGas) & "APPLIED_ZERO AS APPLIED_ZERO, "
                                Sql = Sql & " c.GAS" & CStr(intGas) & "ZERO_JUDGE AS ZERO_JUDGE, "
                                Sql = Sql & " c.GAS" & CStr(intGas) & "BEFORE_ZERO AS BEFORE_ZERO, "      '校正前
                                Sql = Sql & " c.GAS" & CStr(intGas) & "AFTER_ZERO AS AFTER_ZERO "      '校正後

                                Sql = Sql & " FROM CHISTORY c, LOG_HEAD h"
                                ' Good channels need PROCESS_ERR = 0 and a BEFORE value other than
                                ' -101. A record whose PROCESS_ERR is positive matches neither
                                ' this nor the error SELECT, so it yields no rows.
                                Sql = Sql & " WHERE c.RELNO = h.SEQNO AND c.SEQNO = " + CStr(RelNo) & " AND c.GAS" & CStr(intGas) & "ENABLE" & " <> 0 " & "AND GAS" & CStr(intGas) & "BEFORE <>" & CStr(-101) & " AND PROCESS_ERR = 0 "

                                strIRHICHGBefore = " UNION ALL "
                            Next
                            ' After the loop the separator holds " UNION ALL ", so it joins the
                            ' last channel SELECT to the error SELECT.
                            Sql = Sql & strIRHICHGBefore

                            ' This SELECT must list the same number and order of columns as the
                            ' channel SELECTs for UNION ALL to work; empty strings and zeros fill
                            ' the columns it has no data for.
                            Sql = Sql & "SELECT"
                            Sql = Sql & " '' AS SENSOR,"                 'センサー
                            ' PROCESS_ERR is placed in the FULLSCALE column so that the loop can
                            ' spot the error row by a negative full scale and decode the code from
                            ' it.
                            Sql = Sql & " PROCESS_ERR AS FULLSCALE,"           'フルスケール
                            Sql = Sql & " '' AS DIGIT ,"              '表示桁
                            Sql = Sql & " '' AS POINT ,"              '低位表示点
                            Sql = Sql & " '' AS UNIT ,"                '単位
                            Sql = Sql & " '' AS RATIO ,"
                            Sql = Sql & " '' AS BEFORE_CAL ,"            '校正前
                            Sql = Sql & " '' AS AFTER_CAL ,"              '校正後
                            ' GASNO 0 sorts the error row ahead of any channel row.
                            Sql = Sql & " 0 AS GASNO,"
                            Sql = Sql & " 0 AS IRHIFS ,"
                            Sql = Sql & " 0 AS IRHICHG ,"
                            Sql = Sql & " 0 AS IRHIPNT ,"
                            Sql = Sql & " 0 AS IRHIUNIT ,"
                            Sql = Sql & " LUNCHBREAK,"                '休止補正種類
                            Sql = Sql & " 0 AS WARNING ,"          '警報
                            Sql = Sql & " 0 AS ALARM, "          '警報
                            Sql = Sql & " 0 AS THIRD, "          '警報
                            Sql = Sql & " 0 AS APPLIED, "
                            Sql = Sql & " 0 AS JUDGE, "
                            Sql = Sql & " 0 AS APPLIED_ZERO, "
                            Sql = Sql & " 0 AS ZERO_JUDGE, "
                            Sql = Sql & " 0 AS BEFORE_ZERO, "      '校正前
                            Sql = Sql & " 0 AS AFTER_ZERO "      '校正後

                            Sql = Sql & " FROM CHISTORY"
                            ' Only a negative PROCESS_ERR produces this row, which is also when
                            ' every channel SELECT is empty.
                            Sql = Sql & " WHERE SEQNO = " + CStr(RelNo) & " AND PROCESS_ERR < 0 "
                            ' One ORDER BY sorts the combined result.
                            Sql = Sql & "ORDER BY GASNO"

                        ' The bump query mirrors the calibration one against BUMP: BEFORE is read
                        ' as CONCENTRATION and AFTER as TEST_RESULT, with a process-error SELECT
                        ' appended.
                        Case 6
                            Dim strIRHICHGBefore As String = ""
                            Sql = ""
                            For intGas = 1 To 6
                                Sql = Sql & strIRHICHGBefore
                                Sql = Sql & "SELECT"
                                Sql = Sql & " GAS" & CStr(intGas) & "NAME AS SENSOR ,"                 'センサー
                                Sql = Sql & " GAS" & CStr(intGas) & "FULL AS FULLSCALE ,"           'フルスケール
                                Sql = Sql & " GAS" & CStr(intGas) & "DESIT AS DIGIT ,"              '表示桁
                                Sql = Sql & " GAS" & CStr(intGas) & "POINT AS POINT ,"              '低位表示点
                                Sql = Sql & " GAS" & CStr(intGas) & "UNIT AS UNIT ,"                '単位
                                Sql = Sql & " GAS" & CStr(intGas) & "RATIO AS RATIO ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "BEFORE AS CONCENTRATION ,"            '濃度
                                Sql = Sql & " GAS" & CStr(intGas) & "AFTER AS TEST_RESULT ,"              '試験結果
                                Sql = Sql & CStr(intGas) & " AS GASNO ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIFS AS IRHIFS ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHICHG AS IRHICHG ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIPNT AS IRHIPNT ,"
                                Sql = Sql & " GAS" & CStr(intGas) & "_IRHIUNIT AS IRHIUNIT ,"

                                Sql = Sql & " GAS" & CStr(intGas) & "JUDGE AS JUDGE "      '警報


                                Sql = Sql & " FROM BUMP"
                                ' As for calibration, channels need ENABLE <> 0, BEFORE <> -101
                                ' and PROCESS_ERR = 0.
                                Sql = Sql & " WHERE SEQNO = " + CStr(RelNo) & " AND GAS" & CStr(intGas) & "ENABLE" & " <> 0 " & "AND GAS" & CStr(intGas) & "BEFORE <>" & CStr(-101) & " AND PROCESS_ERR = 0 "
                                strIRHICHGBefore = " UNION ALL "
                            Next

                            Sql = Sql & strIRHICHGBefore

                            ' Columns must match the channel SELECTs in count and order for the
                            ' union.
                            Sql = Sql & "SELECT"
                            Sql = Sql & " '' AS SENSOR,"                 'センサー
                            ' Negative PROCESS_ERR travels in FULLSCALE, which the bump branch of
                            ' the loop decodes into a message.
                            Sql = Sql & " PROCESS_ERR AS FULLSCALE,"           'フルスケール
                            Sql = Sql & " '' AS DIGIT ,"              '表示桁
                            Sql = Sql & " '' AS POINT ,"              '低位表示点
                            Sql = Sql & " '' AS UNIT ,"                '単位
                            Sql = Sql & " '' AS RATIO ,"
                            Sql = Sql & " '' AS CONCENTRATION ,"            '濃度
                            Sql = Sql & " '' AS TEST_RESULT ,"              '試験結果
                            Sql = Sql & " 0 AS GASNO,"
                            Sql = Sql & " 0 AS IRHIFS ,"
                            Sql = Sql & " 0 AS IRHICHG ,"
                            Sql = Sql & " 0 AS IRHIPNT ,"
                            Sql = Sql & " 0 AS IRHIUNIT ,"

                            Sql = Sql & " '' AS JUDGE "      '警報
                            Sql = Sql & " FROM BUMP"
                            ' Only records with a negative PROCESS_ERR add this row.
                            Sql = Sql & " WHERE SEQNO = " + CStr(RelNo) & " AND PROCESS_ERR < 0 "
                            Sql = Sql & "ORDER BY GASNO"
                    End Select


                    ' The same Reader variable is reused; the header reader was closed just before
                    ' this block.
                    Reader = oleDb.SelectSql(Sql)

                    ' Clear removes both items and columns, so each type below adds its own column
                    ' set from scratch.
                    .lvwSensor.Clear()

                    Dim intSensor As Integer
                    Dim intUnit As Integer
                    Dim intDigit As Integer
                    Dim intPoint As Integer

                    Dim intWidth As Short

                    Dim intFullScale As Integer
                    Dim intUpperLimit As Integer
                    Dim intWarning As Integer
                    Dim intAlarm As Integer
                    Dim intAlarmh As Integer
                    Dim intThird As Integer
                    Dim intStel As Integer
                    Dim intTwa As Integer
                    Dim intAvr As Integer
                    Dim intMinVal As Integer
                    Dim intMaxVal As Integer
                    Dim intMinDate As Integer
                    Dim intMaxDate As Integer
                    Dim intGasNo As Integer
                    Dim intRatio As Integer
                    Dim intIRHIFS As Integer
                    Dim intIRHICHG As Integer
                    Dim intIRHIPNT As Integer
                    Dim intIRHIUNIT As Integer
                    Dim intIndexBefore As Integer
                    Dim intIndexAfter As Integer
                    Dim intLunchBreak As Integer
                    Dim intApplied As Integer
                    Dim intJudge As Integer
                    Dim intAppliedZero As Integer
                    Dim intZeroJudge As Integer
                    Dim intBeforeZero As Integer
                    Dim intAfterZero As Integer
                    Dim intTestResult As Integer
                    Dim intConcentration As Integer
                    Dim intVald As Single
                    Dim intSts As Integer
                    Dim intMode As Integer

                    ' These four ordinals are read for every type, so every detail query must
                    ' alias SENSOR, UNIT, DIGIT and POINT.
                    intSensor = Reader.GetOrdinal("SENSOR")
                    intUnit = Reader.GetOrdinal("UNIT")
                    intDigit = Reader.GetOrdinal("DIGIT")
                    intPoint = Reader.GetOrdinal("POINT")

                    ' Each case adds its headers and looks up just the ordinals its loop branch
                    ' reads; an ordinal that a branch reads but its case never set stays 0.
                    Select Case LogType

                        Case 4, 7

                            ' Starting width per column from the header width; for example a width
                            ' of 1210 gives 200. The width is overridden by the auto-size loop at
                            ' the end.
                            intWidth = .Width / 6.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String081"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String082"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String083"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String084"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String085"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String086"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), intWidth, HorizontalAlignment.Center)

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String186"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), intWidth, HorizontalAlignment.Center)

                            ' ModelNo, read from A1H in the header pass, picks the title of the
                            ' last column.
                            If ModelNo = 1 Then
                                .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String144"), intWidth, HorizontalAlignment.Center)
                            Else
                                .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), intWidth, HorizontalAlignment.Center)
                            End If

                            ' Ordinals for the summary values that only the type 4 and 7 query
                            ' returns.
                            intAvr = Reader.GetOrdinal("AVR")
                            intMinVal = Reader.GetOrdinal("MINVAL")
                            intMaxVal = Reader.GetOrdinal("MAXVAL")
                            intMinDate = Reader.GetOrdinal("MINDATE")
                            intMaxDate = Reader.GetOrdinal("MAXDATE")
                            intWarning = Reader.GetOrdinal("WARNING")
                            intAlarm = Reader.GetOrdinal("ALARM")
                            intAlarmh = Reader.GetOrdinal("ALARM_H")
                            intStel = Reader.GetOrdinal("STEL")
                            intTwa = Reader.GetOrdinal("TWA")
                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            intUpperLimit = Reader.GetOrdinal("UPPERLIMIT")
                            intRatio = Reader.GetOrdinal("RATIO")

                            intIRHIFS = Reader.GetOrdinal("IRHIFS")
                            intIRHICHG = Reader.GetOrdinal("IRHICHG")
                            intIRHIPNT = Reader.GetOrdinal("IRHIPNT")
                            intIRHIUNIT = Reader.GetOrdinal("IRHIUNIT")

                            intGasNo = Reader.GetOrdinal("GASNO")

                        ' Seven columns for the trend type: the name, the value read from the
                        ' trend file, then the five threshold and exposure values.
                        Case 1

                            intWidth = .Width / 6.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String181"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String185"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String186"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), intWidth, HorizontalAlignment.Center)

                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            intUpperLimit = Reader.GetOrdinal("UPPERLIMIT")
                            intWarning = Reader.GetOrdinal("WARNING")
                            intAlarm = Reader.GetOrdinal("ALARM")
                            intAlarmh = Reader.GetOrdinal("ALARM_H")
                            intStel = Reader.GetOrdinal("STEL")
                            intTwa = Reader.GetOrdinal("TWA")
                            intRatio = Reader.GetOrdinal("RATIO")

                            intIRHIFS = Reader.GetOrdinal("IRHIFS")
                            intIRHICHG = Reader.GetOrdinal("IRHICHG")
                            intIRHIPNT = Reader.GetOrdinal("IRHIPNT")
                            intIRHIUNIT = Reader.GetOrdinal("IRHIUNIT")
                            intGasNo = Reader.GetOrdinal("GASNO")

                        ' Calibration shows four column headers; the loop adds more subitems than
                        ' that per row.
                        Case 2

                            ' With a divisor of 4.05, a header width of 810 gives 200 per column.
                            intWidth = .Width / 4.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String091"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String092"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String093"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String098"), intWidth, HorizontalAlignment.Center)

                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            intIndexBefore = Reader.GetOrdinal("BEFORE_CAL")
                            intIndexAfter = Reader.GetOrdinal("AFTER_CAL")
                            intLunchBreak = Reader.GetOrdinal("LUNCHBREAK")        '休止補正種類
                            intGasNo = Reader.GetOrdinal("GASNO")
                            intRatio = Reader.GetOrdinal("RATIO")

                            intIRHIFS = Reader.GetOrdinal("IRHIFS")
                            intIRHICHG = Reader.GetOrdinal("IRHICHG")
                            intIRHIPNT = Reader.GetOrdinal("IRHIPNT")
                            intIRHIUNIT = Reader.GetOrdinal("IRHIUNIT")
                            intWarning = Reader.GetOrdinal("WARNING")
                            intAlarm = Reader.GetOrdinal("ALARM")
                            intThird = Reader.GetOrdinal("THIRD")

                            intApplied = Reader.GetOrdinal("APPLIED")
                            intJudge = Reader.GetOrdinal("JUDGE")

                            intAppliedZero = Reader.GetOrdinal("APPLIED_ZERO")
                            intZeroJudge = Reader.GetOrdinal("ZERO_JUDGE")
                            intBeforeZero = Reader.GetOrdinal("BEFORE_ZERO")        '校正前
                            intAfterZero = Reader.GetOrdinal("AFTER_ZERO")        '校正後

                        ' Bump: name, test result, concentration and judge.
                        Case 6

                            intWidth = .Width / 4.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String103"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String104"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String105"), intWidth, HorizontalAlignment.Center)

                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            intRatio = Reader.GetOrdinal("RATIO")
                            intTestResult = Reader.GetOrdinal("TEST_RESULT")
                            intConcentration = Reader.GetOrdinal("CONCENTRATION")
                            intJudge = Reader.GetOrdinal("JUDGE")
                        ' Snapshot: name, value and a status column whose cells are colored per
                        ' status.
                        Case 8

                            intWidth = .Width / 3.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String117"), intWidth, HorizontalAlignment.Center)

                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            ' The ordinal is held in a Single; it is converted back when passed to
                            ' GetValue.
                            intVald = Reader.GetOrdinal("VALD")
                            intSts = Reader.GetOrdinal("STS")

                        ' The leak type reuses the snapshot layout, but the third header is empty
                        ' and the column shows MODE.
                        Case 9

                            intWidth = .Width / 3.05

                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), intWidth, HorizontalAlignment.Left)
                            .lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), intWidth, HorizontalAlignment.Center)
                            .lvwSensor.Columns.Add("", intWidth, HorizontalAlignment.Center)

                            intFullScale = Reader.GetOrdinal("FULLSCALE")
                            intVald = Reader.GetOrdinal("VALD")
                            intMode = Reader.GetOrdinal("MODE")

                    End Select
                    ' Counts error rows and missing after-calibration values for type 2; the
                    ' certificate button is re-enabled after the loop only when it is still 0.
                    Dim inProcessError As Integer = 0

                    ' One ListView item per result row, in GASNO order from the query.
                    Do While Reader.Read()

                        ' Sets the ratio value for the row. It takes RATIO only when the model
                        ' string matches the one tested here and the full scale is positive;
                        ' otherwise 0. Error rows with a negative full scale therefore get 0. Type
                        ' 8 skips this and keeps the previous value.
                        If LogType <> 8 Then
                            If Model = "EAGLE2" Then
                                If Reader.GetValue(intFullScale) > 0 Then
                                    strIRHICHG = Reader.GetValue(intRatio)
                                Else
                                    strIRHICHG = 0
                                End If
                            Else
                                strIRHICHG = 0
                            End If

                        End If


                        ' Each branch fills the subitems of one item in the same order as the
                        ' headers added above, so changing a header's position means changing the
                        ' matching SubItems.Add here.
                        Select Case LogType

                            Case 4, 7

                                ' A missing upper limit becomes -101 before being passed to the
                                ' full-scale checks.
                                fslimit = IIf(Reader.GetValue(intUpperLimit) Is System.DBNull.Value, -101, Reader.GetValue(intUpperLimit))

                                ' When IRHIFS is not -101, the name gets a second range, the
                                ' IRHICHG value with IRHIUNIT, followed in parentheses by IRHIFS
                                ' with the same unit, both formatted using IRHIPNT.
                                If Reader.GetValue(intIRHIFS) <> -101 Then
                                    strIRHIFS = "/" & Format(Reader.GetValue(intIRHICHG), g_ClsOther.GasValueFormat((Reader.GetValue(intIRHIPNT)))) & Reader.GetValue(intIRHIUNIT) & "(" & Format(Reader.GetValue(intIRHIFS), g_ClsOther.GasValueFormat((Reader.GetValue(intIRHIPNT)))) & Reader.GetValue(intIRHIUNIT) & ")"

                                Else
                                    strIRHIFS = ""
                                End If

                                ' A sensor named exactly "Temperature" shows its bare name; all
                                ' others show name(full-scale unit) plus any second range.
                                If Reader.GetValue(intSensor) <> "Temperature" Then
                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")" & strIRHIFS)
                                Else
                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor))
                                End If

                                ' The average is formatted in four nested steps: GasValueAtFormat
                                ' applies the decimal point and the catFS full scale with the IRHI
                                ' values, catData applies the -173 code and the ratio,
                                ' CheckGasFullScale_ tests the result against the catFS full scale
                                ' and fslimit, and a unit from UnitStr is added only if the result
                                ' is still numeric.
                                strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(-173, g_ClsOther.GasValueAtFormat(Reader.GetValue(intAvr), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), fslimit)

                                ' The IsNumeric test keeps units off text results, so a
                                ' non-numeric result from the check is shown as it is.
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intAvr), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                ' Minimum and maximum follow the same chain as the average, with
                                ' the MinusOverCheck step added.
                                strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(-173, g_ClsOther.GasValueAtFormat(Reader.GetValue(intMinVal), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), _
                                      g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), fslimit)

                                ' MinusOverCheck with fslimit is applied to the minimum and
                                ' maximum only, not to the average above.
                                strMyContec = g_ClsOther.MinusOverCheck(strMyContec, fslimit)

                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intMinVal), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(-173, g_ClsOther.GasValueAtFormat(Reader.GetValue(intMaxVal), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), _
                                       g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), fslimit)
                                strMyContec = g_ClsOther.MinusOverCheck(strMyContec, fslimit)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intMaxVal), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                ' A missing date shows "---", the fixed placeholder date shows
                                ' "*****", and any other value is shown in the general date
                                ' format.
                                If Reader.GetValue(intMinDate) Is System.DBNull.Value Then
                                    itmMyListItem.SubItems.Add("---")
                                ElseIf Reader.GetValue(intMinDate) = #1/1/1900# Then
                                    itmMyListItem.SubItems.Add("*****")
                                Else
                                    itmMyListItem.SubItems.Add(Format(Reader.GetValue(intMinDate), "G"))
                                End If

                                If Reader.GetValue(intMaxDate) Is System.DBNull.Value Then
                                    itmMyListItem.SubItems.Add("---")
                                ElseIf Reader.GetValue(intMaxDate) = #1/1/1900# Then
                                    itmMyListItem.SubItems.Add("*****")
                                Else
                                    itmMyListItem.SubItems.Add(Format(Reader.GetValue(intMaxDate), "G"))
                                End If

                                ' Threshold values skip catData and the full-scale check:
                                ' GasValueAtFormat is used directly, then the unit is added if
                                ' numeric.
                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intWarning), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intWarning), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)
                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intAlarm), (Reader.GetValue(intPoint)), g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intAlarm), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intAlarmh), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intAlarm), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)


                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intStel), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intStel), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intTwa), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intTwa), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)
                            ' Snapshot rows have no ratio or IRHI formatting; the name always
                            ' carries the full scale and unit.
                            Case 8
                                itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")")
                                ' Needed for the status cell's BackColor set below to show; with
                                ' the default True the item's own colors are used for every
                                ' subitem.
                                itmMyListItem.UseItemStyleForSubItems = False

                                ' The raw value is checked against the full scale with a limit of
                                ' 0 first; only a numeric result is reformatted with the point
                                ' setting and -101 for every IRHI argument, and the unit is added
                                ' with no space.
                                strMyContec = g_ClsOther.CheckGasFullScale_(Reader.GetValue(intVald), Reader.GetValue(intFullScale), 0)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intVald), Reader.GetValue(intPoint), -101, -101, -101, -101, "", False)
                                    strMyContec &= Reader.GetValue(intUnit)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                ' SnapDataSts turns the raw STS column into the code that is both
                                ' formatted into the cell and passed to EventColor for its
                                ' background.
                                intProcessErr = g_ClsOther.SnapDataSts(Reader.GetValue(intSts))
                                lvSub = itmMyListItem.SubItems.Add(g_ClsOther.GasValueAtFormat(intProcessErr, Reader.GetValue(intPoint), -101, -101, -101, -101, "", False))

                                ' lvSub is the subitem object returned by Add, so the color
                                ' applies to that cell only.
                                lvSub.BackColor = g_ClsOther.EventColor(intProcessErr)

                            ' Same value handling as the snapshot branch; the third cell holds
                            ' MODE as stored.
                            Case 9
                                itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")")

                                itmMyListItem.UseItemStyleForSubItems = False

                                ' Full-scale check with a limit of 0, as in the snapshot branch.
                                strMyContec = g_ClsOther.CheckGasFullScale_(Reader.GetValue(intVald), Reader.GetValue(intFullScale), 0)

                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intVald), Reader.GetValue(intPoint), -101, -101, -101, -101, "", False)
                                    strMyContec &= Reader.GetValue(intUnit)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                ' No color is set on this cell, although the item allows separate
                                ' subitem styles.
                                lvSub = itmMyListItem.SubItems.Add(Reader.GetValue(intMode))

                            ' Trend type: the name is built as for types 4 and 7, but the value
                            ' comes from the .Dat file whose path was built from the header row.
                            Case 1

                                fslimit = IIf(Reader.GetValue(intUpperLimit) Is System.DBNull.Value, -101, Reader.GetValue(intUpperLimit))

                                ' DBNull2Zero makes a missing IRHIFS count as 0, which differs
                                ' from -101, so the second-range text is still built.
                                If Not g_ClsStringHandler.DBNull2Zero(Reader.GetValue(intIRHIFS)) = -101 Then
                                    strIRHIFS = "/" & Format(Reader.GetValue(intIRHICHG), g_ClsOther.GasValueFormat((Reader.GetValue(intIRHIPNT)))) & Reader.GetValue(intIRHIUNIT) & "(" & Format(Reader.GetValue(intIRHIFS), g_ClsOther.GasValueFormat((Reader.GetValue(intIRHIPNT)))) & Reader.GetValue(intIRHIUNIT) & ")"
                                Else
                                    strIRHIFS = ""
                                End If

                                If Reader.GetValue(intSensor) <> "Temperature" Then
                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")" & strIRHIFS)
                                Else
                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor))
                                End If

                                ' The file is opened and closed once per sensor row, with a fresh
                                ' FreeFile number each time. A missing file makes FileOpen throw,
                                ' which ends the refresh through Finally.
                                intFile = FreeFile()
                                FileOpen(intFile, tmpStr, OpenMode.Binary, OpenAccess.Read)
                                ' The record count passed to GetData is 181 for the five model
                                ' strings listed here and 361 for any other model.
                                If Model = "CX-2" Or Model = "GP-03" Or Model = "HS-03" Or Model = "CO-03" Or Model = "OX-03" Then
                                    intRecordCount = 181
                                Else
                                    intRecordCount = 361
                                End If
                                ' GetData gets the record count, the open file number and this
                                ' row's GASNO; sngTrendData is then formatted as the row's value.
                                modTrendFile.GetData(intRecordCount, intFile, Reader.GetValue(intGasNo), sngTrendData)
                                FileClose(intFile)

                                ' The trend value goes through the same catData and full-scale
                                ' chain as the type 4 and 7 average.
                                strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(-173, g_ClsOther.GasValueAtFormat(sngTrendData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), fslimit)
                                g_ClsOther.MinusOverCheck(strMyContec, fslimit)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, sngTrendData, Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intWarning), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intWarning), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intAlarm), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intAlarm), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intAlarmh), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intAlarm), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intStel), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intStel), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                                strMyContec = g_ClsOther.GasValueAtFormat(Reader.GetValue(intTwa), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)
                                If IsNumeric(strMyContec) = True Then
                                    strMyContec = strMyContec & g_ClsOther.UnitStr(-173, strIRHICHG, Reader.GetValue(intTwa), Reader.GetValue(intFullScale), Reader.GetValue(intIRHIUNIT), Reader.GetValue(intUnit), False)
                                End If
                                itmMyListItem.SubItems.Add(strMyContec)

                            ' Calibration rows split on the sign of the full-scale column:
                            ' negative means the synthetic process-error row from the query,
                            ' otherwise a real channel.
                            Case 2

                                ' The error row counts as an error, disables the certificate
                                ' button and fills the name and two value cells with "---" before
                                ' the message.
                                If Reader.GetValue(intFullScale) < 0 Then
                                    inProcessError += 1
                                    .btnCertificate.Enabled = False
                                    itmMyListItem = .lvwSensor.Items.Add("---")
                                    itmMyListItem.SubItems.Add("---")
                                    itmMyListItem.SubItems.Add("---")
                                    ' Example: a PROCESS_ERR of -5 shows "COMMUNICATION ERROR";
                                    ' any code other than -4 to -8, such as -3, shows "SYSTEM
                                    ' ERROR".
                                    Select Case CInt(Reader.GetValue(intFullScale))
                                        Case -4
                                            itmMyListItem.SubItems.Add("INSUFFICIENT FLOW")
                                        Case -5
                                            itmMyListItem.SubItems.Add("COMMUNICATION ERROR")
                                        Case -6
                                            itmMyListItem.SubItems.Add("ZERO CALIBRATION FAIL")
                                        Case -7
                                            itmMyListItem.SubItems.Add("TIMEOUT")
                                        Case -8
                                            itmMyListItem.SubItems.Add("N2 CALIBRATION FAIL")
                                        Case Else
                                            itmMyListItem.SubItems.Add("SYSTEM ERROR")
                                    End Select
                                Else
                                    '校正成功

                                    '自動切替補正種類(休止・交代時）
                                    Select Case Reader.GetValue(intLunchBreak)
                                        ' LUNCHBREAK 0, 1 and 2 select -173, -174 and -175 for the
                                        ' before and after values of the row. Any other value
                                        ' keeps whatever ProcessErrorSts held from the previous
                                        ' row, or 0 on the first.
                                        Case 0
                                            ProcessErrorSts = -173
                                        Case 1
                                            ProcessErrorSts = -174
                                        Case 2
                                            ProcessErrorSts = -175
                                    End Select

                                    'タイトル表示

                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")")

                                    '校正前濃度
                                    If Reader.GetValue(intIndexBefore) <= -101 Then
                                        ' A BEFORE value of -101 or less shows "---"; the query
                                        ' already drops exactly -101, so this also covers values
                                        ' below it.
                                        itmMyListItem.SubItems.Add("---")
                                    Else
                                        ' The before value uses the same chain as the average of
                                        ' types 4 and 7, but with ProcessErrorSts in place of -173
                                        ' and a full-scale limit of 0.
                                        strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(ProcessErrorSts, g_ClsOther.GasValueAtFormat(Reader.GetValue(intIndexBefore), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), 0)

                                        If IsNumeric(strMyContec) Then
                                            strMyContec = strMyContec & g_ClsOther.UnitStr(ProcessErrorSts,
                                                                                  strIRHICHG,
                                                                                  Reader.GetValue(intIndexBefore),
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                        End If
                                        itmMyListItem.SubItems.Add(strMyContec)
                                    End If
                                    '校正後濃度なし

                                    If Reader.GetValue(intIndexAfter) <= -101 Then
                                        ' A missing after value shows "---" and FAIL and also
                                        ' counts as an error, which keeps the certificate button
                                        ' from being re-enabled after the loop.
                                        itmMyListItem.SubItems.Add("---")
                                        itmMyListItem.SubItems.Add("FAIL")
                                        inProcessError += 1
                                    Else
                                        ' A valid after value is formatted like the before value
                                        ' and marked PASS, so this pass or fail depends only on
                                        ' whether an after value exists.
                                        strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(ProcessErrorSts, g_ClsOther.GasValueAtFormat(Reader.GetValue(intIndexAfter), (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False), strIRHICHG, True), g_ClsOther.catFS(Reader.GetValue(intFullScale), strIRHICHG), 0)

                                        If IsNumeric(strMyContec) Then
                                            strMyContec = strMyContec & g_ClsOther.UnitStr(ProcessErrorSts,
                                                                                  strIRHICHG,
                                                                                  Reader.GetValue(intIndexAfter),
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                        End If
                                        itmMyListItem.SubItems.Add(strMyContec)
                                        itmMyListItem.SubItems.Add("PASS")
                                    End If

                                    ' From here each threshold or zero value has DBNull replaced
                                    ' by -101 before formatting, and any non-numeric result has
                                    ' its "-----" replaced by "*****".
                                    dblData = IIf(Reader.GetValue(intWarning) Is System.DBNull.Value, -101, Reader.GetValue(intWarning))

                                    '警報レベル　RED
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )

                                    Else

                                        ' Only the "-----" text is replaced; other non-numeric
                                        ' results are kept unchanged.
                                        strMyContec = Replace(strMyContec, "-----", "*****")

                                    End If

                                    itmMyListItem.SubItems.Add(strMyContec)


                                    ' Same handling as the warning value, for the ALARM column.
                                    dblData = IIf(Reader.GetValue(intAlarm) Is System.DBNull.Value, -101, Reader.GetValue(intAlarm))

                                    '警報レベル　YELLOW
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    Else

                                        strMyContec = Replace(strMyContec, "-----", "*****")

                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)

                                    ' Same handling, for the THIRD column.
                                    dblData = IIf(Reader.GetValue(intThird) Is System.DBNull.Value, -101, Reader.GetValue(intThird))

                                    '警報レベル　RED
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    Else

                                        strMyContec = Replace(strMyContec, "-----", "*****")

                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)

                                    ' Applied-zero value, with one special case on the non-numeric
                                    ' path.
                                    dblData = IIf(Reader.GetValue(intAppliedZero) Is System.DBNull.Value, -101, Reader.GetValue(intAppliedZero))

                                    'Appliedゼロ
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    Else
                                        ' An "OVER" result on a sensor named "CO2" is shown as
                                        ' "N2(100vol%)"; "OVER" on any other sensor stays as it
                                        ' is, and other text has its dashes replaced.
                                        If strMyContec = "OVER" Then
                                            If Reader.GetValue(intSensor) = "CO2" Then
                                                strMyContec = "N2(100vol%)"
                                            End If
                                        Else

                                            strMyContec = Replace(strMyContec, "-----", "*****")

                                        End If

                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)

                                    ' Before and after zero values use the same DBNull and dash
                                    ' handling as the thresholds.
                                    dblData = IIf(Reader.GetValue(intBeforeZero) Is System.DBNull.Value, -101, Reader.GetValue(intBeforeZero))

                                    ''校正前濃度
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    Else
                                        strMyContec = Replace(strMyContec, "-----", "*****")

                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)

                                    dblData = IIf(Reader.GetValue(intAfterZero) Is System.DBNull.Value, -101, Reader.GetValue(intAfterZero))
                                    ''校正後濃度
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    Else
                                        strMyContec = Replace(strMyContec, "-----", "*****")

                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)

                                    ' Zero judge: 1 shows FAIL, 2 shows PASS, and anything else,
                                    ' including DBNull (turned into -101), shows "*****".
                                    intJudgeVal = IIf(Reader.GetValue(intZeroJudge) Is System.DBNull.Value, -101, Reader.GetValue(intZeroJudge))

                                    '判定
                                    If intJudgeVal = 1 Then
                                        ' Every subitem after the four shown columns is added
                                        ' beyond the headers; the ListView shows a subitem only
                                        ' where a column exists, so these values stay on the item
                                        ' for any code that reads it.
                                        itmMyListItem.SubItems.Add("FAIL")
                                    ElseIf intJudgeVal = 2 Then
                                        itmMyListItem.SubItems.Add("PASS")
                                    Else
                                        itmMyListItem.SubItems.Add("*****")
                                    End If

                                    ' The applied value has no dash replacement on its non-numeric
                                    ' path.
                                    dblData = IIf(Reader.GetValue(intApplied) Is System.DBNull.Value, -101, Reader.GetValue(intApplied))

                                    '適用補正
                                    strMyContec = g_ClsOther.GasValueAtFormat(dblData, (Reader.GetValue(intPoint)), g_ClsOther.catFS((Reader.GetValue(intFullScale)), strIRHICHG), Reader.GetValue(intIRHICHG), (Reader.GetValue(intIRHIPNT)), Reader.GetValue(intIRHIFS), "", False)

                                    If IsNumeric(strMyContec) = True Then
                                        strMyContec = strMyContec & g_ClsOther.UnitStr(-173,
                                                                                  strIRHICHG,
                                                                                  dblData,
                                                                                  Reader.GetValue(intFullScale),
                                                                                  Reader.GetValue(intIRHIUNIT),
                                                                                  Reader.GetValue(intUnit),
                                                                                  False
                                                                                  )
                                    End If
                                    itmMyListItem.SubItems.Add(strMyContec)
                                    ' Set once per valid calibration row, so the header gets the
                                    ' model only if at least one channel row exists.
                                    .Model = Model
                                End If

                            ' Bump rows decode errors exactly as calibration rows do but do not
                            ' touch the certificate button or the error counter.
                            Case 6

                                ' The error-code mapping is the same as in the calibration branch
                                ' above.
                                If Reader.GetValue(intFullScale) < 0 Then
                                    itmMyListItem = .lvwSensor.Items.Add("---")
                                    itmMyListItem.SubItems.Add("---")
                                    itmMyListItem.SubItems.Add("---")
                                    Select Case CInt(Reader.GetValue(intFullScale))
                                        Case -4
                                            itmMyListItem.SubItems.Add("INSUFFICIENT FLOW")
                                        Case -5
                                            itmMyListItem.SubItems.Add("COMMUNICATION ERROR")
                                        Case -6
                                            itmMyListItem.SubItems.Add("ZERO CALIBRATION FAIL")
                                        Case -7
                                            itmMyListItem.SubItems.Add("TIMEOUT")
                                        Case -8
                                            itmMyListItem.SubItems.Add("N2 CALIBRATION FAIL")
                                        Case Else
                                            itmMyListItem.SubItems.Add("SYSTEM ERROR")
                                    End Select
                                Else
                                    itmMyListItem = .lvwSensor.Items.Add(Reader.GetValue(intSensor) & "(" & Format(Reader.GetValue(intFullScale), g_ClsOther.GasValueFormat((Reader.GetValue(intPoint)))) & Reader.GetValue(intUnit) & ")")

                                    '試験結果
                                    If Reader.GetValue(intTestResult) <= -101 Then
                                        ' A test result at -101 or below shows "---".
                                        itmMyListItem.SubItems.Add("---")
                                    Else
                                        ' DigitToFormat2 formats the value with the DIGIT column;
                                        ' the result is checked against the full scale with limit
                                        ' 0, and the unit is added after a space.
                                        strMyContec = g_ClsOther.CheckGasFullScale_(g_ClsOther.DigitToFormat2(Reader.GetValue(intTestResult), Reader.GetValue(intDigit)), Reader.GetValue(intFullScale), 0)
                                        If IsNumeric(strMyContec) = True Then
                                            strMyContec &= " " & Reader.GetValue(intUnit)
                                        End If
                                        itmMyListItem.SubItems.Add(strMyContec)
                                    End If

                                    '濃度
                                    If Reader.GetValue(intConcentration) <= -101 Then
                                        itmMyListItem.SubItems.Add("---")
                                    Else
                                        ' Concentration is formatted the same way but without a
                                        ' full-scale check.
                                        strMyContec = g_ClsOther.DigitToFormat2(Reader.GetValue(intConcentration), Reader.GetValue(intDigit))
                                        If IsNumeric(strMyContec) = True Then
                                            strMyContec &= " " & Reader.GetValue(intUnit)
                                        End If
                                        itmMyListItem.SubItems.Add(strMyContec)
                                        ' The judge cell is added only when the concentration is
                                        ' valid: JUDGE 2 shows PASS and any other value shows
                                        ' FAIL.
                                        If Reader.GetValue(intJudge) = 2 Then
                                            itmMyListItem.SubItems.Add("PASS")
                                        Else
                                            itmMyListItem.SubItems.Add("FAIL")
                                        End If
                                    End If
                                End If

                        End Select


                    Loop

                    ' Closed before the post-processing, which works only on the ListView items.
                    Reader.Close()

                    ' Calibration only: the button enabled in the header pass and disabled by an
                    ' error row is switched on again here only when no error or missing after
                    ' value was counted.
                    If LogType = 2 Then
                        '成功時のみボタンを有効
                        If inProcessError = 0 Then
                            ' The button stays disabled if any error was counted in the loop.
                            .btnCertificate.Enabled = True
                        End If
                    End If

                    ' For the two model strings tested here, the last row is either moved to the
                    ' top or merged into the first row, and the original last row is then removed.
                    If Model = "GX-2012" Or Model = "Gas Tracer" Then

                        '### March 4, 2008
                        Dim itm As System.Windows.Forms.ListViewItem

                        ' Reading the last item assumes the list has at least one row. A clone is
                        ' inserted because a ListViewItem already in the list cannot be inserted a
                        ' second time.
                        itm = .lvwSensor.Items(.lvwSensor.Items.Count - 1).Clone
                        ' Only a last row labelled with one of these two full-range names is moved
                        ' or merged; any other last row is left alone.
                        If itm.Text = "CH4(100vol%)" Or itm.Text = "i-C4H10(100vol%)" Then

                            ' The first row's text decides between moving and merging.
                            Dim strCheckCO As String = .lvwSensor.Items(0).Text

                            ' Moving: for rows [A, B, C] with C matching, inserting the clone at 0
                            ' gives [C', A, B, C], and the removal below drops index 3, leaving
                            ' [C', A, B].
                            If Not (strCheckCO = "CH4(5.00vol%)" Or _
                            strCheckCO = "CH4(100%LEL)" Or _
                            strCheckCO = "i-C4H10(100%LEL)") Then
                                ' Inserting at 0 shifts the original last row to a new last index,
                                ' which the RemoveAt below still finds as Count - 1.
                                .lvwSensor.Items.Insert(0, itm)
                            Else
                                ' Merging applies only to types 4 and 7, where subitem 3 is the
                                ' maximum value and subitem 5 the maximum's date.
                                If LogType = 4 Or LogType = 7 Then
                                    ' Subitem 3 of the first row is read here but only its subitem
                                    ' 3 and 5 texts are replaced below.
                                    Dim uptake As String = .lvwSensor.Items(0).SubItems(3).Text
                                    Dim zerocorrect As String = .lvwSensor.Items(.lvwSensor.Items.Count - 1).SubItems(3).Text

                                    ' Val reads the leading number from the text, so "12.5ppm"
                                    ' gives 12.5 and "---" or "*****" gives 0.
                                    Dim valzerocorrect As Single = Val(zerocorrect)
                                    ' A maximum that reads as 0 leaves the first row unchanged;
                                    ' otherwise the last row's maximum and its date replace the
                                    ' first row's.
                                    If valzerocorrect <> 0 Then
                                        .lvwSensor.Items(0).SubItems(3).Text = zerocorrect
                                        .lvwSensor.Items(0).SubItems(5).Text = .lvwSensor.Items(.lvwSensor.Items.Count - 1).SubItems(5).Text
                                    End If
                                End If
                            End If
                            ' In both the move and the merge case the last row is then removed, so
                            ' the list ends one row shorter than the move produced.
                            .lvwSensor.Items.RemoveAt(.lvwSensor.Items.Count - 1)

                        End If

                        '###End
                    End If

                End If


                '全てのカラムの幅を自動調整
                For i = 0 To .lvwSensor.Columns.Count - 1
                    ' A width of -2 sizes each column to its header, replacing the widths computed
                    ' from the header width above.
                    .lvwSensor.Columns(i).Width = -2
                Next

                ' Calibration lists keep every row; for the other types the first row whose name
                ' contains "H2_CO-H2" is removed unless g_DevEnv is set.
                If LogType <> 2 Then
                    ' The upper bound is fixed when the loop starts, so removing an item changes
                    ' Count under a running index.
                    For i = 0 To .lvwSensor.Items.Count - 1
                        ' And evaluates both sides, so InStr runs even when g_DevEnv is True; the
                        ' outcome is the same.
                        If Not g_DevEnv And InStr(.lvwSensor.Items(i).Text, "H2_CO-H2") <> 0 Then
                            .lvwSensor.Items(i).Remove()
                            ' Leaving the loop straight after Remove keeps the index from reaching
                            ' past the shortened list, and means only the first matching row is
                            ' removed.
                            Exit For
                        End If
                    Next
                End If

                ' Runs last, once lhdHeader and the sensor list hold the new entry's data.
                mnuHeaderSetup()

            Finally

                ' oleDb is Nothing only when the constructor failed, and then there is no
                ' connection to close.
                If Not oleDb Is Nothing Then
                    oleDb.Disconnect()
                End If
            End Try

        End With

    End Sub

End Class
