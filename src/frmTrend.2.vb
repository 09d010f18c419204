' Sets up a form that shows one trend or alarm log as a list and a multi-sensor graph. On load,
' `getData` reads each gas slot's header settings from `LOG_HEAD` into `m_Graph.PointDatas` and
' sets `m_folder`. The load handler then uses `m_folder` to build the `.Dat` path, reads the
' samples and copies them into the list view. After that it lays out margins, checkboxes, caption
' positions, the X range and the CAT/IR groups from the loaded sensor slots. `m_DoNotExec` stays
' True while this runs, and `DataMagnification` must be set before `getData` because `getData`
' multiplies every Y limit by it.
Imports System.Data.OleDb
Imports DockingE2.General
Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "変数"

#End Region

#Region "コントロール"

#End Region


#Region "フォームイベント"

#Region "フォームロード時の処理()"

    ''' <summary>
    ''' Runs once when the form opens; the order of the steps matters because each later step reads
    ''' sensor slots or samples filled by an earlier one.
    ''' </summary>
    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Held True for the whole setup and cleared only just before the CAT radio buttons are
        ' checked.
        m_DoNotExec = True

        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        '画面の最小化サイズを設定する
        Dim s As New Size With {.Width = Width, .Height = Height}
        ' Using the designer size as the minimum keeps the form from being shrunk below its
        ' initial layout.
        Me.MinimumSize = s

        '＜ログの種類によってメニューとイベント番号とタイプを決める＞

        Dim blnFlg As Boolean
        ' Log type 0 gets the interval icon and the event checkboxes at the end; any other value
        ' is treated as an alarm log.
        If m_LogType = 0 Then
            Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\Interval.ico")
        Else
            Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\Alarm.ico")
        End If

        Me.Font = g_Setting.Font
        Me.lhdHeader.Font = g_Setting.Font

        Me.btnPrint.Image = New Bitmap(Application.StartupPath & "/bmp/btnPrint.gif")
        Me.btnSave.Image = New Bitmap(Application.StartupPath & "/bmp/btnSave.gif")
        Me.btnClipBoard.Image = New Bitmap(Application.StartupPath & "/bmp/btnClipBoard.gif")
        Me.btnHeader.Image = New Bitmap(Application.StartupPath & "/bmp/LogHeader.gif")
        Me.btnLeftRight.Image = New Bitmap(Application.StartupPath & "/bmp/LogPlacement1.gif")
        Me.btnRightLeft.Image = New Bitmap(Application.StartupPath & "/bmp/LogPlacement2.gif")
        Me.btnUpDown.Image = New Bitmap(Application.StartupPath & "/bmp/LogPlacement3.gif")
        Me.btnDownUp.Image = New Bitmap(Application.StartupPath & "/bmp/LogPlacement4.gif")
        Me.btnRestore.Image = New Bitmap(Application.StartupPath & "/bmp/LogGraphRestore.gif")
        Me.btnPrevious.Image = New Bitmap(Application.StartupPath & "/bmp/LogGraphPrevious.gif")

        '一覧の幅を決める
        pnlList.Width = CInt(pnlListAndGraph.Width / 2)


        '<ログの種類によってイベント種類の文字列を決める>

        'ログの種類
        Dim strTemp1 As String
        If m_LogType = 0 Then
            ' The log-kind text comes from the message table, so the title follows the configured
            ' language.
            strTemp1 = g_ClsAppMessage.GetMessage("String131")
        Else
            strTemp1 = g_ClsAppMessage.GetMessage("String132")
        End If

        'タイトル
        Me.Text = m_LogModel & " " & strTemp1
        ' The title is the model, the log kind, the serial number and the sample date in general
        ' date/long time ("G") format.
        Me.Text = Me.Text & " " & m_LogSerialNo & " " & Format(m_LogSamDate, "G")

        'Eagle/Eagle2/MIX-3R 
        Me.m_CurrentGraphUnitIR = -173

        ' This must run before `getData`, which scales full scale, minimum and maximum Y by
        ' `DataMagnification`; with full scale 100 and magnification M, MaxY becomes 100·M.
        m_Graph.DataMagnification = DATABUFF

        ' True makes `getData` add one new PointData per returned row instead of overwriting
        ' existing slots; it also sets `m_folder` from the header rows.
        getData(True)

        '<フォルダ選択の時、直接にログデータファイルを読みこむ>
        If m_folder <> "" Then

            Dim strTemp As String
            Dim serialNo As String = Me.lhdHeader.txtSerialNo.Text
            ' The path is the data location's main file name plus "_Trend\", then the cleaned
            ' serial number, the converted folder ID and the sample ID with ".Dat".
            strTemp = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(serialNo)) & "\" & g_ClsOther.SwitchRL(m_folder) & "\" & ValideName(m_LogSamID) & ".Dat"

            ' `blnFlg` is set only here, so when `getData` found no folder ID the flag stays False
            ' and the form closes below.
            blnFlg = GetLogDataFile(strTemp)
        End If

        'ログデータを読むことは失敗ではばアプリケーションを閉じる
        If blnFlg = False Then
            Me.Close()
            Exit Sub
        End If

        ' Runs only after the file has loaded into `m_Graph`, so the list view shows the same
        ' samples as the graph.
        CopyLogDataFromGraphClsToListView()

        ' For the six-slot models the margins depend on the sensor count; for example, 4 sensors
        ' give 75/75 and 1 sensor gives 40/20. A count outside 1–6 leaves the margins as they
        ' were.
        If m_LogModel = "EAGLE2" Or
            m_LogModel = "GX-3R" Or
            m_LogModel = "GX-3R Pro" Then

            'センサ数によって X軸開始位置を決める
            If m_Graph.PointDatas.Count = 6 Then
                m_Graph.MarginLeft = 110
                m_Graph.MarginRight = 110
            ElseIf m_Graph.PointDatas.Count = 5 Then
                m_Graph.MarginLeft = 110
                m_Graph.MarginRight = 75
            ElseIf m_Graph.PointDatas.Count = 4 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 75
            ElseIf m_Graph.PointDatas.Count = 3 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 40
            ElseIf m_Graph.PointDatas.Count = 2 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 20
            ElseIf m_Graph.PointDatas.Count = 1 Then
                m_Graph.MarginLeft = 40
                m_Graph.MarginRight = 20
            End If
        Else
            m_Graph.MarginLeft = 90
            m_Graph.MarginRight = 75
        End If

        m_Graph.MarginTop = 40
        m_Graph.MarginBottom = 40

        ' `Far` right-aligns the Y-axis labels against the plot area.
        m_Graph.StrFormatYLabel.Alignment = StringAlignment.Far

        '<チェックボックスをコントロールする>
        Dim intIdx As Integer
        intIdx = m_Graph.PointDatas.Count
        ' Each checkbox is shown, checked and captioned only when its slot exists and is enabled;
        ' otherwise it is hidden.
        If (intIdx >= 1) And
                (m_Graph.PointDatas(0).Enable = True) Then
            '最初の一つ
            Me.chkData0.Enabled = True
            Me.chkData0.Checked = True
            Me.chkData0.Text = m_Graph.PointDatas(0).Caption


            ' AutoSize makes the width fit the caption, and that width places `chkData1` directly
            ' to its right.
            Me.chkData0.AutoSize = True
            Me.chkData0.Refresh()

        Else
            Me.chkData0.Visible = False
        End If

        '２番目
        '最初のポイント（CO)
        Me.chkData1.Left = Me.chkData0.Left + Me.chkData0.Width
        Me.chkData1.Top = Me.chkData0.Top
        ' The checkboxes are chained left to right; each Left is the previous box's Left plus its
        ' Width, on the same Top as `chkData0`.
        If (intIdx >= 2) AndAlso
           (m_Graph.PointDatas(1).Enable = True) Then
            Me.chkData1.Enabled = True
            Me.chkData1.Checked = True
            Me.chkData1.Text = m_Graph.PointDatas(1).Caption
        Else
            Me.chkData1.Visible = False
        End If

        '３番目
        '最初のポイント（H2S)
        Me.chkData2.Left = Me.chkData1.Left + Me.chkData1.Width
        Me.chkData2.Top = Me.chkData0.Top
        If (intIdx >= 3) AndAlso
           (m_Graph.PointDatas(2).Enable = True) Then
            Me.chkData2.Enabled = True
            Me.chkData2.Checked = True
            Me.chkData2.Text = m_Graph.PointDatas(2).Caption
        Else
            Me.chkData2.Visible = False
        End If

        '４番目
        '最初のポイント（O2）
        Me.chkData3.Left = Me.chkData2.Left + Me.chkData2.Width
        Me.chkData3.Top = Me.chkData0.Top
        If (intIdx >= 4) AndAlso
           (m_Graph.PointDatas(3).Enable = True) Then
            Me.chkData3.Enabled = True
            Me.chkData3.Checked = True
            Me.chkData3.Text = m_Graph.PointDatas(3).Caption
        Else
            Me.chkData3.Visible = False
        End If

        '５番目
        'H2
        Me.chkData4.Left = Me.chkData3.Left + Me.chkData3.Width


        Me.chkData4.Top = Me.chkData0.Top

        ' Only the six-slot models use the fifth and sixth checkboxes; other models always hide
        ' both.
        If m_LogModel = "EAGLE2" Or
            m_LogModel = "GX-3R" Or
            m_LogModel = "GX-3R Pro" Then

            If (intIdx >= 5) AndAlso
               (m_Graph.PointDatas(4).Enable = True) Then
                Me.chkData4.Enabled = True
                Me.chkData4.Checked = True
                Me.chkData4.Text = m_Graph.PointDatas(4).Caption
            Else
                Me.chkData4.Visible = False
            End If

            '６番目
            'Is
            Me.chkData5.Left = Me.chkData4.Left + Me.chkData4.Width
            If (intIdx >= 6) AndAlso
               (m_Graph.PointDatas(5).Enable = True) Then
                Me.chkData5.Enabled = True
                Me.chkData5.Checked = True
                Me.chkData5.Text = m_Graph.PointDatas(5).Caption
            Else
                Me.chkData5.Visible = False
            End If
        Else
            Me.chkData4.Visible = False
            Me.chkData5.Visible = False
        End If

        'ライン名をP-GUARDライクにセットする
        If m_LogModel = "EAGLE2" Or
            m_LogModel = "GX-3R" Or
            m_LogModel = "GX-3R Pro" Then

            ' These PosX values set where each slot's caption is drawn on the graph; the values
            ' for the six-slot models differ from those for the other models.
            If m_Graph.PointDatas.Count >= 1 Then m_Graph.PointDatas(0).PosX = 45
            If m_Graph.PointDatas.Count >= 2 Then m_Graph.PointDatas(1).PosX = 73
            If m_Graph.PointDatas.Count >= 3 Then m_Graph.PointDatas(2).PosX = 110
            If m_Graph.PointDatas.Count >= 4 Then m_Graph.PointDatas(3).PosX = -5

            '<ラベル名を揃える>
            'GX-3Rのとき、気密のとき、3番目のPはCOでCOzの場合(4行の時)はH2Sを一番右揃えにする'

            If (m_Graph.PointDatas(3).Caption = "CO_CO-H2") Then

                ' Slot 4's caption position depends on slot 3's caption: 110 when it is
                ' "CO_CO-H2", otherwise -40.
                If m_Graph.PointDatas.Count >= 5 Then m_Graph.PointDatas(4).PosX = 110

            Else
                If m_Graph.PointDatas.Count >= 5 Then m_Graph.PointDatas(4).PosX = -40
            End If
            If m_Graph.PointDatas.Count >= 6 Then m_Graph.PointDatas(5).PosX = -80
        Else
            If m_Graph.PointDatas.Count >= 1 Then m_Graph.PointDatas(0).PosX = 45
            If m_Graph.PointDatas.Count >= 2 Then m_Graph.PointDatas(1).PosX = 80
            If m_Graph.PointDatas.Count >= 3 Then m_Graph.PointDatas(2).PosX = -5
            If m_Graph.PointDatas.Count >= 4 Then m_Graph.PointDatas(3).PosX = -40
        End If

        ' The default, current and previous X ranges all start as the first and last sample X, so
        ' every range state begins as the full data span.
        m_Graph.DefMinX = m_Graph.DataX(0)
        m_Graph.DefMaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.MinX = m_Graph.DataX(0)
        m_Graph.MaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.OldMinX = m_Graph.DataX(0)
        m_Graph.OldMaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.OldValX = 0     '前回カーソルのあった点の値(X軸)
        m_Graph.OldValY = 0     '前回カーソルのあった点の値(Y軸)

        ' The two flags below are set only for EAGLE2; for every other model both stay False and
        ' both groups are hidden.
        Dim blnIrHighChg As Boolean = False 'IR変化量の範囲ないにあるサンセーがあるフラグ（初期値：なし）
        Dim blnRatio As Boolean = False     'CAT値の範囲ないにあるサンセーがあるフラグ（初期値：なし）

        'EAGLE/EAGLE2/MIX-3R
        'ガスごとに判定を行う
        If m_LogModel = "EAGLE2" Then
            For i As Integer = 0 To m_Graph.PointDatas.Count - 1
                ' A single sensor with a positive IR high change value is enough to keep the IR
                ' group visible; likewise, one positive Ratio keeps the CAT group visible.
                If m_Graph.PointDatas(i).IrHighChg > 0 Then
                    blnIrHighChg = True
                End If
                If m_Graph.PointDatas(i).Ratio > 0 Then
                    blnRatio = True
                End If
            Next
        End If

        'ガスすべてのＣＡＴ値の範囲内ないに入っていない場合グループを非表示にする
        If blnRatio = False Then
            grpCAT.Visible = False
        End If
        'ガスすべてのIR変化量の範囲内に入ていない場合グループを非表示にする
        If blnIrHighChg = False Then
            grpIR.Visible = False
        End If

        'ログの数をログヘッダーの"サンプル数"に記録する
        lhdHeader.txtSampleCount.Text = lvwLogList.Items.Count

        '添付ファイル等

        lhdHeader.ContextMenu = mnuHeader

        ' Cleared before the radio buttons below are checked, so any CheckedChanged handler they
        ' raise sees `m_DoNotExec` as False.
        m_DoNotExec = False

        ' The stored unit code picks one of three CAT graph radio buttons; any other value leaves
        ' all three unchecked.
        If m_CurrentGraphUnit1st = -173 Then
            rdoCATGraph0.Checked = True
        ElseIf m_CurrentGraphUnit1st = -174 Then
            rdoCATGraph1.Checked = True
        ElseIf m_CurrentGraphUnit1st = -175 Then
            rdoCATGraph2.Checked = True
        End If

        If m_LogType = 0 Then
            Me.chkOnlyEvent.Visible = True
            Me.chkEvent.Visible = True
        Else
            Me.chkOnlyEvent.Visible = False
            Me.chkEvent.Visible = False
            If m_LogModel = "CX-2" Or m_LogModel = "GP-03" Or m_LogModel = "HS-03" Or m_LogModel = "CO-03" Or m_LogModel = "OX-03" Then
                ' For alarm logs the list scrolls so that the given item index is visible: 181 for
                ' CX-2 and the single-gas models, 361 for the rest.
                lvwLogList.EnsureVisible(181)
            Else
                lvwLogList.EnsureVisible(361)
            End If
        End If

    End Sub


