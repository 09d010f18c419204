' Shows one log record from the database in a list view and lets the user print it, save it as a
' CSV file or copy it to the clipboard. The caller sets the Log properties before the form loads.
' Load then calls LeakSnap when LogType is 1 and NormalSnap otherwise, and each one fills the list
' columns, the rows and the serial number and period boxes. MakeLogStream turns those header boxes
' and the whole list into separated text lines, and all three output buttons use it. For printing,
' the stream is kept in m_SRforPrint and the chosen PrintPage handler reads it across pages, with
' m_CountPage marking the first page, where the page total is counted, the stream is rewound and
' DrawReportHeader draws the header block.
Imports DockingE2.General
Public Class frmSnap
#Region "プロパティ 履歴表示領域"
    ''' <summary>
    ''' Log_Headへのindexキー
    ''' </summary>
    Public Property LogID() As Integer
        Set(ByVal Value As Integer)
            ' Used as the SEQNO value that LeakSnap and NormalSnap put into their LOG_HEAD
            ' queries, so it must be set before the form loads.
            m_LogID = Value
        End Set
        Get
            LogID = m_LogID
        End Get
    End Property
    ''' <summary>
    ''' Log_Headへのindexキー
    ''' </summary>
    Dim m_LogID As Integer
    Public Property LogSerialNo() As String
        Set(ByVal Value As String)
            ' Shown in the window title and the serial box, and used as the SerialNo filter in
            ' every data query, with single quotes doubled before it goes into the SQL text.
            m_LogSerialNo = Value
        End Set
        Get
            LogSerialNo = m_LogSerialNo
        End Get
    End Property
    Dim m_LogSerialNo As String
    Public Property LogSamID() As String
        Set(ByVal Value As String)
            m_LogSamID = Value
        End Set
        Get
            LogSamID = m_LogSamID
        End Get
    End Property
    Dim m_LogSamID As String
    ''' <summary>
    ''' 機種情報
    ''' </summary>
    Public Property LogModel() As String
        Set(ByVal Value As String)
            ' The model text starts the window title and the first output line, and NormalSnap
            ' also filters power events by it.
            m_LogModel = Value
        End Set
        Get
            LogModel = m_LogModel
        End Get
    End Property
    ''' <summary>
    ''' 機種情報
    ''' </summary>
    Dim m_LogModel As String
    ''' <summary>
    ''' 0:Snapshot 1:Leak
    ''' </summary>
    Public Property LogType() As Integer
        Set(ByVal Value As Integer)
            ' Only the value 1 selects the leak loader, caption and print handler; every other
            ' value takes the snapshot path.
            m_LogType = Value
        End Set
        Get
            LogType = m_LogType
        End Get
    End Property
    ''' <summary>
    ''' 0:Snapshot 1:Leak
    ''' </summary>
    Dim m_LogType As Integer
    Public Property LogSamDate() As Date
        Set(ByVal Value As Date)
            ' NormalSnap uses this as the reference time when it searches for the period, and as
            ' the fallback for both ends of the period; LeakSnap passes it to PonPoff.
            m_LogSamDate = Value
        End Set
        Get
            LogSamDate = m_LogSamDate
        End Get
    End Property
    Dim m_LogSamDate As Date
    ''' <summary>
    ''' 期間開始情報
    ''' </summary>
    Dim m_LogStart As Date
    ''' <summary>
    ''' 期間終了情報
    ''' </summary>
    Dim m_LogEnd As Date
    ''' <summary>
    ''' sr for print
    ''' </summary>
    Dim m_SRforPrint As System.IO.StreamReader
    ''' <summary>
    ''' カウント用ページ数
    ''' </summary>
    Dim m_CountPage As Integer
    ''' <summary>
    ''' Computed once while the first page prints, and drawn as "page / total" on every page.
    ''' </summary>
    Dim m_TotalPage As Integer
    ''' <summary>
    ''' First stream line, read on page 1 and reused as the title of each later page.
    ''' </summary>
    Dim m_HeaderTitle As String = ""
    Dim m_HeaderDateTime As String = ""
    ''' <summary>
    ''' Column-name line, read on page 1 only and redrawn at the top of the table on every page.
    ''' </summary>
    Dim m_LogColName As String = ""
    Dim m_DoNotExec As Boolean = True

#End Region
#Region "イベントハンドラ"
#Region "印刷ボタンイベント「btnPrint_Click」"
    ''' <summary>
    ''' 印刷ボタンイベント
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim vMsg As String
        Dim vStream As System.IO.MemoryStream
        Dim vdoc As Printing.PrintDocument
        Dim vPrinterName As String
        Try
            ' Only Cancel stops here; OK goes on to print.
            vMsg = g_ClsAppMessage.GetMessage("Message037") '"印刷を実行しますがよろしいですか？"
            Select Case MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                Case Windows.Forms.DialogResult.Cancel
                    Return
            End Select
            ' When the configured printer is not found, the name stays empty and PrinterSettings
            ' keeps the system default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                vPrinterName = g_Setting.Printer
            Else
                vPrinterName = ""
            End If
            ' Tab is used here whatever the save separator is, because both page handlers split
            ' lines on vbTab.
            vStream = MakeLogStream(vbTab)
            ' Kept in a field, not a local, because PrintPage fires once per page and each call
            ' goes on reading where the last one stopped.
            m_SRforPrint = New System.IO.StreamReader(vStream)
            vdoc = New System.Drawing.Printing.PrintDocument
            If vPrinterName <> "" Then vdoc.PrinterSettings.PrinterName = vPrinterName
            ' PrintDocument margins are in hundredths of an inch, so the bottom margin of 80
            ' leaves 0.8 inch, the widest of the four.
            vdoc.DefaultPageSettings.Margins.Left = 10
            vdoc.DefaultPageSettings.Margins.Right = 40
            vdoc.DefaultPageSettings.Margins.Top = 40
            vdoc.DefaultPageSettings.Margins.Bottom = 80
            vdoc.DefaultPageSettings.Landscape = False
            ' Must be 1 before Print, since the handlers do their page counting, stream rewind and
            ' header reading only when it equals 1.
            m_CountPage = 1
            vdoc.DocumentName = Application.ProductName
            If m_LogType = 1 Then
                ' The leak and snapshot layouts differ in how many fixed columns sit at set
                ' offsets: five against four.
                AddHandler vdoc.PrintPage, AddressOf pdcListLeak_Print
            Else
                AddHandler vdoc.PrintPage, AddressOf pdcListSnap_Print
            End If
            Try
                ' Print calls the PrintPage handler page by page until it sets HasMorePages to
                ' False. A Win32Exception from the printer is only written to debug output, with
                ' no message to the user.
                vdoc.Print()
            Catch ex2 As System.ComponentModel.Win32Exception
                Debug.WriteLine(ex2.ErrorCode)
            End Try
        Catch ex As Exception
            ' Any other failure is logged with its stack trace and reported with the generic error
            ' message.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            vMsg = g_ClsAppMessage.GetMessage("Message000") '"処理中に異常が発生しました。"
            MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region
#Region "保存ボタンイベント「btnSave_Click」"
    ''' <summary>
    ''' 保存ボタンイベント
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim vMsg As String
        Try
            Dim vSF As New System.Windows.Forms.SaveFileDialog()
            Dim vFl As System.IO.FileStream
            Dim vSW As System.IO.StreamWriter
            Dim vStream As System.IO.MemoryStream
            Dim vSR As System.IO.StreamReader
            Dim vData As String
            ' Only a suggested name; the path chosen in the dialog is what gets written.
            vSF.FileName = "Sample.csv"
            vSF.OverwritePrompt = True
            vSF.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
            Select Case vSF.ShowDialog()
                Case Windows.Forms.DialogResult.Cancel
                    Return
            End Select
            ' Uses separator rather than vbTab, so the saved text may use a different delimiter
            ' from the printed and copied text.
            vStream = MakeLogStream(separator)
            vSR = New System.IO.StreamReader(vStream)
            ' The whole text is read back into a string so it can be re-encoded: the MemoryStream
            ' holds the StreamWriter's default UTF-8, while the file is written with
            ' Encoding.Default, the system ANSI code page.
            vData = vSR.ReadToEnd
            vSR.Close()
            ' FileMode.Create truncates an existing file; OverwritePrompt has already asked the
            ' user about that.
            vFl = New System.IO.FileStream(vSF.FileName, IO.FileMode.Create)
            vSW = New System.IO.StreamWriter(vFl, System.Text.Encoding.Default)
            vSW.Write(vData)
            vSW.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            vMsg = g_ClsAppMessage.GetMessage("Message000")  '処理中に異常が発生しました。
            MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "コピーボタンイベント「btnClipBoard_Click」"
    ''' <summary>
    ''' コピーボタンイベント
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim vMsg As String
        Try
            Dim vStream As System.IO.MemoryStream
            Dim vSR As System.IO.StreamReader
            Dim vData As String

            vStream = MakeLogStream(vbTab)
            vSR = New System.IO.StreamReader(vStream)
            vData = vSR.ReadToEnd
            vSR.Close()
            ' Passing True keeps the text on the clipboard after the application exits.
            Clipboard.SetDataObject(vData, True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            vMsg = g_ClsAppMessage.GetMessage("Message000")  '"処理中に異常が発生しました。"
            MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "終了ボタンイベント「btnClose_Click」"
    ''' <summary>
    ''' 終了ボタンイベント
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
#End Region
#Region "印刷データ作成処理「MakeLogStream」"
    ''' <summary>
    ''' Output layout, in order: the model and caption; the two labels from String141 and String142;
    ''' the date label and period; the serial label and number; the list's column captions; then one
    ''' line per list item. Every line ends in CRLF and its fields are joined by sep. The print
    ''' handlers depend on exactly this order: one title line, three label/value lines for
    ''' DrawReportHeader, one column line, then the rows.
    ''' </summary>
    Private Function MakeLogStream(ByVal sep As String) As System.IO.MemoryStream
        Dim mstream As New System.IO.MemoryStream
        ' The writer is flushed but not closed, because closing it would also close mstream; Flush
        ' and the Seek to 0 leave the stream ready for the caller to read from the start.
        Dim msw As New System.IO.StreamWriter(mstream)
        Dim vData As String = ""
        Dim vCol As Object
        Dim vItem As Object
        Dim vColNo As Integer
        Dim vCaption As String
        If m_LogType = 1 Then
            vCaption = g_ClsAppMessage.GetMessage("String133")  '"Leak Log"
        Else
            vCaption = g_ClsAppMessage.GetMessage("String134")  '"SNAPSHOT"
        End If
        msw.Write(m_LogModel & " " & vCaption)
        msw.Write(vbCrLf)
        msw.Write(g_ClsAppMessage.GetMessage("String141"))  '"Made By"
        msw.Write(sep)
        msw.Write(g_ClsAppMessage.GetMessage("String142"))  '"Date"
        msw.Write(vbCrLf)
        msw.Write(lblDateTime.Text)
        msw.Write(sep)
        msw.Write(txtDateTime.Text)
        msw.Write(vbCrLf)
        msw.Write(lblSerialNo.Text)
        msw.Write(sep)
        msw.Write(txtSerialNo.Text)
        msw.Write(vbCrLf)
        vData = ""
        ' vData is empty before the first field and sep after it, so the separator goes only
        ' between fields; three columns A, B and C give A, sep, B, sep, C.
        For Each vCol In lvwLogList.Columns
            msw.Write(vData)
            msw.Write(vCol.Text)
            vData = sep
        Next
        msw.Write(vbCrLf)
        For Each vItem In lvwLogList.Items
            vData = ""
            ' Each row is written with exactly Columns.Count fields. An item with fewer subitems
            ' than columns would raise ArgumentOutOfRangeException, which the calling button
            ' handlers catch. The late-bound vCol and vItem need Option Strict Off.
            For vColNo = 0 To lvwLogList.Columns.Count - 1
                msw.Write(vData)
                msw.Write(vItem.SubItems(vColNo).Text)
                vData = sep
            Next
            msw.Write(vbCrLf)
        Next
        msw.Flush()
        mstream.Seek(0, IO.SeekOrigin.Begin)
        Return mstream
    End Function
