' Runs the log window's buttons: it opens two modal dialogs and refreshes the view after them,
' prints the selected history as a landscape report, saves four settings to the database, and runs
' the history tree's delete menu. Printing flows in stages. btnReport_Click picks what to print
' from the selected tree node, MakeStream flattens the two print list views into tab-separated
' text in memory, and pdcCalTest_Print reads that text back one page per call through the shared
' reader m_SRforPrint. Page state lives in form fields such as m_CountPage, m_TotalPage and the
' header strings, so m_CountPage must be 1 when a job starts. The two tree-menu handlers apply the
' same node-image guards, and the delete runs with polling paused.
#Region " Import Namespaces "
Imports System.IO
Imports DockingE2.General
#End Region

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Click Event of Button - Form"

    ''' <summary>
    ''' Opens the dialog modally. Only when the shared g_isCancel flag is False afterwards is
    ''' rdb_CheckedChanged reused to reload the view.
    ''' </summary>
    Private Sub btnImport2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport2.Click

        Dim fra2 As New frmRead

        fra2.ShowDialog()

        If g_isCancel = False Then
            rdb_CheckedChanged(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as btnImport2_Click, using the network dialog: the view refreshes only when
    ''' g_isCancel is False after the dialog closes.
    ''' </summary>
    Private Sub btnNetwork_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNetwork.Click

        Dim fra As New frmNetwork

        fra.ShowDialog()

        If g_isCancel = False Then
            rdb_CheckedChanged(sender, e)
        End If

    End Sub

#End Region

#Region " Print "

#Region " Declare "

#End Region

    ''' <summary>
    ''' Builds and prints the report for the node selected in tvwHistory. Any exception is logged
    ''' and shown as the generic error message instead of propagating, including the one raised when
    ''' no node is selected.
    ''' </summary>
    Private Sub btnReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReport.Click
        Dim strMsg As String
        Dim blnCal As Boolean
        Dim blnTest As Boolean

        Try
            strMsg = g_ClsAppMessage.GetMessage("Message037")

            ' Cancel stops here, before any print state is touched.
            If (MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel) Then Exit Sub

            Dim strPrinter As String
            ' An empty name leaves the PrintDocument on the system default printer. The code takes
            ' this path when the configured printer does not exist.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                strPrinter = g_Setting.Printer
            Else
                strPrinter = ""
            End If

            Dim strTop As String
            Dim strSubTitle As String
            strTop = ""
            strSubTitle = ""

            ' The node's image index chooses the blocks to print. Image 4 at the root prints both.
            ' Image 4 under a parent with image 7 prints only the _CAL block, and under image 8
            ' only the _TEST block; under any other parent it prints neither. The listed indices
            ' print both with an empty top text. Any other index leaves both flags False, so only
            ' the title and column-name lines are produced.
            Select Case tvwHistory.SelectedNode.ImageIndex
                Case 4       '1.All
                    If tvwHistory.SelectedNode.Parent Is Nothing Then
                        blnCal = True
                        blnTest = True
                        strSubTitle = g_ClsAppMessage.GetMessage("String510")
                    Else
                        Select Case tvwHistory.SelectedNode.Parent.ImageIndex
                            Case 7
                                blnCal = True
                                blnTest = False
                            Case 8
                                blnCal = False
                                blnTest = True
                            Case Else
                                blnCal = False
                                blnTest = False
                        End Select
                    End If
                    ' For every image-4 case, the node's own text is passed to the log builders.
                    strTop = tvwHistory.SelectedNode.Text

                Case 18, 20, 26, 28, 32, 34, 36, 38
                    blnCal = True
                    blnTest = True
                    strTop = ""
                    strSubTitle = g_ClsAppMessage.GetMessage("String510")

            End Select

            ' MakeStream reads lvwPrint and lvwPrintTest as they stand after these calls, so they
            ' must run first.
            If blnCal Then
                prtCalLog(strTop)
            End If

            If blnTest Then
                prtTestLog(strTop)
            End If

            Dim sw As MemoryStream
            sw = MakeStream(vbTab, strSubTitle, blnCal, blnTest)

            ' The reader is kept in a form field because the PrintPage handler consumes it across
            ' several calls, one per page.
            m_SRforPrint = New StreamReader(sw)

            Dim pdcCalTest As Printing.PrintDocument = _
              New Printing.PrintDocument   'Declare PrintDocument Object

            If strPrinter <> "" Then
                pdcCalTest.PrinterSettings.PrinterName = strPrinter
            End If

            ' PrintDocument margins are in hundredths of an inch.
            pdcCalTest.DefaultPageSettings.Margins.Left = 10
            pdcCalTest.DefaultPageSettings.Margins.Right = 40
            pdcCalTest.DefaultPageSettings.Margins.Top = 40
            pdcCalTest.DefaultPageSettings.Margins.Bottom = 80
            'Landscape'
            pdcCalTest.DefaultPageSettings.Landscape = True 'False ->直印,True->橫印

            ' This must be 1 before Print. The PrintPage handler uses page 1 to count the pages,
            ' capture the header and read the two column-name lines.
            m_CountPage = 1

            pdcCalTest.DocumentName = Application.ProductName

            ' A fresh PrintDocument is created per job, so the handler fires only for this print.
            AddHandler pdcCalTest.PrintPage, AddressOf pdcCalTest_Print

            ' A Win32Exception raised while printing is only written to debug output, and the user
            ' sees no message for it.
            Try
                pdcCalTest.Print()
            Catch ex As System.ComponentModel.Win32Exception
                Debug.WriteLine(ex.ErrorCode)
            End Try
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Returns a rewound memory stream of CRLF-terminated lines. They are a title line, the
    ''' lvwPrint column names, the lvwPrintTest column names, then one line per data row. Each data
    ''' row starts with the marker _CAL or _TEST, followed by sep and one field per column.
    ''' pdcCalTest_Print parses exactly this layout.
    ''' </summary>
    Private Function MakeStream(sep As String, SubTitle As String, _
                                isCal As Boolean, isTest As Boolean) As MemoryStream
        Dim strTmp As String = ""
        Dim c As Integer


        ' Walks from the selected node up to the root, prepending each text, then appends the
        ' subtitle. For root R, selected child C and subtitle S, the title is "R   C   S", with
        ' three spaces between parts. An empty subtitle still leaves the trailing three spaces.
        ' With no selection the title is just the subtitle.
        Dim TmpTreeNode As TreeNode = tvwHistory.SelectedNode
        Dim strSep As String = ""
        While Not (TmpTreeNode Is Nothing)
            strTmp = TmpTreeNode.Text & strSep & strTmp
            TmpTreeNode = TmpTreeNode.Parent
            strSep = "   "
        End While
        strTmp = strTmp & strSep & SubTitle

        Dim sw As MemoryStream = New MemoryStream
        Dim sr As StreamWriter = New StreamWriter(sw)
        sr.Write(strTmp)
        sr.Write(vbCrLf)

        strSep = ""
        ' In header lines, sep appears only between names, never before the first one.
        For Each ch As ColumnHeader In lvwPrint.Columns
            sr.Write(strSep)
            sr.Write(ch.Text)
            strSep = sep
        Next

        sr.Write(vbCrLf)

        strSep = ""
        For Each ch As ColumnHeader In lvwPrintTest.Columns
            sr.Write(strSep)
            sr.Write(ch.Text)
            strSep = sep
        Next

        sr.Write(vbCrLf)

        If isCal Then
            ' Each _CAL row gets exactly one separator per column. A row with fewer subitems than
            ' columns writes an empty field there, so later fields stay under their columns.
            For Each lvi As ListViewItem In lvwPrint.Items
                sr.Write("_CAL")
                strSep = sep
                For c = 0 To lvwPrint.Columns.Count - 1
                    sr.Write(strSep)
                    If c >= lvi.SubItems.Count Then
                        System.Diagnostics.Debug.Print("why ???")
                    Else
                        sr.Write(lvi.SubItems(c).Text)
                    End If
                    strSep = sep
                Next
                sr.Write(vbCrLf)
            Next

        End If

        If isTest Then
            ' Test rows reuse strSep, which is already sep here whenever lvwPrintTest has columns.
            ' Each row therefore again reads marker, separator, fields.
            For Each lvi As ListViewItem In lvwPrintTest.Items
                sr.Write("_TEST")
                For c = 0 To lvwPrintTest.Columns.Count - 1
                    sr.Write(strSep)
                    sr.Write(lvi.SubItems(c).Text)
                    strSep = sep
                Next
                sr.Write(vbCrLf)
            Next
        End If
        ' Flush moves the writer's buffer into the memory stream. The seek then rewinds it, so the
        ' StreamReader built on it starts at the title line. Closing the writer here would also
        ' close the stream the caller still needs.
        sr.Flush()

        sw.Seek(0, SeekOrigin.Begin)

        Return sw
    End Function

    ''' <summary>
    ''' Prints one page per call from m_SRforPrint and sets HasMorePages while unread text remains.
    ''' Each page starts with a three-row header: title and time, page number, then a blank row.
    ''' Data lines follow, and a change of marker prints a three-row section heading through
    ''' prtColumnName. strType starts empty on every call, so each page reprints the heading for its
    ''' first section.
    ''' </summary>
    Private Sub pdcCalTest_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim fntTitle As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold) 'Define Font
            Dim fntSmall As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold) 'Define Font
            Dim fntNonCali As Font = m_fntCalTest
            Dim myBrush As SolidBrush = New SolidBrush(Color.Black)
            Dim myPen As Pen = New Pen(Color.Black, 1)
            Dim myPen2 As New Pen(Color.Black, 2)
            Dim strFormat As New StringFormat       'Use to set Left-Right
            strFormat.Alignment = StringAlignment.Near

            Dim strFormat_Right As New StringFormat      'Use to set Left-Right
            strFormat_Right.Alignment = StringAlignment.Far 'Right-Alignment text

            Dim strFormat_Center As New StringFormat      'Use to set Left-Right
            strFormat_Center.Alignment = StringAlignment.Center 'Center-Alignment text

            Dim str_sep As String = vbTab

            ' The row height is the data font height plus 2. prtColumnName uses the same value, so
            ' both share one row grid.
            Dim HeadmyY As Integer = m_fntCalTest.GetHeight(e.Graphics) + 2
            Dim linesPerPage As Integer = e.MarginBounds.Height / HeadmyY
            ' Rounds the row count down to 6 plus a multiple of 3, to fit the 3-row header and
            ' 3-row section blocks. For 40 rows: Fix(34/3) = 11, and 11*3+6 = 39.
            linesPerPage = Fix((linesPerPage - 6) / 3) * 3 + 6
            Dim intRowCnt As Integer
            Dim aLine As String = ""
            Dim myY As Integer
            Dim RowCnt As Integer = 0
            Dim intColWidth As Short = 0
            Dim strType As String = ""
            Dim strPrevPoint As String = ""
            Dim strPoint As String
            Dim cnt As Integer
            Dim intLeft As Integer
            Dim intAllRowCnt As Integer

            ' On the first page only, the whole stream is scanned once to compute the page total,
            ' then rewound.
            If m_CountPage = 1 Then
                ' Skips the title and both column-name lines.
                aLine = m_SRforPrint.ReadLine
                aLine = m_SRforPrint.ReadLine
                aLine = m_SRforPrint.ReadLine

                m_TotalPage = 1
                cnt = 0
                intAllRowCnt = 0
                ' Starts the count with page 1's three header rows.
                intAllRowCnt += 3
                intRowCnt = intAllRowCnt  ' first 3 lines
                Do
                    aLine = m_SRforPrint.ReadLine
                    If aLine Is Nothing Then Exit Do

                    If InStr(aLine, str_sep) > 0 Then
                        strPoint = Microsoft.VisualBasic.Left(aLine, InStr(aLine, str_sep) - 1)
                        If strPoint = "_CAL" Or _
                           strPoint = "_TEST" Then
                            ' A new marker adds the three rows of a section heading.
                            If strPoint <> strPrevPoint Then
                                intAllRowCnt += 3
                                strPrevPoint = strPoint
                                intRowCnt += 3
                            End If
                        End If
                    End If

                    cnt += 1
                    intRowCnt += 1
                    ' An overflow starts a new page, which costs another header and another
                    ' section heading, 6 rows in all. The running count restarts at 7: those 6
                    ' rows plus the current line.
                    If intRowCnt > linesPerPage Then
                        intAllRowCnt += 3
                        intAllRowCnt += 3
                        intRowCnt = 6 + 1
                        m_TotalPage += 1
                    End If
                Loop

                ' Takes the ceiling of total rows over rows per page, replacing the count kept in
                ' the loop. With 39 rows per page and 50 _CAL rows: the section adds 3 and the
                ' overflow at the 34th row adds 6. That makes intAllRowCnt = 12, and
                ' -Int(-(62/39)) gives 2 pages.
                m_TotalPage = -Int(-(cnt + intAllRowCnt) / linesPerPage) '計算總頁數(進位法)

                ' Return to the beginning of the file.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                ' The title and timestamp are captured once, so every page shows the same header
                ' and print time.
                m_HeaderTitle = m_SRforPrint.ReadLine()
                m_HeaderDateTime = Format(Now, "G")
            End If

            myY = e.MarginBounds.Top + (RowCnt * HeadmyY)
            e.Graphics.DrawString(m_HeaderTitle, fntTitle, myBrush, e.MarginBounds.Left, myY, strFormat)
            e.Graphics.DrawString(m_HeaderDateTime, fntSmall, myBrush, e.MarginBounds.Right, myY, strFormat_Right)
            RowCnt += 1
            '加入"Page數…"
            myY = e.MarginBounds.Top + (RowCnt * HeadmyY)
            e.Graphics.DrawString(CStr(m_CountPage) & " / " & CStr(m_TotalPage), fntSmall, myBrush, e.MarginBounds.Right, myY, strFormat_Right)
            RowCnt += 2

            ' After the rewind and the title read, page 1 consumes the two column-name lines.
            ' Later pages start directly on data.
            If m_CountPage = 1 Then
                m_LogColName = m_SRforPrint.ReadLine
                m_LogColNameTest = m_SRforPrint.ReadLine
            End If

            ' Stops at the page's row limit. A section heading can advance RowCnt by 3 within a
            ' single line.
            While (RowCnt < linesPerPage)
                aLine = m_SRforPrint.ReadLine()

                ' In VB, comparing Nothing with an empty string is True, so the end of the stream
                ' also ends the page loop.
                If aLine = "" Then Exit While

                ' Here intRowCnt is the 1-based column index and intLeft is the running x offset
                ' within the line.
                intRowCnt = 1
                intLeft = 0
                Do


                    ' Splits off the next tab-delimited field. The last field has no tab after it,
                    ' and an empty remainder ends the line.
                    If InStr(aLine, str_sep) > 0 Then
                        strPoint = Microsoft.VisualBasic.Left(aLine, InStr(aLine, str_sep) - 1)
                        aLine = Microsoft.VisualBasic.Mid(aLine, InStr(aLine, str_sep) + 1)
                    Else
                        If aLine = "" Then
                            Exit Do
                        End If
                        strPoint = aLine
                        aLine = ""
                    End If

                    ' Marker fields are not drawn as cells. They only switch sections and do not
                    ' advance the column index.
                    If strPoint = "_CAL" Or _
                            strPoint = "_TEST" Then
                        If strPoint <> strType Then
                            strType = strPoint
                            If strType = "_CAL" Then
                                strPoint = g_ClsAppMessage.GetMessage("String512")
                                prtColumnName(m_LogColName, RowCnt, strPoint, intColWidth, e, str_sep)
                            Else
                                strPoint = g_ClsAppMessage.GetMessage("String511")
                                prtColumnName(m_LogColNameTest, RowCnt, strPoint, intColWidth, e, str_sep)
                            End If

                        End If

                    Else
                        myY = e.MarginBounds.Top + (RowCnt * HeadmyY)

                        ' Each cell is clipped to its column's width from m_PrintAttr, chosen by
                        ' the field's position after the marker. _CAL and _TEST rows share that
                        ' width table, and intColWidth stays 0 in this method.
                        e.Graphics.DrawString(strPoint, _
                                              fntNonCali, _
                                              myBrush, _
                                              New RectangleF(e.MarginBounds.Left + intLeft, _
                                                            myY, _
                                                            m_PrintAttr(intRowCnt - 1).Width + intColWidth, _
                                                            m_fntCalTest.GetHeight(e.Graphics)), _
                                              m_PrintAttr(intRowCnt - 1).StrFormat)

                        intLeft += m_PrintAttr(intRowCnt - 1).Width + intColWidth

                        intRowCnt += 1
                    End If
                Loop

                RowCnt += 1
            End While

            m_CountPage = m_CountPage + 1
            ' A Peek of -1 means the reader is exhausted. Anything else requests another page,
            ' which resumes where this page stopped reading.
            If m_SRforPrint.Peek() > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            ' Errors during a page are logged and reported to the user.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

            Dim strMsg As String
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Draws a section heading: the label on the next row, the column names one font height below
    ''' it, and a rule across the margins two font heights below that. cnt_r is ByRef and advances
    ''' by 3 in total, which both the caller and the page count depend on. Column x positions
    ''' accumulate m_PrintAttr widths plus ofs, the same layout the data cells use.
    ''' </summary>
    Private Sub prtColumnName(ByVal line As String, _
                              ByRef cnt_r As Integer, _
                              ByVal TyepStr As String, _
                              ByVal ofs As Short, _
                              ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                              ByVal sep As String)
        Dim strPoint As String
        Dim fntNonCali As Font = m_fntCalTest
        Dim myBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim myPen As New Pen(Color.Black, 1) 'Define Color

        Dim fntLine As New Font(SystemInformation.MenuFont.Name, _
                           3.75, FontStyle.Regular) 'Define Font

        ' Uses the same row height as the caller's HeadmyY, so cnt_r maps to the same y positions.
        Dim linesPerMM As Integer = fntNonCali.GetHeight(e.Graphics) + 2
        Dim strFormat_Left As New StringFormat() 'Use to set Left-Right
        strFormat_Left.Alignment = StringAlignment.Near
        Dim strFormat_Right As New StringFormat() 'Use to set Left-Right
        strFormat_Right.Alignment = StringAlignment.Far 'Right-Alignment text
        Dim strFormat_Center As New StringFormat() 'Use to set Left-Right
        strFormat_Center.Alignment = StringAlignment.Center 'Center-Alignment text
        ' Leaves the caller's current row blank above the heading.
        cnt_r += 1

        Dim myY As Integer = e.MarginBounds.Top + (cnt_r * linesPerMM)
        e.Graphics.DrawString(TyepStr, fntNonCali, myBrush, e.MarginBounds.Left, myY, strFormat_Left)


        Dim intLft As Single = 0
        ' intColWidth counts columns from 1, intRowCnt holds the running x offset, and intLft
        ' stays 0.
        Dim intColWidth As Integer = 1
        Dim intRowCnt As Integer = 0
        Do

            If InStr(line, sep) > 0 Then
                strPoint = Microsoft.VisualBasic.Left(line, _
                InStr(line, sep) - 1)
                line = Microsoft.VisualBasic.Mid(line, InStr(line, sep) + 1)
            Else
                If line = "" Then
                    Exit Do
                End If
                strPoint = line
                line = ""
            End If

            e.Graphics.DrawString(strPoint, _
                                  fntNonCali, _
                                  myBrush, _
                                  New RectangleF(e.MarginBounds.Left + intRowCnt, _
                                                 myY + fntNonCali.GetHeight(e.Graphics) + intLft, _
                                                 m_PrintAttr(intColWidth - 1).Width + ofs, _
                                                 fntNonCali.GetHeight(e.Graphics)), _
                                  m_PrintAttr(intColWidth - 1).StrFormat)

            intRowCnt += m_PrintAttr(intColWidth - 1).Width + ofs
            intColWidth += 1
        Loop

        ' Two more rows cover the column names and the rule, so the caller's next data row falls
        ' below the line.
        cnt_r += 2
        myY = myY + (fntNonCali.GetHeight(e.Graphics) * 2)
        e.Graphics.DrawLine(myPen, _
                             e.MarginBounds.Left, _
                             myY, _
                             e.MarginBounds.Right, _
                             myY)
    End Sub