#End Region

#End Region

#Region " データ取得（sqlite用） "
    '****************************************************************************************
    '   機能：データソース毎に定められたデータを取得するメソッド（sqlite用）
    '
    '引数　：asNew　(IN)True=FormLoadから呼び出された場合,False=追加する場合
    '
    '戻り値：なし
    '
    '****************************************************************************************
    Private Sub getData(ByVal asNew As Boolean)

        ' Reads one header row per gas slot of the sample named `m_LogSamID` and copies range,
        ' caption, unit, digits, ratio, IR settings, point, enable flag and upper limit into
        ' `m_Graph.PointDatas`. Errors are logged and swallowed.
        Dim rdr As System.Data.Common.DbDataReader
        Dim connSQLITE As OleDbCon = Nothing
        'センサの総数を把握
        Dim intIdx As Integer = 1

        Dim folder As String = ""
        Dim strTemp As String = ""

        Dim connJET4 As OleDbCon = Nothing

        Try
            'データベース接続
            connSQLITE = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            '検索種類
            Dim max As Integer
            ' The number of gas slots queried depends on the model: 6 for the EAGLE2/GX-3R family,
            ' 2 for CX-2, 1 for the single-gas models, 4 for GX-2009 and 5 for everything else.
            If m_LogModel = "EAGLE2" Or
                m_LogModel = "GX-3R" Or
                m_LogModel = "GX-3R Pro" Then
                max = 6
            ElseIf m_LogModel = "CX-2" Then
                max = 2
            ElseIf m_LogModel = "GP-03" Or m_LogModel = "HS-03" Or m_LogModel = "CO-03" Or m_LogModel = "OX-03" Then
                max = 1
            ElseIf m_LogModel = "GX-2009" Then
                max = 4
            Else
                max = 5
            End If


            '実行するＳＱＬ文
            Dim sql_union As String = ""
            Dim sql As String = ""

            ' Builds one SELECT per slot joined with UNION ALL. With max = 2 this gives "SELECT 1
            ' AS GASNO , GAS1FULL AS FULLSCALE … WHERE [NAMES] = '…' UNION ALL SELECT 2 AS GASNO ,
            ' GAS2FULL …". Column order fixes the reader indexes: 0 GASNO, 1 FULLSCALE, 2 SENSOR,
            ' 3 UNIT, 4 DIGIT, 5 FOLDERID, 6 SERIALNO, 7 RATIO, 8–11 IR values, 12 POINT, 13
            ' ENABLE and 14 UPPERLIMIT.
            For j As Integer = 1 To max
                sql = sql & sql_union
                sql = sql & "SELECT "
                '＞取得ガスNo
                sql = sql & j & " AS GASNO ,"
                '＞フルスケール値　の列
                sql = sql & " GAS" & j & "FULL AS FULLSCALE ,"
                '＞センサー名　の列
                sql = sql & " GAS" & j & "NAME AS SENSOR ,"

                sql = sql & " GAS" & j & "UNIT AS UNIT ,"               '単位
                sql = sql & " GAS" & j & "DESIT AS DIGIT ,"             '小数点以下桁数
                sql = sql & " FOLDERID ,"
                sql = sql & " SERIALNO ,"
                sql = sql & " GAS" & j & "RATIO AS RATIO ,"             '（ﾌｧｸﾀｰ）
                sql = sql & " GAS" & j & "_IRHIFS AS IRHIFS, "             'Eagle1028 20061010
                sql = sql & " GAS" & j & "_IRHICHG AS IRHICHG, "           'Eagle1028 20061010
                sql = sql & " GAS" & j & "_IRHIPNT AS IRHIPNT, "           'Eagle1028 20061010
                sql = sql & " GAS" & j & "_IRHIUNIT AS IRHIUNIT, "           'Eagle1028 20061010
                sql = sql & " GAS" & j & "POINT AS POINT, "
                sql = sql & " GAS" & j & "ENABLE AS ENABLE,"
                sql = sql & " GAS" & j & "UPPERLIMIT AS UPPERLIMIT"  '上限付き 追加 
                sql = sql & " FROM LOG_HEAD"
                'WHERE
                sql = sql & " WHERE [NAMES] = '" & Replace(m_LogSamID, "'", "''") & "'"


                ' The separator is empty for the first SELECT and " UNION ALL " for each later
                ' one.
                sql_union = " UNION ALL "
            Next

            ' Ordering by GASNO makes the rows arrive in slot order, so row j fills
            ' `PointDatas(j-1)`.
            If max > 1 Then
                sql = sql & " ORDER BY GASNO"
            End If

            ' Reset before the query, so a query with no rows leaves `m_folder` empty; otherwise
            ' the last row read supplies it.
            m_folder = ""

            rdr = connSQLITE.SelectSql(sql)

            'SQL実施
            While rdr.Read

                ' When asNew is False, no slots are added and the rows overwrite the slots already
                ' in `PointDatas` by position.
                If asNew = True Then
                    'センサの数
                    m_Graph.PointDatas.Add(New Graph.PointData)
                End If

                '変更 20130130
                If (m_LogModel = "GX-2012" Or
                    m_LogModel = "Gas Tracer") And
                    intIdx = max Then

                    ' For GX-2012 and Gas Tracer, when the last slot's row is read while slot 0 is
                    ' disabled and this row is enabled, this row's settings are also copied into
                    ' slot 0. The row still fills its own slot below.
                    If (Not m_Graph.PointDatas(0).Enable) And
                        (rdr.GetValue(13) = True) Then
                        m_Graph.PointDatas(0).SensorNo = CInt(rdr.GetValue(0))
                        m_Graph.PointDatas(0).DefMinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).MinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).OldMinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).DefMaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).MaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).OldMaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).Caption = rdr.GetValue(2)
                        m_Graph.PointDatas(0).Unit = rdr.GetValue(3)        '単位
                        m_Graph.PointDatas(0).Digit = rdr.GetValue(4)       '小数点以下桁数
                        m_Graph.PointDatas(0).FullScale = rdr.GetValue(1)
                        m_Graph.PointDatas(0).Ratio = rdr.GetValue(7)       'Fuctor
                        m_Graph.PointDatas(0).IrHighFS = rdr.GetValue(8)       'Eagle1028 20061010  
                        m_Graph.PointDatas(0).IrHighChg = rdr.GetValue(9)       'Eagle1028 20061010  
                        m_Graph.PointDatas(0).IrHighPoint = rdr.GetValue(10)       'Eagle1028 20061010  
                        m_Graph.PointDatas(0).IrHighUnit = rdr.GetValue(11)       'Eagle1028 20061010  
                        m_Graph.PointDatas(0).Point = rdr.GetValue(12)
                        m_Graph.PointDatas(0).Enable = rdr.GetValue(13)
                        m_Graph.PointDatas(0).UpperLimit = CSng(IIf(rdr.GetValue(14) Is DBNull.Value, -101, rdr.GetValue(14)))

                    End If
                End If


                ' `intIdx` starts at 1, so `intIdx - 1` is the zero-based slot for the current
                ' row.
                m_Graph.PointDatas(intIdx - 1).SensorNo = CInt(rdr.GetValue(0))

                'フルスケール値、小数点以下桁数、の順に取得し小数点位置を判断しラベルを決定します
                'PointDatasの、

                If (m_Graph.PointDatas(intIdx - 1).Unit = "°C") Then

                    'とき
                    '水素温度は設定範囲が-40から原点となる
                    '小数点位置に応じて変える
                    m_Graph.PointDatas(intIdx - 1).DefMinY = -40 * m_Graph.DataMagnification
                    ' A °C sensor's Y axis always starts at -40 times the magnification, whatever
                    ' its full scale.
                    m_Graph.PointDatas(intIdx - 1).MinY = -40 * m_Graph.DataMagnification
                    m_Graph.PointDatas(intIdx - 1).OldMinY = -40 * m_Graph.DataMagnification

                Else

                    ' For any other unit the Y axis starts just below zero, at -0.1% of full
                    ' scale; for example, full scale 100 gives MinY = -0.1·M.
                    m_Graph.PointDatas(intIdx - 1).DefMinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification
                    m_Graph.PointDatas(intIdx - 1).MinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification
                    m_Graph.PointDatas(intIdx - 1).OldMinY = -0.001 * rdr.GetValue(1) * m_Graph.DataMagnification

                End If

                ' The default, current and previous Y ranges all get the same values, so they
                ' agree until the user changes the graph.
                m_Graph.PointDatas(intIdx - 1).DefMaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                m_Graph.PointDatas(intIdx - 1).MaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                m_Graph.PointDatas(intIdx - 1).OldMaxY = rdr.GetValue(1) * m_Graph.DataMagnification
                m_Graph.PointDatas(intIdx - 1).Caption = rdr.GetValue(2)
                m_Graph.PointDatas(intIdx - 1).Unit = rdr.GetValue(3)
                '小数点以下桁数
                m_Graph.PointDatas(intIdx - 1).Digit = rdr.GetValue(4)

                'Eagle0819 20051006 No.3  START
                m_folder = g_ClsStringHandler.DBNull2NullStr(rdr.GetValue(5))
                strTemp = g_ClsStringHandler.DBNull2NullStr(rdr.GetValue(6))
                'Eagle0819 20051006 No.3  END

                m_Graph.PointDatas(intIdx - 1).FullScale = rdr.GetValue(1)
                m_Graph.PointDatas(intIdx - 1).Ratio = rdr.GetValue(7)     'Fuctor
                m_Graph.PointDatas(intIdx - 1).IrHighFS = rdr.GetValue(8)     'Eagle1028 20061010  
                m_Graph.PointDatas(intIdx - 1).IrHighChg = rdr.GetValue(9)     'Eagle1028 20061010  
                m_Graph.PointDatas(intIdx - 1).IrHighPoint = rdr.GetValue(10)     'Eagle1028 20061010  
                m_Graph.PointDatas(intIdx - 1).IrHighUnit = rdr.GetValue(11)     'Eagle1028 20061010  
                m_Graph.PointDatas(intIdx - 1).Point = rdr.GetValue(12)
                ' ENABLE is stored as read, then may be turned off just below.
                m_Graph.PointDatas(intIdx - 1).Enable = rdr.GetValue(13)

                '上限付き 追加
                m_Graph.PointDatas(intIdx - 1).UpperLimit = CSng(IIf(rdr.GetValue(14) Is DBNull.Value, -101, rdr.GetValue(14)))


                'CAL4とEagle0511　対応（CAL4/5の場合H2_CO-H2センサはEnable=False) Eagle1123 20061031
                If (Not g_DevEnv) AndAlso InStr(rdr.GetValue(2), "H2_CO-H2") <> 0 Then
                    m_Graph.PointDatas(intIdx - 1).Enable = False
                End If

                ' After the loop, `intIdx` is one more than the number of rows read.
                intIdx = intIdx + 1
            End While

            rdr.Close()

            ' `intIdx` still at 1 means the sample had no header rows; the user gets an error
            ' message and the form closes.
            If intIdx = 1 Then

                Dim strMsg As String
                strMsg = g_ClsAppMessage.GetMessage("Message035")

                ''メッセージボックス
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Me.Close()
                Exit Sub

            End If

        Catch ex As Exception
            ' Exceptions are written to the release log and not rethrown, so the load handler
            ' continues with whatever slots were filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

        Finally
            ' `Finally` disconnects whether the query succeeded, failed or returned early.
            If connSQLITE IsNot Nothing Then connSQLITE.Disconnect()                  'データベース切断

        End Try

    End Sub

#End Region


End Class