#End Region
#Region "印刷イベント「pdcListLeak_Print」"
    ''' <summary>
    ''' 印刷処理
    ''' </summary>
    Private Sub pdcListLeak_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            'グラフィックに利用するフォント
            Dim hdFont As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 14, System.Drawing.FontStyle.Bold)
            Dim hdFont2 As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 11, System.Drawing.FontStyle.Bold)
            Dim dtFont As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 9)
            'グラフィックに利用するブラシ
            Dim brs As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            '線の種類を定義する
            Dim pn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 1)
            Dim hkpn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 2)
            Dim sep As String = vbTab
            Dim RightAlign As System.Drawing.StringFormat
            Dim RightAlign2 As System.Drawing.StringFormat

            RightAlign = New System.Drawing.StringFormat
            ' Despite the names, RightAlign uses Near, so text drawn with it starts at the given
            ' x, while RightAlign2 uses Far, so text ends at the given x.
            RightAlign.Alignment = StringAlignment.Near
            RightAlign2 = New System.Drawing.StringFormat
            RightAlign2.Alignment = StringAlignment.Far

            Dim ptrLineHeight As Integer
            Dim ptrHeight As Integer = 0
            Dim ptPageHeight As Integer = 0

            ' The row pitch is the 9-point font height plus 2 units, converted to Integer.
            ptrLineHeight = dtFont.GetHeight(e.Graphics) + CInt(2)
            ' Rows that fit inside the margins. For example, a margin height of 980 and a pitch of
            ' 16 give CInt(61.25) = 61 rows per page.
            ptPageHeight = CInt((e.MarginBounds.Height) / ptrLineHeight)

            Dim cnt_r As Integer = 0    '--- Row of Printing
            Dim cnt_s As Integer

            Dim strBuff As String
            Dim strOne As String
            Dim strALL As String
            Dim cnt As Integer
            Dim cnt2 As Integer

            ' First-page setup: skip the title, count the lines after it and estimate the page
            ' total, then rewind and read the title again.
            If m_CountPage = 1 Then
                strBuff = m_SRforPrint.ReadLine

                m_TotalPage = 1
                cnt = 0
                Dim nl_cnt As Integer = 0
                cnt2 = 0
                ' cnt2 holds the rows used by anything other than data. Page 1 starts at 5, and
                ' each extra page adds 4 for its header and column rows.
                cnt2 = cnt2 + 3     'Header3Row
                cnt2 = cnt2 + 3     'Col3Row
                cnt2 = cnt2 - 1     '＋開始行
                cnt = cnt2
                Do
                    strBuff = m_SRforPrint.ReadLine
                    If strBuff Is Nothing Then Exit Do
                    nl_cnt = nl_cnt + 1
                    cnt = cnt + 1
                    ' A page break is counted only when the row counter passes the last row and
                    ' the reader still has text, so a last line that exactly fills a page adds no
                    ' empty page.
                    If cnt > ptPageHeight - 1 And m_SRforPrint.Peek > -1 Then
                        cnt2 = cnt2 + 3             'Header3Row
                        cnt2 = cnt2 + 1             'Col1Row
                        cnt = 5
                        m_TotalPage = m_TotalPage + 1
                    End If
                Loop
                ' -Int(-x) is the ceiling of x, and it replaces the count kept in the loop.
                ' Example: 100 lines after the title on 61-row pages break once after 56 lines,
                ' making cnt2 9, so the total is the ceiling of 109 / 61, which is 2.
                m_TotalPage = -Int(-((nl_cnt + cnt2) / ptPageHeight))
                ' Rewinding the base stream works here because the loop read to the end, which
                ' leaves the reader's buffer empty; if the loop had stopped early, buffered text
                ' would come back before the rewound data.
                Call m_SRforPrint.BaseStream.Seek(0, IO.SeekOrigin.Begin)   '先頭に戻す
                m_HeaderTitle = m_SRforPrint.ReadLine
                ' The print time is taken once so every page shows the same time.
                m_HeaderDateTime = Format(Now, "G")
            End If

            'Draw Header & Footer 
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
            ' Row 0 holds the title at the left and the print time ending at the right margin. Row
            ' 1 holds the page number, and the rows then go on at 3, leaving row 2 blank.
            e.Graphics.DrawString(m_HeaderTitle, hdFont, brs, e.MarginBounds.Left, ptrHeight, RightAlign)
            e.Graphics.DrawString(m_HeaderDateTime, hdFont2, brs, e.MarginBounds.Right, ptrHeight, RightAlign2)
            cnt_r = cnt_r + 1
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
            e.Graphics.DrawString(CStr(m_CountPage) + " / " + (CStr(m_TotalPage)), hdFont2, brs, e.MarginBounds.Right, ptrHeight, RightAlign2)
            cnt_r = cnt_r + 2
            'Print each line of the file.
            If m_CountPage = 1 Then
                ' Called before the column line is read, since it consumes the three label/value
                ' lines that follow the title; it advances cnt_r through ByRef.
                Call DrawReportHeader(cnt_r, e)
            End If
            If m_CountPage = 1 Then
                ' Read on page 1 only; later pages redraw the stored text.
                m_LogColName = m_SRforPrint.ReadLine

            End If

            strALL = m_LogColName
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight

            ' Each field is cut at the first tab: Left keeps the text before it and Mid the text
            ' after it. A line with fewer than five tabs makes InStr return 0, and Left then
            ' raises ArgumentException. The five fixed fields go to offsets 40 (ending there), 50,
            ' 150, 250 and 300 from the left margin.
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 40, ptrHeight, RightAlign2)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 50, ptrHeight, RightAlign)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 150, ptrHeight, RightAlign)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 250, ptrHeight, RightAlign)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 300, ptrHeight, RightAlign)
            ' The remaining fields start at offset 500 and are spaced 100 apart, each ending at
            ' its x. For the six-column leak list only the gas column is left, and it ends at Left
            ' + 500.
            cnt_s = 1
            Do
                If InStr(strALL, sep) > 0 Then
                    strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                    strALL = Mid(strALL, InStr(strALL, sep) + 1)
                Else
                    ' The loop stops when nothing remains, so a trailing empty field is not drawn.
                    If strALL = "" Then
                        Exit Do
                    Else
                        strOne = strALL
                        strALL = ""
                    End If
                End If
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 400 + 100 * cnt_s, ptrHeight, RightAlign2)
                cnt_s = cnt_s + 1
            Loop
            cnt_r = cnt_r + 1

            ' The rule is drawn one font height below the top of the column row, just under its
            ' text.
            ptrHeight = CInt(ptrHeight + dtFont.GetHeight(e.Graphics))
            Call e.Graphics.DrawLine(pn, e.MarginBounds.Left, ptrHeight, e.MarginBounds.Right, ptrHeight)

            ' Data rows fill the page until ptPageHeight rows are used or the stream ends. On page
            ' 1 the header block puts the column row at row 9 and the first data row at 10; on
            ' later pages they are rows 3 and 4.
            Do While cnt_r < ptPageHeight
                strALL = m_SRforPrint.ReadLine
                If strALL Is Nothing Then Exit Do
                ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 40, ptrHeight, RightAlign2)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 50, ptrHeight, RightAlign)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 150, ptrHeight, RightAlign)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 250, ptrHeight, RightAlign)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 300, ptrHeight, RightAlign)
                cnt_s = 1
                Do
                    If InStr(strALL, sep) > 0 Then
                        strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                        strALL = Mid(strALL, InStr(strALL, sep) + 1)
                    Else
                        If strALL = "" Then
                            Exit Do
                        Else
                            strOne = strALL
                            strALL = ""
                        End If
                    End If
                    e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 400 + 100 * cnt_s, ptrHeight, RightAlign2)
                    cnt_s = cnt_s + 1
                Loop
                cnt_r = cnt_r + 1
            Loop

            m_CountPage = m_CountPage + 1
            'Check for more pages.
            If strALL Is Nothing = False And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            ' On an error HasMorePages keeps its default of False, so the job ends after this
            ' page.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim vMsg As String
            vMsg = g_ClsAppMessage.GetMessage("Message000") ' "処理中に異常が発生しました。"
            MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "印刷イベント「pdcListSnap_Print」"
    ''' <summary>
    ''' 印刷処理
    ''' </summary>
    Private Sub pdcListSnap_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Same paging and counting as the leak handler; only the fixed column part differs.
        Try
            'グラフィックに利用するフォント
            Dim hdFont As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 14, System.Drawing.FontStyle.Bold)
            Dim hdFont2 As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 11, System.Drawing.FontStyle.Bold)
            Dim dtFont As New System.Drawing.Font(System.Windows.Forms. _
                SystemInformation.MenuFont.Name, 9)
            'グラフィックに利用するブラシ
            Dim brs As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            '線の種類を定義する
            Dim pn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 1)
            Dim hkpn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 2)
            Dim sep As String = vbTab
            Dim RightAlign As System.Drawing.StringFormat
            Dim RightAlign2 As System.Drawing.StringFormat

            RightAlign = New System.Drawing.StringFormat
            RightAlign.Alignment = StringAlignment.Near
            RightAlign2 = New System.Drawing.StringFormat
            RightAlign2.Alignment = StringAlignment.Far

            Dim ptrLineHeight As Integer
            Dim ptrHeight As Integer = 0
            Dim ptPageHeight As Integer = 0

            ptrLineHeight = dtFont.GetHeight(e.Graphics) + CInt(2)
            ptPageHeight = CInt((e.MarginBounds.Height) / ptrLineHeight)

            Dim cnt_r As Integer = 0    '--- Row of Printing
            Dim cnt_s As Integer

            Dim strBuff As String
            Dim strOne As String
            Dim strALL As String
            Dim cnt As Integer
            Dim cnt2 As Integer

            If m_CountPage = 1 Then
                strBuff = m_SRforPrint.ReadLine

                m_TotalPage = 1
                cnt = 0
                Dim nl_cnt As Integer = 0
                cnt2 = 0
                cnt2 = cnt2 + 3     'Header3Row
                cnt2 = cnt2 + 3     'Col3Row
                cnt2 = cnt2 - 1     '＋開始行
                cnt = cnt2
                Do
                    strBuff = m_SRforPrint.ReadLine
                    If strBuff Is Nothing Then Exit Do
                    nl_cnt = nl_cnt + 1
                    cnt = cnt + 1
                    If cnt > ptPageHeight - 1 And m_SRforPrint.Peek > -1 Then
                        cnt2 = cnt2 + 3             'Header3Row
                        cnt2 = cnt2 + 1             'Col1Row
                        cnt = 5
                        m_TotalPage = m_TotalPage + 1
                    End If
                Loop
                m_TotalPage = -Int(-((nl_cnt + cnt2) / ptPageHeight))
                Call m_SRforPrint.BaseStream.Seek(0, IO.SeekOrigin.Begin)   '先頭に戻す
                m_HeaderTitle = m_SRforPrint.ReadLine
                m_HeaderDateTime = Format(Now, "G")
            End If

            'Draw Header & Footer 
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
            e.Graphics.DrawString(m_HeaderTitle, hdFont, brs, e.MarginBounds.Left, ptrHeight, RightAlign)
            e.Graphics.DrawString(m_HeaderDateTime, hdFont2, brs, e.MarginBounds.Right, ptrHeight, RightAlign2)
            cnt_r = cnt_r + 1
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
            e.Graphics.DrawString(CStr(m_CountPage) + " / " + (CStr(m_TotalPage)), hdFont2, brs, e.MarginBounds.Right, ptrHeight, RightAlign2)
            cnt_r = cnt_r + 2
            'Print each line of the file.
            If m_CountPage = 1 Then
                Call DrawReportHeader(cnt_r, e)
            End If
            If m_CountPage = 1 Then
                m_LogColName = m_SRforPrint.ReadLine

            End If

            strALL = m_LogColName
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight

            ' Four fixed fields are placed at offsets 40, 50, 150 and 250. Status rows start with
            ' four empty fields, and Left with length 0 returns an empty string, so those cells
            ' print blank.
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 40, ptrHeight, RightAlign2)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 50, ptrHeight, RightAlign)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 150, ptrHeight, RightAlign)
            strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
            strALL = Mid(strALL, InStr(strALL, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 250, ptrHeight, RightAlign)
            ' For the eight-column snapshot list, the four gas fields end at offsets 500, 600, 700
            ' and 800.
            cnt_s = 1
            Do
                If InStr(strALL, sep) > 0 Then
                    strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                    strALL = Mid(strALL, InStr(strALL, sep) + 1)
                Else
                    If strALL = "" Then
                        Exit Do
                    Else
                        strOne = strALL
                        strALL = ""
                    End If
                End If
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 400 + 100 * cnt_s, ptrHeight, RightAlign2)
                cnt_s = cnt_s + 1
            Loop
            cnt_r = cnt_r + 1

            ptrHeight = CInt(ptrHeight + dtFont.GetHeight(e.Graphics))
            Call e.Graphics.DrawLine(pn, e.MarginBounds.Left, ptrHeight, e.MarginBounds.Right, ptrHeight)

            ' Fills rows with the same limits and row numbers as the leak handler.
            Do While cnt_r < ptPageHeight
                strALL = m_SRforPrint.ReadLine
                If strALL Is Nothing Then Exit Do
                ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 40, ptrHeight, RightAlign2)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 50, ptrHeight, RightAlign)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 150, ptrHeight, RightAlign)
                strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                strALL = Mid(strALL, InStr(strALL, sep) + 1)
                e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 250, ptrHeight, RightAlign)
                cnt_s = 1
                Do
                    If InStr(strALL, sep) > 0 Then
                        strOne = Microsoft.VisualBasic.Left(strALL, InStr(strALL, sep) - 1)
                        strALL = Mid(strALL, InStr(strALL, sep) + 1)
                    Else
                        If strALL = "" Then
                            Exit Do
                        Else
                            strOne = strALL
                            strALL = ""
                        End If
                    End If
                    e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 400 + 100 * cnt_s, ptrHeight, RightAlign2)
                    cnt_s = cnt_s + 1
                Loop
                cnt_r = cnt_r + 1
            Loop

            m_CountPage = m_CountPage + 1
            'Check for more pages.
            If strALL Is Nothing = False And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim vMsg As String
            vMsg = g_ClsAppMessage.GetMessage("Message000") ' "処理中に異常が発生しました。"
            MessageBox.Show(vMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "帳票ヘッダ描画サブルーチン「DrawReportHeader」"
    ''' <summary>
    ''' Draws the three label/value lines that follow the title. Each is split at its first tab into
    ''' a label at the left margin and a value 300 units to the right, and any further tabs stay in
    ''' the value. It advances cnt_r by 6 in all (three text rows, one blank row and two more for
    ''' the thick rule), so a caller starting at row 3 goes on at row 9.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim dtFont As New System.Drawing.Font(System.Windows.Forms. _
        SystemInformation.MenuFont.Name, 9)
        Dim brs As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim strBuff As String
        Dim ptrLineHeight As Integer
        Dim ptrHeight As Integer
        Dim pn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim hkpn As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 2)
        Dim sep As String = vbTab
        Dim RightAlign As System.Drawing.StringFormat
        Dim RightAlign2 As System.Drawing.StringFormat
        Dim strOne As String
        RightAlign = New System.Drawing.StringFormat
        RightAlign.Alignment = StringAlignment.Near
        RightAlign2 = New System.Drawing.StringFormat
        RightAlign2.Alignment = StringAlignment.Far
        ptrLineHeight = dtFont.GetHeight(e.Graphics) + 2

        strBuff = m_SRforPrint.ReadLine
        ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight

        ' A line without a tab would make Left raise ArgumentException; MakeLogStream always
        ' writes sep between the two parts.
        strOne = Microsoft.VisualBasic.Left(strBuff, InStr(strBuff, sep) - 1)
        e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left, ptrHeight, RightAlign)
        strOne = Mid(strBuff, InStr(strBuff, sep) + 1)
        e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 300, ptrHeight, RightAlign)
        cnt_r = cnt_r + 1
        ' A thin rule goes just under the first label row, separating it from the two rows below.
        ptrHeight = CInt(ptrHeight + dtFont.GetHeight(e.Graphics))
        'Draw First Line 
        Call e.Graphics.DrawLine(pn, e.MarginBounds.Left, ptrHeight, e.MarginBounds.Right, ptrHeight)
        For cnt_s As Integer = 1 To 2
            strBuff = m_SRforPrint.ReadLine
            ptrHeight = e.MarginBounds.Top + cnt_r * ptrLineHeight
            strOne = Microsoft.VisualBasic.Left(strBuff, InStr(strBuff, sep) - 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left, ptrHeight, RightAlign)
            strOne = Mid(strBuff, InStr(strBuff, sep) + 1)
            e.Graphics.DrawString(strOne, dtFont, brs, e.MarginBounds.Left + 300, ptrHeight, RightAlign)
            cnt_r = cnt_r + 1
        Next
        cnt_r = cnt_r + 1
        ' The 2-unit rule sits two font heights below the top of the last label row, inside the
        ' rows skipped by the final increments.
        ptrHeight = CInt(ptrHeight + dtFont.GetHeight(e.Graphics) * 2)
        Call e.Graphics.DrawLine(hkpn, e.MarginBounds.Left, ptrHeight, e.MarginBounds.Right, ptrHeight)
        cnt_r = cnt_r + 2
    End Sub
#End Region
#Region "フォームロード処理「frmSnap_Load」"
    ''' <summary>
    ''' フォームロードイベント
    ''' </summary>
    Private Sub frmSnap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim vCaption As String
        Dim vSize As Size
        m_DoNotExec = True
        Cursor.Current = Cursors.WaitCursor
        ' The designed size becomes the minimum, so the user can enlarge the form but not shrink
        ' it.
        With vSize
            .Width = Me.Width
            .Height = Me.Height
        End With
        Me.MinimumSize = vSize
        ' The icon and button images are loaded from the bmp folder under the startup path; Load
        ' has no Try, so a missing file raises straight out of it.
        Me.Icon = New Icon(Application.StartupPath & "\bmp\Leak.ico")
        Me.Font = g_Setting.Font
        btnPrint.Image = New Bitmap(Application.StartupPath & "/bmp/btnPrint.gif")
        btnSave.Image = New Bitmap(Application.StartupPath & "/bmp/btnSave.gif")
        btnClipBoard.Image = New Bitmap(Application.StartupPath & "/bmp/btnClipBoard.gif")
        If m_LogType = 1 Then
            vCaption = g_ClsAppMessage.GetMessage("String133")  '"Leak Log"
        Else
            vCaption = g_ClsAppMessage.GetMessage("String134")  '"SNAPSHOT"
        End If
        ' The title is the model, the caption text and the serial number, separated by spaces.
        Me.Text = m_LogModel & " " & vCaption
        Me.Text = Me.Text & " " & m_LogSerialNo
        ' Both loaders catch and log their own errors, so a failed query is logged and the form
        ' still opens.
        If m_LogType = 1 Then
            LeakSnap()
        Else
            NormalSnap()
        End If
    End Sub
#End Region
#End Region
#Region "共通 関数「LeakSnap」"
    ''' <summary>
    ''' Fills six columns (number, user, station, mode, date and one gas) from the LEAK table for
    ''' this serial between m_LogStart and m_LogEnd, using only the gas 4 fields.
    ''' </summary>
    Private Sub LeakSnap()
        Dim vSql As String
        Dim vOLEDB As General.OleDbCon = Nothing
        Dim vSR As System.Data.Common.DbDataReader
        Dim vItem As ListViewItem
        Dim vFullScale As String
        Dim vFullScaleNumeric As Boolean
        Dim i As Integer
        Dim vColName As String = ""
        Dim vString As String
        Try
            With Me.lvwLogList
                vOLEDB = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                vSql = ""
                vSql = vSql & "SELECT "
                vSql = vSql & " GAS4FULL AS FULLSCALE ,"
                vSql = vSql & " GAS4NAME AS SENSOR ,"
                vSql = vSql & " GAS4UNIT AS UNIT ,"
                vSql = vSql & " GAS4POINT AS POINT "
                vSql = vSql & " FROM LOG_HEAD"
                vSql = vSql & " WHERE SEQNO = " & m_LogID

                vSR = vOLEDB.SelectSql(vSql)
                vSR.Read()
                ' Caption of the gas column: the name, then the full scale formatted with the
                ' format GasValueFormat gives for the point field, then the unit, in parentheses.
                ' The result of Read is not checked, so a missing LOG_HEAD row raises here and is
                ' logged by the Catch.
                vColName = vSR.GetValue(1) & "(" & Format(vSR.GetValue(0), g_ClsOther.GasValueFormat(vSR.GetValue(3))) & vSR.GetValue(2) & ")"
                vSR.Close()

                'ListのHeader Caption
                Call .BeginUpdate()
                Call .Columns.Clear()
                Call .Items.Clear()
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left) '区分
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left) 'ﾕｰｻﾞｰID
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left) '端末ID
                Call .Columns.Add(g_ClsAppMessage.GetMessage(""), 100, HorizontalAlignment.Left)
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left) '日時 
                Call .Columns.Add(vColName, 100, HorizontalAlignment.Left) 'ガス

            End With
            ' The period boxes show m_LogStart and m_LogEnd after this call; in this file only
            ' NormalSnap assigns them directly.
            Call PonPoff(m_LogModel, m_LogSerialNo, m_LogSamDate, m_LogStart, m_LogEnd)
            Me.txtSerialNo.Text = m_LogSerialNo
            Me.txtDateTime.Text = Format(m_LogStart, "G") & " - " & Format(m_LogEnd, "G")

            vSql = "SELECT "
            vSql = vSql & " USERID ,"
            vSql = vSql & " STATIONID ,"
            vSql = vSql & " MODE ,"
            vSql = vSql & " DATES ,"
            vSql = vSql & " GAS4VAL,"
            vSql = vSql & " GAS4NAME,"
            vSql = vSql & " GAS4FULL,"
            vSql = vSql & " GAS4DESIT,"
            vSql = vSql & " GAS4POINT,"
            vSql = vSql & " GAS4UNIT "
            vSql = vSql & " FROM Leak WHERE "
            vSql = vSql & " SerialNo = '" & Replace(m_LogSerialNo, "'", "''") & "'"
            ' Dates are written as Access date literals in LocaleDateFormat, and both ends are
            ' inclusive.
            vSql = vSql & " AND Dates >= #" & Format(m_LogStart, LocaleDateFormat) & "# AND Dates <= #" & Format(m_LogEnd, LocaleDateFormat) & "#"
            vSql = vSql & " ORDER BY Dates;"

            vSR = vOLEDB.SelectSql(vSql)

            'Itemを追加する。
            Dim vCnt As Short = 1
            ' The first cell of each row is a running number from 1; vCnt is a Short, so it would
            ' overflow past 32767 rows.
            While vSR.Read
                vItem = Me.lvwLogList.Items.Add(vCnt)
                ' Rows whose MODE is BASE are highlighted yellow.
                If vSR.GetValue(2) = "BASE" Then
                    vItem.BackColor = Color.Yellow
                End If
                vItem.SubItems.Add(vSR.GetValue(0))
                vItem.SubItems.Add(vSR.GetValue(1))
                vItem.SubItems.Add(vSR.GetValue(2))
                vItem.SubItems.Add(vSR.GetValue(3))

                ' Reader indexes follow the SELECT: 4 is the value, 6 the full scale, 8 the point
                ' and 9 the unit. When CheckGasFullScale_ returns a number, the value is formatted
                ' with the point and the unit is appended; otherwise its text is shown unchanged.
                vFullScale = g_ClsOther.CheckGasFullScale_(vSR.GetValue(4), vSR.GetValue(6), 0)
                vFullScaleNumeric = IsNumeric(vFullScale)
                If vFullScaleNumeric = True Then
                    vString = g_ClsOther.GasValueAtFormat(vSR.GetValue(4), vSR.GetValue(8), -101, -101, -101, -101, "", False)
                    vString &= vSR.GetValue(9)
                Else
                    vString = vFullScale
                End If
                vItem.SubItems.Add(vString)

                vCnt += 1
            End While
            vSR.Close()
            With Me.lvwLogList
                'ListのCaptionをする。
                For i = 0 To .Columns.Count - 1
                    ' A width of -2 sizes each column to fit its header and contents, and
                    ' stretches the last column to the remaining width.
                    .Columns(i).Width = -2 'ColumnHeader幅をlistview幅に応じて自動設定
                Next
                Call .EndUpdate()
            End With
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Disconnect runs whether or not the queries failed.
            If vOLEDB Is Nothing = False Then
                vOLEDB.Disconnect()
            End If
        End Try
    End Sub