#End Region

    ''' <summary>
    ''' Saves four form settings as rows of M_RIGHTUSE keyed by OBJECT, with each value in ADMIN.
    ''' All four writes share one transaction, so a failure in any of them is logged and rolls back
    ''' every change. A failure to open the connection or begin the transaction is not caught here.
    ''' It reaches the caller after any created connection is disconnected.
    ''' </summary>
    Private Sub WriteCurrentValue()
        Cursor.Current = Cursors.WaitCursor

        Dim cn As OleDbCon = Nothing
        Try
            cn = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            cn.BeginTrans()
            Try
                Dim strSql As String
                'checkBox :  ((true) -> (1), (False)-> (0))  
                '利用vb.Net的強制轉型 ((-true) -> (1), (-False)-> (0))
                strSql = "UPDATE M_RIGHTUSE"
                strSql = strSql & " SET"
                strSql = strSql & " ADMIN = " & cn.Val2SqlStr(-g_Setting.frmLog_chkSerialNo)
                strSql = strSql & " WHERE OBJECT = 'frmLog_chkSerialNo'"
                ' Update-then-insert: an UPDATE result of 0 is taken to mean no row exists for
                ' this key, and only then is a row inserted. The same pattern repeats for each
                ' setting.
                Dim intCount As Short = cn.ExecuteSql(strSql)
                If intCount = 0 Then
                    strSql = "INSERT INTO M_RIGHTUSE"
                    strSql = strSql & " ([OBJECT], ADMIN)"
                    strSql = strSql & " VALUES"
                    strSql = strSql & " ('frmLog_chkSerialNo', " & cn.Val2SqlStr(-g_Setting.frmLog_chkSerialNo) & ")"

                    cn.ExecuteSql(strSql)
                End If

                strSql = "UPDATE M_RIGHTUSE"
                strSql = strSql & " SET"
                strSql = strSql & " ADMIN = " & cn.Val2SqlStr(-g_Setting.frmLog_chkStationID)
                strSql = strSql & " WHERE OBJECT = 'frmLog_chkStationID'"
                intCount = cn.ExecuteSql(strSql)
                If intCount = 0 Then
                    strSql = "INSERT INTO M_RIGHTUSE"
                    strSql = strSql & " ([OBJECT], ADMIN)"
                    strSql = strSql & " VALUES"
                    strSql = strSql & " ('frmLog_chkStationID', " & cn.Val2SqlStr(-g_Setting.frmLog_chkStationID) & ")"

                    cn.ExecuteSql(strSql)
                End If

                strSql = "UPDATE M_RIGHTUSE"
                strSql = strSql & " SET"
                strSql = strSql & " ADMIN = " & cn.Val2SqlStr(-g_Setting.frmLog_chkUserID)
                strSql = strSql & " WHERE OBJECT = 'frmLog_chkUserID'"
                intCount = cn.ExecuteSql(strSql)
                If intCount = 0 Then
                    strSql = "INSERT INTO M_RIGHTUSE"
                    strSql = strSql & " ([OBJECT], ADMIN)"
                    strSql = strSql & " VALUES"
                    strSql = strSql & " ('frmLog_chkUserID', " & cn.Val2SqlStr(-g_Setting.frmLog_chkUserID) & ")"

                    cn.ExecuteSql(strSql)
                End If

                ' for rdo  
                strSql = "UPDATE M_RIGHTUSE"
                strSql = strSql & " SET"
                ' The same negation is applied to the radio-button setting before it is stored.
                strSql = strSql & " ADMIN = " & cn.Val2SqlStr(-g_Setting.frmLog_rdbType)
                strSql = strSql & " WHERE OBJECT = 'frmLog_rdbType'"
                intCount = cn.ExecuteSql(strSql)
                If intCount = 0 Then
                    strSql = "INSERT INTO M_RIGHTUSE"
                    strSql = strSql & " ([OBJECT], ADMIN)"
                    strSql = strSql & " VALUES"
                    strSql = strSql & " ('frmLog_rdbType', " & cn.Val2SqlStr(-g_Setting.frmLog_rdbType) & ")"

                    cn.ExecuteSql(strSql)
                End If

                ' The commit happens only after all four writes succeed.
                cn.CommitTrans()
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

                cn.RollbackTrans()
            End Try
        Finally
            ' Runs after commit, after rollback or on an uncaught error, so a created connection
            ' is released on every path.
            If Not cn Is Nothing Then cn.Disconnect()
        End Try

    End Sub

