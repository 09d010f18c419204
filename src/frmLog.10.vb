' Drives the history log window: it sets the grouping checkboxes, rebuilds and selects nodes in
' tvwHistory, sorts lvwHistory, and exports its rows by printing, saving a file or copying to the
' clipboard. Export goes through MakeHistoryStream, which makes the selected tree path the title
' and passes the list view to g_ClsOther.ListView2Stream. Printing is split across calls:
' btnPrint_Click fills m_PrintAttr and m_SRforPrint and sets m_CountPage to 1, then
' pdcHistory_Print reads that reader one page per call. m_whereFrom decides whether the checkbox
' state is read from g_Setting when the form opens and written back when it closes.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO

Partial Public Class frmLog
	Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------
    '   Variables
    '---------------------------------------------------------------

    '-------------------------------------------------------------------------------
    'PROCEDURE:     SelectDevice
    '   機能：指定されたシリアルNo.の機器を選択する
    '   入力：sno   機器の機番
    '-------------------------------------------------------------------------------
    Public Sub SelectDevice(ByVal sno As String, ByVal refresh As Boolean)
        ' Turns on grouping by serial number only, optionally rebuilds the tree, then selects the
        ' root node whose text equals sno.
        Dim node As TreeNode

        ' 条件設定
        chkSerialNo.Checked = True
        ' With only chkSerialNo left checked, the loop below compares sno against root node text.
        chkStationID.Checked = False
        chkUserID.Checked = False

        ' ツリー表示更新
        If refresh Then
            ' m_DoNotExec is raised only around the rebuild. With refresh False the tree is
            ' searched as it already stands.
            m_DoNotExec = True
            RefreshHistoryTree()
            m_DoNotExec = False
        End If

        ' Only root nodes are searched, and no match leaves the selection unchanged. Each match is
        ' selected and expanded, so if two roots share the text, the last one ends up selected.
        For Each node In tvwHistory.Nodes
            If node.Text = sno Then
                tvwHistory.SelectedNode = node
                node.Expand()       ' 移動先ノードの階層展開
            End If
        Next

    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     initialView
    '   機能：表示の初期化をする
    '   入力：none
    '-------------------------------------------------------------------------------
    Public Sub initialView()

        ' The flag stays True through every checkbox and radio assignment and the tree refresh,
        ' and is cleared only at the end.
        m_DoNotExec = True

        '   機番、ステーションID、ユーザIDチェックマークの初期値を読み込む
        If (m_whereFrom = enumWhereFrom.MAIN) Then
            ' Only a window opened from MAIN restores saved values, which pairs with
            ' btnClose_Click writing them only for MAIN.
            chkSerialNo.Checked = g_Setting.frmLog_chkSerialNo
            chkStationID.Checked = g_Setting.frmLog_chkStationID
            chkUserID.Checked = g_Setting.frmLog_chkUserID
        ElseIf (m_whereFrom = enumWhereFrom.DEVICE) Then
            ' DEVICE opens with the same serial-number-only grouping that SelectDevice sets.
            chkSerialNo.Checked = True
            chkStationID.Checked = False
            chkUserID.Checked = False
        ElseIf (m_whereFrom = enumWhereFrom.RESULT) Then
            ' RESULT clears all three keys, which leads into the grpBase branch below. Any other
            ' m_whereFrom value leaves the checkboxes as they were.
            chkSerialNo.Checked = False
            chkStationID.Checked = False
            chkUserID.Checked = False
        End If

        ' The base choice is offered only when no key checkbox is on. For example, opening from
        ' RESULT shows grpBase with rdbDate checked. Any key turned on hides grpBase and forces
        ' rdbType.
        If (Not chkSerialNo.Checked) And (Not chkStationID.Checked) And (Not chkUserID.Checked) Then
            grpBase.Visible = True      ' 履歴階層のベース
            ' rdbDate is the default. From MAIN the saved rdbType value is then applied, and if it
            ' is False, rdbDate stays checked.
            rdbDate.Checked = True
            If (m_whereFrom = enumWhereFrom.MAIN) Then
                '   種別、年月チェックマークの初期値を読み込む
                rdbType.Checked = g_Setting.frmLog_rdbType
            End If
        Else
            grpBase.Visible = False     ' 履歴階層のベース
            rdbType.Checked = True
        End If

        '   履歴を表示する
        RefreshHistoryTree()

        m_DoNotExec = False

    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     SelectCalTestLog
    '   機能：指定されたシリアルNo.、履歴ノード、日付の履歴を選択する
    '   入力：serialno:     機器の機番
    '         nodeName:     履歴ノード
    '         dt:           選択日(この月を含む行を選択する)
    '-------------------------------------------------------------------------------
    Public Sub SelectCalTestLog(ByVal serialNo As String, ByVal nodeName As String, ByVal dt As DateTime)
        ' Selects a root node and its month child in the tree, sorts the list by column 5, newest
        ' first, and selects the rows matching serialNo and dt. For example, dt 2011-11-05 gives a
        ' month key of "2011/11".
        Dim node As TreeNode
        Dim node2 As TreeNode
        Dim item As ListViewItem
        Dim lvw As ListView

        ' データ抽出枠組みの設定（機番、ステーションID、ユーザＩＤ以外、機種、年月）
        Dim wnode As String = Format(dt, "yyyy/MM")

        ' 条件設定
        chkSerialNo.Checked = False
        ' The key checkboxes are cleared without raising m_DoNotExec and without a tree refresh,
        ' so the search below runs on the existing nodes.
        chkStationID.Checked = False
        chkUserID.Checked = False
        rdbType.Checked = True

        ' ツリービュー選択(機種と指定年月)
        For Each node In tvwHistory.Nodes
            ' Only the first root matching nodeName is used. If no month child matches, that root
            ' stays selected, and if no root matches, the selection is left as it was.
            If node.Text = nodeName Then
                tvwHistory.SelectedNode = node
                For Each node2 In node.Nodes
                    If node2.Text = wnode Then
                        tvwHistory.SelectedNode = node2
                        Exit For
                    End If
                Next
                Exit For
            End If
        Next

        ' 起動時自動表示(製造日時のソート)
        lvw = lvwHistory
        With lvw
            .BeginUpdate()
            ' The sorter is stored on the list view, and lvwHistory_ColumnClick later casts it
            ' back to General.Comparer to read the current order per column.
            .ListViewItemSorter = m_Comp.Sorter(5, General.Comparer.SortOrder.Descending, General.Comparer.SortType.ByDateTime)
            .Sort()
            .EndUpdate()
        End With
        ' Clears only the local reference; lvwHistory itself is untouched.
        lvw = Nothing

        ' 履歴項目選択
        For Each item In lvwHistory.Items
            ' And does not short-circuit, so CDate runs on every row and throws if column 5 is not
            ' a date. Nothing here catches that, so it reaches the caller. The comparison uses the
            ' full DateTime, so the time of day must match too.
            If item.SubItems(1).Text = serialNo And CDate(item.SubItems(5).Text) = dt Then
                item.Selected = True
            End If
        Next

    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     lvwHistory_ColumnClick
    '   機能：選択された項目の備考コラムをソートする
    '   入力：sender:   呼び出し元のコントロール
    '         e:        イベントパラメータ
    '-------------------------------------------------------------------------------
    Private Sub lvwHistory_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwHistory.ColumnClick
        Dim sortType As General.Comparer.SortType       ' ソートタイプ(数値,日時,文字列)
        ' sender is late-bound under Option Strict Off, so Columns, BeginUpdate and
        ' ListViewItemSorter are resolved at run time. Any failure lands in the Catch below.
        Try
            ' check sortable
            If sender.Columns(0).Text = g_ClsAppMessage.GetMessage("String141") Then
                ' A list whose first header equals message String141 is treated as unsortable, and
                ' the click is ignored.
                Exit Sub
            End If

            sender.BeginUpdate()
            '----------------------------------------------------------------------------
            '  ソートの種類を設定する
            '   数値： 機種、シリアルNo.、
            '   日時： 製造日
            '       検査日時、校正日時を使用するかは条件による
            '   文字列： それ以外
            '----------------------------------------------------------------------------
            If lvwHistory.Columns.Count > 1 AndAlso e.Column = 0 Then			'機種またはメッセージ
                ' Column 0 sorts as a number only when there is more than one column. A
                ' single-column list sorts column 0 as a string.
                sortType = General.Comparer.SortType.ByDecimal
            ElseIf e.Column = 5 Then                                          ' 製造日
                sortType = General.Comparer.SortType.ByDateTime
            Else
                sortType = General.Comparer.SortType.ByString                  ' その他
            End If

            ' The current sorter's indexer gives the order stored for the clicked column, and that
            ' value, negated with Not, becomes the new order. If no sorter has been set yet, the
            ' cast yields Nothing and the indexing throws into the Catch.
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not CType(sender.ListViewItemSorter, General.Comparer)(e.Column), sortType)
            sender.Sort()
            sender.EndUpdate()
        Catch ex As Exception
            ' Failures are logged with their stack trace in RELEASE mode, and the user sees only
            ' the generic Message000.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim szErrMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szErrMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     btnClose_Click
    '   機能：ハンドラー：閉じるボタンイベント
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        '--------------------------------------------------------------------------------------
        '   機番、ステーションID、ユーザIDチェックマーク、基本1:機種日付、2:基本日付、
        '   種別、年月を保存する(初回起動時に読み込む)
        '--------------------------------------------------------------------------------------
        If m_whereFrom = enumWhereFrom.MAIN Then
            ' Saves the state that initialView reads back, but only for the MAIN entry point.
            WriteCurrentValue()
        End If

        ' Closing raises Closed, handled by frmHistory_Closed below.
        Me.Close()

    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     frmHistory_Closed
    '   機能：ハンドラー：閉じたイベント
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub frmHistory_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        ' Assumes the form was shown with an Owner. It detaches from the owner, disposes itself,
        ' and then has the main form refresh its device list.
        Me.Owner.RemoveOwnedForm(Me)
        Me.Dispose()
        mdlCalibrationStation.g_MainForm.RefreshDeviceList()

    End Sub

    '===========================================================================================
    'コントロールのイベントハンドラー
    '-------------------------------------------------------------------------------
    'PROCEDURE:     btnPrint_Click
    '   機能：ハンドラー：操作履歴を印刷する
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' Asks for confirmation, builds per-column widths and alignments, loads the tab-separated
        ' history into m_SRforPrint, and starts a print job that pdcHistory_Print renders page by
        ' page.
        Dim pdc As System.Drawing.Printing.PrintDocument
        Dim szMessage As String
        Dim szPrinter As String
        Dim stf As StringFormat         'Stringを描画するためのあれ
        Dim stfRight As StringFormat
        Dim stfCenter As StringFormat
        Dim i As Int16
        Dim ms As MemoryStream
        Dim intmn As Single
        Try
            '---------------------------------------------------------------------------------------
            '   印刷するか問い合わせる
            '---------------------------------------------------------------------------------------
            szMessage = g_ClsAppMessage.GetMessage("Message037")
            If (MessageBox.Show(szMessage, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel) Then
                Exit Sub
            End If

            '--------------------------------------------------------------------------------------
            '   プリンターの有無によりプリンター名を取得する
            '--------------------------------------------------------------------------------------
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                szPrinter = g_Setting.Printer
            Else
                ' An empty name leaves the PrintDocument on its default printer.
                szPrinter = ""
            End If

            '------------------------------------------------------------------------------
            'ヘッダー文字列を右寄せと中央に設定する
            '------------------------------------------------------------------------------
            stfRight = New StringFormat
            stfRight.Alignment = StringAlignment.Far
            stfCenter = New StringFormat
            stfCenter.Alignment = StringAlignment.Center
            stf = New StringFormat
            stf.Alignment = StringAlignment.Near

            ' One entry per list column. pdcHistory_Print indexes it by field position within each
            ' line.
            ReDim m_PrintAttr(lvwHistory.Columns.Count - 1)

            ' Scales screen column widths to the print font. For example, a print size of 8 with a
            ' form font of 9 gives about 0.889, so a 90-pixel column prints 80 wide.
            intmn = m_fntNormalSize / Me.Font.Size

            '-----------------------------------------------------------------------------------
            'コラムの印刷情報を設定する
            '-----------------------------------------------------------------------------------
            For i = 0 To lvwHistory.Columns.Count - 1
                m_PrintAttr(i).Width = lvwHistory.Columns.Item(i).Width * intmn
                Select Case lvwHistory.Columns.Item(i).TextAlign
                    Case HorizontalAlignment.Center
                        m_PrintAttr(i).StrFormat = stfCenter
                    Case HorizontalAlignment.Left
                        m_PrintAttr(i).StrFormat = stf
                    Case HorizontalAlignment.Right
                        m_PrintAttr(i).StrFormat = stfRight
                End Select
            Next i

            '--------------------------------------------------------------------------------
            'リストビューにあるアイテムを１つの文字列としてメモリストリームに取得する
            '--------------------------------------------------------------------------------
            ms = MakeHistoryStream(vbTab)

            ' Kept in a field because PrintPage is raised once per page, and each call continues
            ' reading where the previous one stopped.
            m_SRforPrint = New StreamReader(ms)
            '------------------------------------------------------------------------------------
            'プリンターの設定
            '------------------------------------------------------------------------------------
            pdc = New Printing.PrintDocument

            If szPrinter <> "" Then
                pdc.PrinterSettings.PrinterName = szPrinter
            End If
            ' PrintDocument margins are in hundredths of an inch, so the left margin is 0.1 inch
            ' and the bottom margin is 0.8 inch.
            pdc.DefaultPageSettings.Margins.Left = 10
            pdc.DefaultPageSettings.Margins.Right = 40
            pdc.DefaultPageSettings.Margins.Top = 40
            pdc.DefaultPageSettings.Margins.Bottom = 80
            pdc.DefaultPageSettings.Landscape = False

            ' A page count of 1 makes pdcHistory_Print run its first-page setup: the page total,
            ' the title, the timestamp and the column names.
            m_CountPage = 1
            pdc.DocumentName = Application.ProductName
            ' The handler is attached to a new PrintDocument on each click, so handlers do not
            ' pile up on one document.
            AddHandler pdc.PrintPage, AddressOf pdcHistory_Print
            ' A Win32Exception from printing is written only to debug output, with no message to
            ' the user.
            Try
                '------------------------------------------------------------------------------
                'プリント
                '------------------------------------------------------------------------------
                pdc.Print()
            Catch w32ex As System.ComponentModel.Win32Exception
                System.Diagnostics.Debug.WriteLine(w32ex.ErrorCode)
            End Try
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            szMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     btnSave_Click
    '   機能：ハンドラー：操作履歴をファイルに保存する
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim szMessage As String
        Dim sfd As SaveFileDialog
        Dim fs As FileStream
        Dim ms As MemoryStream
        Dim sr As StreamReader
        Dim szTmpInfo As String
        Dim sw As StreamWriter
        Dim sep As String
        Try
            ' Suggests a default CSV name and asks before overwriting an existing file.
            sfd = New SaveFileDialog

            sfd.FileName = "Sample.csv"
            sfd.OverwritePrompt = True
            sfd.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
            If sfd.ShowDialog() = DialogResult.Cancel Then
                Exit Sub
            End If

            ' The file uses the separator that separator() returns, while printing and the
            ' clipboard use a tab.
            sep = separator()

            ms = MakeHistoryStream(sep)

            ' The whole export is read into one string before the target file is created.
            sr = New StreamReader(ms)
            szTmpInfo = sr.ReadToEnd()
            sr.Close()
            fs = New FileStream(sfd.FileName, FileMode.Create)
            ' Encoding.Default writes in the system's ANSI code page. Closing the writer also
            ' closes the FileStream under it.
            sw = New StreamWriter(fs, System.Text.Encoding.Default)
            sw.Write(szTmpInfo)
            sw.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            szMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     btnClipBoard_Click
    '   機能：ハンドラー：操作履歴をクリップボードへコピーする
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim ms As MemoryStream
        Dim sr As StreamReader
        Dim szTmpInfo As String
        Dim szMessage As String
        Try
            ' Tab-separated text, in the same layout that printing reads.
            ms = MakeHistoryStream(vbTab)

            sr = New StreamReader(ms)
            szTmpInfo = sr.ReadToEnd()
            sr.Close()
            ' Passing True keeps the text on the clipboard after the application exits.
            Clipboard.SetDataObject(szTmpInfo, True)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            szMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'PROCEDURE:     MakeHistoryStream
    '   機能：ヒストリストリームの作成
    '   入力：sep   ヒストリコマンド取得時のセパレータ
    '   出力：MemoryStream
    '-------------------------------------------------------------------------------
    Private Function MakeHistoryStream(ByVal sep As String) As MemoryStream
        ' Builds the export title from the selected tree path, root first, and hands it with the
        ' list view and separator to ListView2Stream.
        Dim szDeviceName As String = ""
        Dim nodeSel As TreeNode
        Dim szSpace As String

        '---------------------------------------------------------------------------------------------
        '機種表示			階層
        'DR-3M-L			   (1)
        '  2010/10			   (2)
        '    測定日：2011/11/05	(3)
        '		そのまた下階層…
        '---------------------------------------------------------------------------------------------

        '---------------------------------------------------------------------------------------------
        '選択されているノードを起点に、親ノードがなくなるまで表示文字列を作る
        '先頭に階層分のスペースを入れる
        '---------------------------------------------------------------------------------------------
        nodeSel = tvwHistory.SelectedNode
        ' Each step prepends the parent's text, with three spaces after every name except the
        ' deepest. For example, a date node under "2010/10" under "DR-3M-L" gives "DR-3M-L
        ' 2010/10   " followed by the date text. With no selection the title is empty.
        szSpace = ""
        Do Until (nodeSel Is Nothing)
            szDeviceName = nodeSel.Text & szSpace & szDeviceName
            nodeSel = nodeSel.Parent
            szSpace = "   "
        Loop

        '---------------------------------------------------------------------------------------------
        'リストビューにあるアイテムを１つの文字列としてメモリストリームに取得する
        'ヒストリコマンド取得時
        'ヘッダーに対象の件数を入れる
        '---------------------------------------------------------------------------------------------
        Return g_ClsOther.ListView2Stream(lvwHistory, szDeviceName, sep)

    End Function

    '-------------------------------------------------------------------------------
    'PROCEDURE:     pdcHistory_Print
    '   機能：ハンドラー：Print
    '   入力：sender    コントロール
    '         e         イベント引数
    '-------------------------------------------------------------------------------
    Private Sub pdcHistory_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Draws one page per call. On page 1 it counts the total pages, rewinds the stream, and
        ' reads the title line and column-name line. Every page then draws the title, timestamp,
        ' page number, column names and a rule, followed by data rows until the page is full.
        Dim fntTitleFont As Font                'タイトルのフォントへの参照
        Dim fntHeaderFont As Font               'ヘッダーのフォントへの参照
        Dim fntNormal As Font                   'ノーマルのフォントへの参照
        Dim brs As SolidBrush
        Dim pen As Pen
        Dim penT As Pen
        Dim sep As String 'ヒストリコマンド取得時のセパレータ
        Dim stf As StringFormat         'Stringを描画するためのあれ
        Dim stfRight As StringFormat
        Dim fltHeight As Integer
        Dim iLines As Integer
        Dim i As Integer
        Dim j As Integer
        Dim intHt As Integer
        Dim szitm As String
        Dim szIn As String
        Dim szbf As String
        Dim intSpace As Short
        Dim szMessage As String
        Try
            fntTitleFont = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 14, System.Drawing.FontStyle.Bold)
            fntHeaderFont = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 11, System.Drawing.FontStyle.Bold)
            fntNormal = New System.Drawing.Font(Me.Font.Name, m_fntNormalSize, System.Drawing.FontStyle.Regular)
            brs = New SolidBrush(System.Drawing.Color.Black)
            pen = New Pen(System.Drawing.Color.Black, 1)
            penT = New Pen(System.Drawing.Color.Black, 2)
            sep = vbTab

            stfRight = New StringFormat
            stfRight.Alignment = StringAlignment.Far
            stf = New StringFormat
            stf.Alignment = StringAlignment.Near

            ' Row height is the font height plus 2, converted to an Integer.
            fltHeight = CInt(fntNormal.GetHeight(e.Graphics) + 2)

            ' Rows per page. CInt rounds half to even, so 1000 / 16 = 62.5 gives 62.
            iLines = CInt(e.MarginBounds.Height / fltHeight)

            i = 0
            ' Half the font height is added to each column width as a gap.
            intSpace = fntNormal.Height / 2
            szbf = ""
            '-----------------------------------------------------------------------------------
            'コラムの総ページ数を計算する
            '-----------------------------------------------------------------------------------
            If (m_CountPage = 1) Then
                ' Skips the title and column-name lines so that only data rows are counted.
                szIn = m_SRforPrint.ReadLine
                szIn = m_SRforPrint.ReadLine

                m_TotalPage = 1

                Dim iItems As Int32
                Dim CountY As Int32

                iItems = 0
                CountY = 0

                ' Each page reserves four lines: title, page number, a blank line and the column
                ' names. This matches the i values used in the drawing below, where data rows
                ' start at i = 4.
                CountY += 3                          'ヘッダータイトル
                CountY += 1                         'コラム名

                j = CountY
                Do

                    szIn = m_SRforPrint.ReadLine()
                    If szIn Is Nothing Then Exit Do
                    iItems += 1
                    j += 1

                    ' A new page is counted only when the row position passes iLines - 1 and more
                    ' data follows. Row counting on that page then resumes at 5.
                    If j > iLines - 1 And m_SRforPrint.Peek() > -1 Then			            'その他のページのヘッダーと表題
                        CountY += 3
                        CountY += 1
                        j = 5
                        m_TotalPage += 1
                    End If
                Loop

                '-----------------------------------------------------------------------------------
                'ページ数を決定する
                '-----------------------------------------------------------------------------------
                m_TotalPage = -Int(-((iItems + CountY) / iLines))

                ' The line above rounds up, because -Int(-x) is a ceiling. For example, 120 rows
                ' at 62 lines per page give page breaks after rows 58 and 116, so CountY is 12 and
                ' (120 + 12) / 62 rounds up to 3. The stream is then rewound to re-read the header
                ' lines.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                m_HeaderTitle = m_SRforPrint.ReadLine()
                ' The timestamp is captured once on page 1, so every page shows the same time. "G"
                ' is the general date and time format of the current culture.
                m_HeaderDateTime = Format(Now, "G")     '2012/05/15 15:58
            End If

            ' i counts lines from the top margin, so each line is drawn at Top + i × row height.
            intHt = e.MarginBounds.Top + (i * fltHeight)
            e.Graphics.DrawString(m_HeaderTitle, fntTitleFont, brs, e.MarginBounds.Left, intHt, stf)
            e.Graphics.DrawString(m_HeaderDateTime, fntHeaderFont, brs, e.MarginBounds.Right, intHt, stfRight)
            i += 1

            intHt = e.MarginBounds.Top + (i * fltHeight)
            e.Graphics.DrawString(CStr(m_CountPage) & " / " & CStr(m_TotalPage), fntHeaderFont, brs, e.MarginBounds.Right, intHt, stfRight)
            ' Skipping two lines leaves a blank line between the page number and the column names.
            i += 2

            If m_CountPage = 1 Then
                ' The column names are read once and reused on every later page.
                m_LogColName = m_SRforPrint.ReadLine()
            End If
            szitm = m_LogColName
            intHt = e.MarginBounds.Top + (i * fltHeight)

            Dim intLeft As Int32
            ' Splits the line at each tab and draws each field in its column's rectangle and
            ' alignment, moving right by width plus gap. For "A<tab>B", A goes to column 0 and B
            ' to column 1. The loop stops when the remainder is empty, so a trailing empty field
            ' is not drawn.
            j = 1
            intLeft = 0
            Do
                If InStr(szitm, sep) > 0 Then
                    szbf = Strings.Left(szitm, InStr(szitm, sep) - 1)
                    szitm = Mid(szitm, InStr(szitm, sep) + 1)
                Else
                    If szitm = "" Then Exit Do
                    szbf = szitm
                    szitm = ""
                End If
                e.Graphics.DrawString(szbf, fntNormal, brs, New RectangleF(e.MarginBounds.Left + intLeft, intHt, m_PrintAttr(j - 1).Width + intSpace, fntNormal.GetHeight(e.Graphics)), m_PrintAttr(j - 1).StrFormat)
                intLeft += (m_PrintAttr(j - 1).Width + intSpace)
                j += 1
            Loop
            i += 1
            ' The rule sits just under the header text, using the font's actual height.
            intHt += fntNormal.GetHeight(e.Graphics)
            e.Graphics.DrawLine(pen, e.MarginBounds.Left, intHt, e.MarginBounds.Right, intHt)

            ' Draws data rows until the page is full or the stream ends.
            Do While i < iLines
                szitm = m_SRforPrint.ReadLine

                If szitm Is Nothing Then
                    Exit Do
                End If
                intHt = e.MarginBounds.Top + (i * fltHeight)

                j = 1
                intLeft = 0
                Do
                    If InStr(szitm, sep) > 0 Then
                        szbf = Strings.Left(szitm, InStr(szitm, sep) - 1)
                        szitm = Mid(szitm, InStr(szitm, sep) + 1)
                    Else
                        If szitm = "" Then Exit Do
                        szbf = szitm
                        szitm = ""
                    End If
                    e.Graphics.DrawString(szbf, fntNormal, brs, New RectangleF(e.MarginBounds.Left + intLeft, intHt, m_PrintAttr(j - 1).Width + intSpace, fntNormal.GetHeight(e.Graphics)), m_PrintAttr(j - 1).StrFormat)
                    intLeft += (m_PrintAttr(j - 1).Width + intSpace)
                    j += 1
                Loop
                i += 1
            Loop

            m_CountPage += 1

            ' szitm is Nothing only when the stream ran out; after a full page it holds an empty
            ' remainder. Another page is requested only if the reader still has data, so a page
            ' ending exactly on the last row stops the job.
            If (Not (szitm Is Nothing)) And m_SRforPrint.Peek() > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As Exception
            ' An error on any page is logged and shown. HasMorePages then keeps its default of
            ' False, which ends the job.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            szMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