#End Region
#Region "共通 関数「NormalSnap」"
    ''' <summary>
    ''' Builds four fixed columns plus one column for each of gases 1 to 4, finds the measurement
    ''' period from power events around the sample date, then adds two list items per SNAPSHOT row:
    ''' the values and, under them, the colored status of each gas.
    ''' </summary>
    Private Sub NormalSnap()
        Dim vSql As String
        Dim vOLEDB As General.OleDbCon = Nothing
        Dim vSR As System.Data.Common.DbDataReader
        Dim vItem As ListViewItem
        Dim vSubItem As ListViewItem.ListViewSubItem
        Dim vFullScale As String
        Dim vColName As String = ""
        Dim vString As String = ""
        Dim vInt As Integer
        Dim i As Integer
        Dim vFullScaleNumeric As Boolean
        Try
            With Me.lvwLogList
                Call .BeginUpdate()
                Call .Columns.Clear()
                Call .Items.Clear()
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left) '区分
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left) 'ﾕｰｻﾞｰID
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left) '端末ID
                Call .Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left) '日時 

                vOLEDB = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                vSql = ""
                Dim sep As String = ""
                ' The four SELECTs joined by UNION ALL each return one row of the same LOG_HEAD
                ' record, tagged with GASNO 1 to 4, so ORDER BY GASNO adds the gas columns in
                ' order.
                For i = 1 To 4
                    vSql = vSql & sep
                    vSql = vSql & "SELECT "
                    vSql = vSql & " GAS" & i & "FULL AS FULLSCALE ,"
                    vSql = vSql & " GAS" & i & "NAME AS SENSOR ,"
                    vSql = vSql & " GAS" & i & "UNIT AS UNIT, "
                    vSql = vSql & " GAS" & i & "POINT AS POINT, "
                    vSql = vSql & i & " AS GASNO "
                    vSql = vSql & " FROM LOG_HEAD"
                    vSql = vSql & " WHERE SEQNO = " & m_LogID
                    sep = " UNION ALL "
                Next
                vSql = vSql & " ORDER BY GASNO"

                vSR = vOLEDB.SelectSql(vSql)

                While vSR.Read
                    ' A blank or "---" gas name gives the caption "---(---)" instead of a
                    ' formatted full scale.
                    If Trim(vSR.GetValue(1)) = "" OrElse vSR.GetValue(1) = "---" Then
                        vColName = "---(---)"
                    Else
                        vColName = vSR.GetValue(1) & "(" & Format(vSR.GetValue(0), g_ClsOther.GasValueFormat(vSR.GetValue(3))) & vSR.GetValue(2) & ")"
                    End If
                    Call .Columns.Add(vColName, 100, HorizontalAlignment.Left)
                End While
                vSR.Close()

                ' Start of the period: the latest type 7 power event with Power_Type not 0 before
                ' the sample date, for this serial and model.
                vSql = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
                vSql = vSql & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7
                vSql = vSql & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
                vSql = vSql & " And p.Dates < #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
                vSql = vSql & " And Power_Type <> 0"
                vSql = vSql & " ORDER BY p.Dates DESC;"

                vSR = vOLEDB.SelectSql(vSql)
                If vSR.HasRows = True Then
                    vSR.Read()
                    m_LogStart = vSR.GetValue(0)
                    vSR.Close()

                    ' End of the period: the earliest Power_Type 0 event after the sample date, or
                    ' the sample date if there is none. Example: events at 9:00 and 17:00 around a
                    ' 12:00 sample give 9:00 - 17:00.
                    vSql = "Select p.Dates From Log_Head h, Power_Event p Where h.SeqNO = p.RelNo "
                    vSql = vSql & " And SerialNo='" & Replace(m_LogSerialNo, "'", "''") & "' And Types=" & 7
                    vSql = vSql & " And Model = '" & Replace(m_LogModel, "'", "''") & "'"
                    vSql = vSql & " And p.Dates > #" & Format(m_LogSamDate, LocaleDateFormat) & "#"
                    vSql = vSql & " And Power_Type = 0 "
                    vSql = vSql & " ORDER BY p.Dates ;"

                    vSR = vOLEDB.SelectSql(vSql)
                    If vSR.HasRows = True Then
                        vSR.Read()
                        m_LogEnd = vSR.GetValue(0)
                    Else
                        m_LogEnd = m_LogSamDate
                    End If
                    vSR.Close()
                Else
                    ' With no start event, the period collapses to the sample date alone.
                    vSR.Close()
                    m_LogStart = m_LogSamDate
                    m_LogEnd = m_LogSamDate
                End If
            End With

            Me.txtSerialNo.Text = m_LogSerialNo
            Me.txtDateTime.Text = Format(m_LogStart, "G") & " - " & Format(m_LogEnd, "G")

            ' Columns 0 to 2 are USERID, STATIONID and DATES. Gas n (1 to 5) then takes seven
            ' columns from 3 + 7(n-1): NAME, FULL, DESIT, POINT, UNIT, VAL and STS. So for loop
            ' index r, the full scale is at r*7+4, the point at r*7+6, the unit at r*7+7, the
            ' value at r*7+8 and the status at r*7+9.
            vSql = "SELECT"
            vSql = vSql & " USERID ,"
            vSql = vSql & " STATIONID ,"
            vSql = vSql & " DATES ,"
            For vInt = 1 To 5
                vSql = vSql & " GAS" & vInt & "NAME,"
                vSql = vSql & " GAS" & vInt & "FULL,"
                vSql = vSql & " GAS" & vInt & "DESIT,"
                vSql = vSql & " GAS" & vInt & "POINT,"
                vSql = vSql & " GAS" & vInt & "UNIT,"
                vSql = vSql & " GAS" & vInt & "VAL,"
                vSql = vSql & " GAS" & vInt & "STS" & IIf(vInt <> 5, ",", "")
            Next
            vSql = vSql & " FROM SNAPSHOT"
            vSql = vSql & " WHERE SerialNo = '" & Replace(m_LogSerialNo, "'", "''") & "'"
            vSql = vSql & " AND Dates >= #" & Format(m_LogStart, LocaleDateFormat) & "# AND Dates <= #" & Format(m_LogEnd, LocaleDateFormat) & "#"
            vSql = vSql & "ORDER BY Dates"

            vSR = vOLEDB.SelectSql(vSql)
            'Itemを追加する。
            Dim vCnt As Short = 1
            Dim vRiCnt As Integer
            While vSR.Read
                vItem = Me.lvwLogList.Items.Add(vCnt)
                ' Needed so the BackColor set on each status cell is shown instead of the item's
                ' own style.
                vItem.UseItemStyleForSubItems = False
                vItem.SubItems.Add(vSR.GetValue(0))
                vItem.SubItems.Add(vSR.GetValue(1))
                vItem.SubItems.Add(vSR.GetValue(2))

                '各ガスの設定された値と実数値の組み合わせをデータを取得して設定する
                For vRiCnt = 0 To 3
                    ' When the gas 1 value is -101, the first gas column shows gas 5 instead,
                    ' reading its value at 36, full scale at 32, point at 34 and unit at 35.
                    If vRiCnt = 0 And vSR.GetValue(vRiCnt * 7 + 8) = -101 Then
                        vFullScale = g_ClsOther.CheckGasFullScale_(vSR.GetValue(36), vSR.GetValue(32), 0)
                        vFullScaleNumeric = IsNumeric(vFullScale)
                        If vFullScaleNumeric = True Then
                            vString = g_ClsOther.GasValueAtFormat(vSR.GetValue(36), vSR.GetValue(34), -101, -101, -101, -101, "", False)
                            vString &= vSR.GetValue(35)
                        Else
                            vString = vFullScale
                        End If
                    Else
                        vFullScale = g_ClsOther.CheckGasFullScale_(vSR.GetValue(vRiCnt * 7 + 8), vSR.GetValue(vRiCnt * 7 + 4), 0)
                        vFullScaleNumeric = IsNumeric(vFullScale)
                        If vFullScaleNumeric = True Then
                            vString = g_ClsOther.GasValueAtFormat(vSR.GetValue(vRiCnt * 7 + 8), vSR.GetValue(vRiCnt * 7 + 6), -101, -101, -101, -101, "", False)
                            vString &= vSR.GetValue(vRiCnt * 7 + 7)
                        Else
                            vString = vFullScale
                        End If
                    End If
                    vItem.SubItems.Add(vString)
                Next

                ' Status row: four empty cells keep its gas cells under the gas columns. It has no
                ' running number, so vCnt counts snapshot rows, not list items.
                vItem = Me.lvwLogList.Items.Add("")
                vItem.UseItemStyleForSubItems = False
                vItem.SubItems.Add("")
                vItem.SubItems.Add("")
                vItem.SubItems.Add("")

                '各ガスのスナップ時点における制御情報を取得する
                For vRiCnt = 0 To 3

                    ' The status code from SnapDataSts sets both the cell text, formatted with
                    ' that gas's point field, and the cell color from EventColor.
                    vInt = g_ClsOther.SnapDataSts(vSR.GetValue(vRiCnt * 7 + 9))
                    vSubItem = vItem.SubItems.Add(g_ClsOther.GasValueAtFormat(vInt, vSR.GetValue(vRiCnt * 7 + 6), -101, -101, -101, -101, "", False))
                    vSubItem.BackColor = g_ClsOther.EventColor(vInt)
                Next
                vCnt += 1

            End While
            vSR.Close()

            ' Same -2 auto-sizing as in LeakSnap, applied after all rows are added so the widths
            ' fit the contents.
            For vInt = 0 To lvwLogList.Columns.Count - 1
                lvwLogList.Columns(vInt).Width = -2 'ColumnHeader幅をlistview幅に応じて自動設定
            Next
            Call Me.lvwLogList.EndUpdate()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If vOLEDB Is Nothing = False Then
                vOLEDB.Disconnect()
            End If
        End Try
    End Sub
#End Region

End Class
