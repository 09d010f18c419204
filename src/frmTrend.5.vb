' Supports the trend log form's clipboard copy, close and printing. The list path uses
' MakeLogStream, which writes the header fields, the sensor list and the log list into a rewound
' MemoryStream as separated text; the clipboard handler reads that text back out. The graph path
' points m_Graph at a chosen Graphics and lets DrawGraph paint into it. The two print-page
' handlers read lines from the shared m_SRforPrint reader and share page state across calls
' through m_CountPage, m_TotalPage, m_HeaderTitle, m_HeaderDateTime and m_LogColName. The list
' handler does its setup only when m_CountPage is 1.
Imports System.IO
Imports DockingE2.General

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "MEMBER VARIABLE DECLARE"

#End Region

#Region "API DECLARE"

#End Region

#Region "EVENT HANDLER"

    ''' <summary>
    ''' In list mode this copies the log as text; otherwise it redraws the graph into a bitmap the
    ''' size of picLogGraph and copies that image. Any exception is logged with its stack trace, and
    ''' a generic message box is shown.
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click

        Dim errMsg As String

        Try
            If rdoList.Checked = True Then
                ' A tab separator puts each field of the copied text in its own tab-separated
                ' column.
                Dim memStream As IO.MemoryStream = MakeLogStream(vbTab)
                Dim output As New StreamReader(memStream)
                Dim freee As String = output.ReadToEnd

                ' Closing the StreamReader also closes the underlying MemoryStream, which is safe
                ' here because ReadToEnd has already taken the text.
                output.Close()

                ' The True argument keeps the data on the clipboard after the application exits.
                Clipboard.SetDataObject(freee, True)

            Else

                Dim intLeft As Integer
                Dim intTop As Integer
                Dim strHeader As String

                Dim bmpSavedGraph As New Bitmap(picLogGraph.Width, picLogGraph.Height)
                Dim grpSavedGraph As Graphics

                grpSavedGraph = Graphics.FromImage(bmpSavedGraph)
                ' Without this clear, the new bitmap keeps its transparent background rather than
                ' the picture box colour.
                grpSavedGraph.Clear(picLogGraph.BackColor)


                ' Setting the Graphics, height and width first makes DrawGraph paint onto the
                ' bitmap at on-screen size rather than onto the picture box.
                m_Graph.Graphics = grpSavedGraph
                m_Graph.Height = picLogGraph.Height
                m_Graph.Width = picLogGraph.Width

                ' The flag is False here, while the graph print handler passes True.
                DrawGraph(False)

                Clipboard.SetDataObject(bmpSavedGraph, True)

            End If

            Return


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message() & vbNewLine & ex.StackTrace)
            '(500) System Error !!
            errMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Builds the report text in order: a title line, a label line, six label/value pairs from
    ''' lhdHeader, the sensor table (header row plus rows), a blank line, then the log table (header
    ''' row plus rows). Fields are joined by sep, so with a tab the cells "1", "10:00" and "3.2"
    ''' become "1&lt;tab&gt;10:00&lt;tab&gt;3.2" followed by a newline. The writer is never closed,
    ''' so the returned stream stays open for the caller.
    ''' </summary>
    Private Function MakeLogStream(ByVal sep As String) As MemoryStream

        Dim colHeader As ColumnHeader
        Dim liItem As ListViewItem
        Dim strTempStr As String
        Dim logExt As String
        Dim MemStream As New MemoryStream
        Dim SWforExport As StreamWriter
        Dim i As Integer
        Dim j As Integer
        Dim colCnt As Integer
        Dim itemCnt As Integer

        SWforExport = New StreamWriter(MemStream)

        ' A log type of 0 selects one message string for the title; any other value selects the
        ' other.
        If m_LogType = 0 Then
            '"PM Event"
            logExt = g_ClsAppMessage.GetMessage("String131")

        Else
            '"Cal Event"
            logExt = g_ClsAppMessage.GetMessage("String132")

        End If

        SWforExport.Write(m_LogModel & " " & logExt)
        SWforExport.Write(vbNewLine)
        ' "Data Log Info."
        SWforExport.Write(g_ClsAppMessage.GetMessage("String141"))
        SWforExport.Write(sep)
        'Dat & Time
        SWforExport.Write(g_ClsAppMessage.GetMessage("String142"))
        SWforExport.Write(vbNewLine)

        SWforExport.Write(lhdHeader.lblDateTime.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtDateTime.Text)
        SWforExport.Write(vbNewLine)

        'Serial No.
        SWforExport.Write(lhdHeader.lblSerialNo.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtSerialNo.Text)
        SWforExport.Write(vbNewLine)

        'Statoin ID
        SWforExport.Write(lhdHeader.lblStationID.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtStationID.Text)
        SWforExport.Write(vbNewLine)

        'User ID
        SWforExport.Write(lhdHeader.lblUserID.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtUserID.Text)
        SWforExport.Write(vbNewLine)

        'Sample Count
        SWforExport.Write(lhdHeader.lblSampleCount.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtSampleCount.Text)
        SWforExport.Write(vbNewLine)

        'Analysis Interval
        SWforExport.Write(lhdHeader.lblSampleInterval.Text)
        SWforExport.Write(sep)
        SWforExport.Write(lhdHeader.txtSampleInterval.Text)
        SWforExport.Write(vbNewLine)

        strTempStr = ""
        ' strTempStr starts empty and only becomes sep after the first column, so separators go
        ' between fields and a line never ends with one.
        For Each colHeader In lhdHeader.lvwSensor.Columns
            SWforExport.Write(strTempStr)
            SWforExport.Write(colHeader.Text)
            strTempStr = sep
        Next
        SWforExport.Write(vbNewLine)

        For Each liItem In lhdHeader.lvwSensor.Items

            strTempStr = ""
            ' Each row is walked by the column count, so each item needs at least that many
            ' subitems, or Item(j) throws.
            For j = 0 To lhdHeader.lvwSensor.Columns.Count - 1

                SWforExport.Write(strTempStr)
                SWforExport.Write(liItem.SubItems.Item(j).Text)
                strTempStr = sep

            Next
            SWforExport.Write(vbNewLine)

        Next

        ' This blank line divides the sensor table from the log table.
        SWforExport.Write(vbNewLine)

        strTempStr = ""
        For Each colHeader In lvwLogList.Columns
            SWforExport.Write(strTempStr)
            SWforExport.Write(colHeader.Text)
            strTempStr = sep
        Next
        SWforExport.Write(vbNewLine)

        For Each liItem In lvwLogList.Items

            strTempStr = ""
            For j = 0 To lvwLogList.Columns.Count - 1

                SWforExport.Write(strTempStr)
                SWforExport.Write(liItem.SubItems.Item(j).Text)
                strTempStr = sep

            Next
            SWforExport.Write(vbNewLine)

        Next

        ' Flush moves buffered text into MemStream, and Seek rewinds it, so a reader gets the
        ' whole report from the first byte.
        SWforExport.Flush()
        MemStream.Seek(0, SeekOrigin.Begin)

        Return MemStream

    End Function

    ''' <summary>
    ''' Prints one page of the list report for each call. Each page gets the title and print time, a
    ''' "page / total" line and the repeated column header row, then data rows until the page is
    ''' full. Page 1 also counts the total pages, rewinds the reader and draws the report header
    ''' block.
    ''' </summary>
    Private Sub pdcList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim fontTitle As Font
        Dim fontHeader As Font
        Dim fontMain As Font
        Dim brushForBack As SolidBrush
        Dim strRead As String

        Dim strHead1 As String
        Dim strHead2 As String
        Dim strHead3 As String

        Dim headerStringFormat As StringFormat
        Dim dateStringFormat As StringFormat

        Dim i As Integer
        Dim j As Integer

        Dim strHead As String

        Dim strTemp As String

        Dim actualLine As Integer
        Dim actualLinePerPage As Integer
        Dim recheck As String

        Dim rectHeader As Rectangle
        Dim rectData As Rectangle
        Dim rectFrame As Rectangle

        Dim pnVerticalline As Pen
        Dim pnFrame As Pen

        Dim uppenRectHeight As Integer
        Dim uppenRectTop As Integer
        Dim LinefeedDataQty As Integer

        Try

            fontTitle = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            fontHeader = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            fontMain = New Font(SystemInformation.MenuFont.Name, 7)

            brushForBack = New SolidBrush(Color.Black)

            pnVerticalline = New Pen(Color.Black, 1)
            pnFrame = New Pen(Color.Black, 2)

            strHead = vbTab

            headerStringFormat = New StringFormat
            headerStringFormat.Alignment = StringAlignment.Near

            dateStringFormat = New StringFormat
            dateStringFormat.Alignment = StringAlignment.Far

            ' Row height is the font height plus 2; the integer conversion rounds. For example, a
            ' height of 11.3 gives 13, and a margin height of 900 gives 900 / 13 = 69.2, rounded
            ' to 69 rows per page.
            actualLine = fontMain.GetHeight(e.Graphics) + 2
            actualLinePerPage = e.MarginBounds.Height / actualLine

            i = 0

            If m_CountPage = 1 Then

                ' This read skips the title line before lines are counted.
                strRead = m_SRforPrint.ReadLine
                m_TotalPage = 1
                Dim totallinecnt As Integer
                Dim linecnt As Integer

                totallinecnt = 0
                linecnt = 0

                ' The fixed overhead is 3 + 3 - 1 = 5 lines, and the row counter j starts from
                ' that offset.
                totallinecnt += 3 ''Base Info : 3 줄
                totallinecnt += 3 ''Header Info : 3 줄
                totallinecnt += -1 ''Blank : 1 줄

                j = totallinecnt

                Do

                    strRead = m_SRforPrint.ReadLine
                    If strRead Is Nothing Then
                        Exit Do
                    End If

                    linecnt += 1
                    j += 1
                    ' When the counter passes the page capacity and the reader still has
                    ' characters, 4 lines of repeated title and blank overhead are added, and
                    ' counting restarts at 5 for the new page.
                    If j > actualLinePerPage - 1 And m_SRforPrint.Peek() > -1 Then

                        totallinecnt += 3 '' 제목 Line
                        totallinecnt += 1 '' 블랭크 Line
                        j = 0 + 5
                        m_TotalPage += 1

                    End If

                Loop

                ' -Int(-x) is a ceiling, which replaces the count kept in the loop. For example,
                ' 120 lines plus 9 overhead over 69 rows gives 1.87, so the total is 2 pages.
                m_TotalPage = -Int(-((linecnt + totallinecnt) / actualLinePerPage))

                ' The stream is rewound so the title line can be read again and kept for every
                ' page.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                m_HeaderTitle = m_SRforPrint.ReadLine
                ' The time is formatted once with "G" on page 1, so every page shows the same
                ' print time.
                m_HeaderDateTime = Format$(Now, "G")

            End If

            'Base 정보 출력
            uppenRectHeight = e.MarginBounds.Top + (i * actualLine)
            e.Graphics.DrawString(m_HeaderTitle, fontTitle, _
            brushForBack, e.MarginBounds.Left, uppenRectHeight, _
            headerStringFormat)

            ' - Print sysdate : top
            e.Graphics.DrawString(m_HeaderDateTime, fontHeader, _
            brushForBack, e.MarginBounds.Right, uppenRectHeight, _
            dateStringFormat)

            i += 1
            uppenRectHeight = e.MarginBounds.Top + (i * actualLine)
            ' The page number is right-aligned one row below the title.
            e.Graphics.DrawString(CStr(m_CountPage) & " / " & CStr(m_TotalPage), fontHeader, _
                brushForBack, e.MarginBounds.Right, uppenRectHeight, _
                dateStringFormat)

            ' Skipping two rows leaves i at 3, where the report header or the column row begins.
            i += 2

            ' Header 정보를 출력한다.
            If m_CountPage = 1 Then
                DrawReportHeader(i, e, strHead)
            End If


            If m_CountPage = 1 Then
                ' Only page 1 reads the column header line from the stream; it is cached so that
                ' later pages repeat the same header row.
                m_LogColName = m_SRforPrint.ReadLine

            End If
            strRead = m_LogColName

            uppenRectHeight = e.MarginBounds.Top + (i * actualLine)

            '' 첫번째 컬럼
            strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
            ' InStr is 1-based, so Left(s, pos - 1) takes the text before the tab and Mid(s, pos +
            ' 1) takes the text after it. For example, "No<tab>Time<tab>A" splits into "No" with
            ' "Time<tab>A" remaining.
            strRead = Mid(strRead, InStr(strRead, strHead) + 1)

            ' The first field is right-aligned to end at Left + 40, and the second is left-aligned
            ' from Left + 60. Each later field j is right-aligned at Left + 190 + DATABUFF * j.
            e.Graphics.DrawString(strHead1, fontMain, _
                    brushForBack, e.MarginBounds.Left + 40, uppenRectHeight, _
                    dateStringFormat)

            ''''''Second Column 를 출력한다.

            strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
            strRead = Mid(strRead, InStr(strRead, strHead) + 1)

            e.Graphics.DrawString(strHead1, fontMain, _
                    brushForBack, e.MarginBounds.Left + 60, uppenRectHeight, _
                    headerStringFormat)

            j = 1

            Do
                ' While a tab remains, the next field is cut off. The last field, which has no
                ' tab, is taken whole and the string is emptied, and an empty string ends the
                ' loop.
                If InStr(strRead, strHead) > 0 Then
                    strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
                    strRead = Mid(strRead, InStr(strRead, strHead) + 1)
                ElseIf strRead = "" Then
                    Exit Do
                Else
                    strHead1 = strRead
                    strRead = ""
                End If

                e.Graphics.DrawString(strHead1, fontMain, _
                        brushForBack, e.MarginBounds.Left + 190 + DATABUFF * j, uppenRectHeight, _
                        dateStringFormat)

                j += 1

            Loop

            i += 1
            ' The rule under the header row sits one font height below the row's top.
            uppenRectTop = uppenRectHeight + fontMain.GetHeight(e.Graphics)


            '' 상단 라인 
            e.Graphics.DrawLine(pnVerticalline, e.MarginBounds.Left, uppenRectTop, e.MarginBounds.Right, uppenRectTop)

            ' Rows are drawn until the page's row capacity is reached or the reader returns
            ' Nothing.
            Do While i < actualLinePerPage
                ''Line Read

                strRead = m_SRforPrint.ReadLine
                If strRead Is Nothing Then

                    Exit Do

                End If

                uppenRectHeight = e.MarginBounds.Top + (i * actualLine)

                '' 첫번째 컬럼
                strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
                strRead = Mid(strRead, InStr(strRead, strHead) + 1)

                e.Graphics.DrawString(strHead1, fontMain, _
                        brushForBack, e.MarginBounds.Left + 40, uppenRectHeight, _
                        dateStringFormat)

                '''''''''''''Second Column 를 출력한다.

                strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
                strRead = Mid(strRead, InStr(strRead, strHead) + 1)

                e.Graphics.DrawString(strHead1, fontMain, _
                        brushForBack, e.MarginBounds.Left + 60, uppenRectHeight, _
                        headerStringFormat)

                j = 1

                Do
                    If InStr(strRead, strHead) > 0 Then
                        strHead1 = Strings.Left(strRead, InStr(strRead, strHead) - 1)
                        strRead = Mid(strRead, InStr(strRead, strHead) + 1)
                    ElseIf strRead = "" Then
                        Exit Do
                    Else
                        strHead1 = strRead
                        strRead = ""
                    End If

                    e.Graphics.DrawString(strHead1, fontMain, _
                            brushForBack, e.MarginBounds.Left + 190 + DATABUFF * j, uppenRectHeight, _
                            dateStringFormat)

                    j += 1

                Loop

                i += 1

            Loop

            ' The page counter is advanced before the next call, so later pages skip the
            ' first-page counting and header setup.
            m_CountPage += 1
            ' Another page is requested only if the last read returned a line and Peek shows that
            ' more characters remain.
            If Not strRead Is Nothing And m_SRforPrint.Peek() > -1 Then

                e.HasMorePages = True

            Else

                e.HasMorePages = False

            End If

            Return


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message() & vbNewLine & ex.StackTrace)
            '(500) System Error !!
            Dim errMsg As String
            errMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return

        End Try
    End Sub

    ''' <summary>
    ''' Prints a single page: the graph fills the paper minus its margins, with the top graph margin
    ''' raised to 500 to leave room for the title, print time and report header drawn above it.
    ''' HasMorePages is never set, so printing stops after this page.
    ''' </summary>
    Private Sub pdcGraph_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim fontTitle As Font
        Dim fontHeader As Font
        Dim fontMain As Font
        Dim brushForBack As SolidBrush

        Dim headerStringFormat As StringFormat
        Dim dateStringFormat As StringFormat

        Dim i As Integer
        Dim lineF As Integer
        Dim actualLine As Integer
        Dim heigth As Integer
        Dim str As String
        Dim fontLineT As Font

        Try
            m_Graph.Graphics = e.Graphics
            ' The sender is used late-bound for its DefaultPageSettings. For example, a paper size
            ' of 850 x 1100 with 100 on each margin gives a graph of 650 wide and 900 high.
            m_Graph.Height = sender.DefaultPageSettings.PaperSize.Height - (sender.DefaultPageSettings.Margins.Top + sender.DefaultPageSettings.Margins.Bottom)
            m_Graph.Width = sender.DefaultPageSettings.PaperSize.Width - (sender.DefaultPageSettings.Margins.Left + sender.DefaultPageSettings.Margins.Right)

            Dim MarginTop As Integer

            ' The current top margin is saved here and put back after the header text is drawn.
            MarginTop = m_Graph.MarginTop
            m_Graph.MarginTop = 500
            str = vbTab
            DrawGraph(True)
            ' Resetting clears any transform left on the page Graphics, so the text below is
            ' placed in plain page coordinates.
            e.Graphics.ResetTransform()

            fontTitle = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            fontHeader = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            fontMain = New Font(SystemInformation.MenuFont.Name, 11)
            brushForBack = New SolidBrush(Color.Black)

            headerStringFormat = New StringFormat
            headerStringFormat.Alignment = StringAlignment.Near

            dateStringFormat = New StringFormat
            dateStringFormat.Alignment = StringAlignment.Far

            actualLine = fontMain.GetHeight(e.Graphics) + 2

            i = 0


            ' The title is read from the reader's current position, and the time is formatted with
            ' "G".
            m_HeaderTitle = m_SRforPrint.ReadLine
            m_HeaderDateTime = Format$(Now, "G")
            heigth = e.MarginBounds.Top + i * actualLine
            e.Graphics.DrawString(m_HeaderTitle, fontTitle, _
            brushForBack, e.MarginBounds.Left, heigth, _
            headerStringFormat)

            ' - Print sysdate : top
            e.Graphics.DrawString(m_HeaderDateTime, fontHeader, _
            brushForBack, e.MarginBounds.Right, heigth, _
            dateStringFormat)

            ' The report header starts four rows below the top margin, under the title row.
            i += 4

            DrawReportHeader(i, e, str)

            m_Graph.MarginTop = MarginTop


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message() & vbNewLine & ex.StackTrace)
            '(500) System Error !!
            Dim errMsg As String
            errMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return

        End Try

    End Sub

#End Region

#Region "USER CODE"


#End Region

End Class