#Region "  menu handle event for tree"
    ''' <summary>
    ''' Enables the delete item only when every check passes. The last selected node must be the
    ''' last clicked one, and the main form must be in STANDBY or POLLING_STOPPED. No download may
    ''' be running, a node must be selected, and neither it nor its parent may have image 16. The
    ''' final check can still turn the item off after it was enabled.
    ''' </summary>
    Private Sub mnuTree_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTree.Popup


        If Not m_lastSelectedTree Is m_lastClickTreeNode Then  '#D21
            mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Exit Sub    '#D21
        End If  '#D21


        If (g_MainForm.Status <> frmMain.EnumStatus.STANDBY) And _
          (g_MainForm.Status <> frmMain.EnumStatus.POLLING_STOPPED) Then
            mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Exit Sub
        End If

        If g_MainForm.checkStatus(BaseDevice.EnumStatus.Download) Then
            mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Exit Sub
        End If
        If tvwHistory.SelectedNode Is Nothing Then
            mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Exit Sub
        End If
        If tvwHistory.SelectedNode.ImageIndex = 16 Then '#D25
            mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Exit Sub
        End If
        Dim tn As TreeNode
        tn = tvwHistory.SelectedNode.Parent '#D25
        If tn Is Nothing Then
            mniDeleteTree.Enabled = True
        Else
            If tn.ImageIndex = 16 Then
                mniDeleteTree.Enabled = False  ' disable all of Menuitem
            Else
                mniDeleteTree.Enabled = True
            End If
        End If
        ' An image-4 node whose only child carries the String066 text cannot be deleted.
        If tvwHistory.SelectedNode.ImageIndex = 4 And _
           tvwHistory.SelectedNode.Nodes.Count = 1 Then
            If tvwHistory.SelectedNode.Nodes(0).Text = g_ClsAppMessage.GetMessage("String066") Then
                mniDeleteTree.Enabled = False  ' disable all of Menuitem
            End If
        End If


    End Sub
    ''' <summary>
    ''' Deletes the selected history node after a password check and a confirmation, with polling
    ''' paused. The body runs only when PollingEnable(False) returns 0. The Finally then turns
    ''' polling back on for every exit inside, including the early Exit Sub paths.
    ''' </summary>
    Private Sub mniDeleteTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDeleteTree.Click
        If g_MainForm.PollingEnable(False) = 0 Then
            Try
                If tvwHistory.SelectedNode Is Nothing Then Exit Sub
                ' Repeats the image-16 guards from mnuTree_Popup, so the delete is refused here as
                ' well.
                If tvwHistory.SelectedNode.ImageIndex = 16 Then Exit Sub '#D25
                Dim tn As TreeNode
                tn = tvwHistory.SelectedNode.Parent '#D25

                If tn Is Nothing Then
                Else
                    If tn.ImageIndex = 16 Then
                        Exit Sub
                    End If
                End If
                Dim frmPass As frmPassword
                Dim ret As DialogResult
                Dim status As Boolean
                Dim strmsg As String

                Try
                    frmPass = New frmPassword
                    ' Cancel aborts. Only Yes counts as a valid password; any other result also
                    ' aborts.
                    ret = frmPass.ShowDialog()
                    If ret = DialogResult.Cancel Then
                        Exit Sub
                    End If

                    If ret = DialogResult.Yes Then
                        status = True
                    Else
                        status = False
                    End If
                    frmPass.Dispose()

                    If Not status Then
                        Exit Sub
                    End If

                    strmsg = g_ClsAppMessage.GetMessage("Message014")
                    ' Cancel here leaves the tree untouched.
                    If MessageBox.Show(strmsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then Exit Sub
                    ' process delete selected node
                    deleteHistoryTree()
                Catch ex As Exception
                    ' Errors are logged and shown, and polling is still turned back on by the
                    ' outer Finally.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)

                    strmsg = g_ClsAppMessage.GetMessage("Message000")
                    MessageBox.Show(strmsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Finally
                g_MainForm.PollingEnable(True)
            End Try
        End If

    End Sub

#End Region


End Class
