' Builds a device list from the list view and sends it to a printer, a CSV file or the clipboard,
' and handles status, signal lamp, menu, log and worker-thread control for the main form.
' MakeDeviceListStream writes a title line, a column-header line and one line per device into a
' rewound memory stream. As a side effect it also fills m_PrintAttr with the print column widths
' and alignments. btnPrint_Click wraps that stream in m_SRforPrint and resets m_CountPage before
' printing, and pdcDeviceList_Print then reads it page by page through the shared counters.
' LeastBumpDate queries the database separately, and the public setters move UI updates onto the
' form's thread with Invoke or BeginInvoke.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Drawing.Printing
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member Variable Declaration"
    ''' <summary>
    ''' Thread running AutoProcessCheck; StopThread_ aborts it and replaces it with a new Thread
    ''' object, because an aborted thread cannot be started again.
    ''' </summary>
    Private m_AutoProcThread As Thread
    ''' <summary>
    ''' Reader over the tab-separated list; its position carries over between PrintPage calls, so
    ''' each page continues where the previous one stopped.
    ''' </summary>
    Private m_SRforPrint As StreamReader
    ''' <summary>
    ''' 1-based number of the page being printed; it must be 1 when printing starts so the first
    ''' page computes the totals and reads the header lines.
    ''' </summary>
    Private m_CountPage As Integer
    Private m_TotalPage As Integer
    Private m_HeaderTitle As String
    ''' <summary>
    ''' Fixed on the first page so every page shows the same print time.
    ''' </summary>
    Private m_HeaderDateTime As String
    ''' <summary>
    ''' Column-header line read once on page 1 and redrawn on every page.
    ''' </summary>
    Private m_LogColName As String
    ''' <summary>
    ''' Eight entries, one per printed column in output order, each holding a width and an
    ''' alignment; the print handler indexes them by column position.
    ''' </summary>
    Private m_PrintAttr() As PrintAttr
    Private m_Status As EnumStatus
#End Region

#Region "Member Method Declaration"
    ''' <summary>
    ''' Takes the latest load of the serial number, then for each of seven sensor slots finds the
    ''' latest bump date among that load's ports with a nonzero channel map. It returns the earliest
    ''' of those, date part only, or 1/1/1900 when none exist; exceptions reach the caller after the
    ''' connection is closed.
    ''' </summary>
    Private Function LeastBumpDate(ByVal serialno As String) As DateTime

        Dim dbCon As OleDbCon = Nothing
        Dim ID As Integer
        Dim loadDate As DateTime
        Dim model As String = ""

        Try

            dbCon = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            Dim sqlStr As String

            '機種とLOAD_DATEを取得
            sqlStr = " SELECT "
            ' Grouping by model and ID can return several rows; the loop below keeps only the
            ' values of the last row read.
            sqlStr &= " MAX(LOAD_DATE),MODEL,ID"
            sqlStr &= " FROM IDS "
            sqlStr &= " WHERE SERIALNO = " & dbCon.Val2SqlStr(serialno) & " GROUP BY MODEL,ID"

            Dim dr As System.Data.Common.DbDataReader = dbCon.SelectSql(sqlStr)

            ' With no rows, loadDate keeps its default value, model stays empty and ID stays 0, so
            ' the later query matches no load.
            Do While dr.Read()
                loadDate = dr.GetValue(0)
                model = dr.GetValue(1)
                ID = dr.GetValue(2)
            Loop

            'ガス証のReminderが検出されている場合はそれも含める
            Dim gasReStr As Integer = 1
            ' Only for this one model is the reminder flag read; otherwise gasReStr stays 1 and no
            ' sensor types are excluded below.
            If model = "GX-2012" Then
                sqlStr = " SELECT "
                sqlStr &= " BUMP_REMINDER_GAS"
                sqlStr &= " FROM SETUP2012 "
                sqlStr &= " WHERE ID = " & ID
                Dim scalar2012 As Object = dbCon.SelectSqlScalar(sqlStr)
                gasReStr = CType(scalar2012, Integer)
            End If

            ' One SELECT MIN over a UNION of seven per-slot maxima; e.g. slot maxima of day 10 and
            ' day 5 give day 5. Slots with no matching ports contribute null, which MIN ignores.
            sqlStr = "SELECT MIN(BUMP_DATE)"
            sqlStr &= " FROM ("

            For sensorType As Integer = 1 To 7
                sqlStr &= " SELECT "
                sqlStr &= " MAX(p.BUMP_DATE" & CStr(sensorType) & ")" & " as BUMP_DATE"
                sqlStr &= " FROM PORT p, IDS i "
                sqlStr &= " WHERE i.SERIALNO = " & dbCon.Val2SqlStr(serialno)
                sqlStr &= "  AND i.ID = p.ID "
                ' The load is matched by formatting both sides to the same text to the second, so
                ' the comparison ignores fractions of a second.
                sqlStr &= "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(loadDate, "yyyy/MM/dd HH:mm:ss") & "'"
                sqlStr &= "  AND p.CHANNEL_MAP" & CStr(sensorType) & " <> 0 "
                ' A flag of 0 drops ports whose sensor type in this slot is 6 or 7 from the slot's
                ' maximum.
                If gasReStr = 0 Then
                    sqlStr &= "  AND p.SENSOR_TYPE" & CStr(sensorType) & " <> " & CStr(6)
                    sqlStr &= "  AND p.SENSOR_TYPE" & CStr(sensorType) & " <> " & CStr(7)
                End If
                ' Every subquery but the seventh is followed by UNION, and the seventh closes the
                ' FROM parenthesis.
                sqlStr &= IIf(sensorType < 7, " UNION ", ")")
            Next

            Dim scalar As Object = dbCon.SelectSqlScalar(sqlStr)

            ' MIN yields null when every slot is null, which gives the 1/1/1900 result.
            If Not scalar Is DBNull.Value Then

                Dim bumpDate As DateTime = CType(scalar, DateTime)
                LeastBumpDate = bumpDate.Date
            Else
                LeastBumpDate = #1/1/1900#
            End If

        Finally
            If Not dbCon Is Nothing Then
                dbCon.Disconnect()
                dbCon = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' After the user confirms, uses the configured printer if it exists and otherwise the system
    ''' default. It then builds the tab-separated list and prints it landscape with fixed margins in
    ''' hundredths of an inch.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try

            Dim confirmMsgStr As String = g_ClsAppMessage.GetMessage("Message037")

            If MessageBox.Show(confirmMsgStr, Application.ProductName,
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Return
            End If

            Dim pInst As String

            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                pInst = g_Setting.Printer
            Else
                pInst = ""
            End If

            ' Must be tab-separated because pdcDeviceList_Print splits fields on vbTab; this call
            ' also fills m_PrintAttr, which the print handler needs.
            Dim msInfo As MemoryStream = MakeDeviceListStream(vbTab)
            m_SRforPrint = New StreamReader(msInfo)

            Dim pDoc As New PrintDocument
            If pInst <> "" Then pDoc.PrinterSettings.PrinterName = pInst

            pDoc.DefaultPageSettings.Margins.Left = 10
            pDoc.DefaultPageSettings.Margins.Right = 40
            pDoc.DefaultPageSettings.Margins.Top = 40
            pDoc.DefaultPageSettings.Margins.Bottom = 80
            pDoc.DefaultPageSettings.Landscape = True

            ' Reset before Print so the first PrintPage call counts the pages and reads the header
            ' lines again.
            m_CountPage = 1

            pDoc.DocumentName = Application.ProductName
            ' A new PrintDocument is created on each click, so the handler is attached only once
            ' per print job.
            AddHandler pDoc.PrintPage, AddressOf pdcDeviceList_Print
            Try
                ' A Win32Exception from printing is ignored, so no error message is shown for it.
                pDoc.Print()
            Catch noPrint As Win32Exception
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim errorMsgStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errorMsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '******************************************************************************
    '機能：リストの保存イベントハンドラー
    '******************************************************************************
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try

            Dim sfd As New SaveFileDialog()

            ' OverwritePrompt asks before replacing a file, and FileMode.Create below truncates
            ' it.
            sfd.FileName = "Sample.csv"
            sfd.OverwritePrompt = True
            sfd.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"

            If sfd.ShowDialog() = DialogResult.Cancel Then Return

            ' Uses separator() as the field delimiter, unlike the tab used for printing and the
            ' clipboard.
            Dim msInfo As MemoryStream = MakeDeviceListStream(separator())
            Dim srInfo As New StreamReader(msInfo)
            Dim strInfo As String = srInfo.ReadToEnd()

            srInfo.Close()

            Dim fsInfo As New FileStream(sfd.FileName, FileMode.Create)
            ' Encoding.Default writes the text in the system's ANSI code page.
            Dim fwInfo As New StreamWriter(fsInfo, System.Text.Encoding.Default)

            fwInfo.Write(strInfo)
            fwInfo.Close()


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim errorMsgStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errorMsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '******************************************************************************
    '機能：クリップボードの保存イベントハンドラー
    '******************************************************************************
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Try
            ' Tab-separated text, so each field lands in its own column when pasted into a
            ' spreadsheet.
            Dim msInfo As MemoryStream = MakeDeviceListStream(vbTab)
            Dim srInfo As New StreamReader(msInfo)
            Dim strInfo As String = srInfo.ReadToEnd()

            srInfo.Close()
            ' Passing True keeps the text on the clipboard after the application exits.
            Clipboard.SetDataObject(strInfo, True)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim errorMsgStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errorMsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a title line and a header line, then one line for each list item whose model is not
    ''' in the excluded set. Every line holds eight fields in a fixed order joined by sep and ends
    ''' with CRLF. The returned stream is rewound to position 0 and still open.
    ''' </summary>
    Private Function MakeDeviceListStream(ByVal sep As String) As MemoryStream

        Dim sfValue As New StringFormat
        Dim sfName As New StringFormat

        sfName.Alignment = StringAlignment.Near
        sfValue.Alignment = StringAlignment.Far

        '何回も呼ばれるので
        'ここでCheckBoxを外している。
        Dim strSource As Boolean = chkConnectedDevice.Checked
        ' Stays unchecked if an exception occurs before the end; otherwise it is restored only
        ' when it had been checked.
        chkConnectedDevice.Checked = False

        Dim msInfo As New MemoryStream
        ' The writer is deliberately not closed, since closing it would close the memory stream
        ' the caller reads.
        Dim swInfo As New StreamWriter(msInfo)
        Dim lstStr As String

        lstStr = g_ClsAppMessage.GetMessage("String191")
        swInfo.Write(lstStr)
        swInfo.Write(ControlChars.CrLf)
        ' ReDim 7 gives indexes 0 to 7, matching the eight columns written.
        ReDim m_PrintAttr(7)

        With lvwDevice.Columns
            swInfo.Write(.Item(.IndexOf(chdSerialNo)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdModel)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdStationID)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdUserID)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdNextTestDate)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdNextCalDate)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdCalInterval)).Text)
            swInfo.Write(sep)
            swInfo.Write(.Item(.IndexOf(chdSamInterval)).Text)
            swInfo.Write(ControlChars.CrLf)
            '印刷レイアウト作成
            Const printRate As Single = 0.9
            ' Print width is 90% of the on-screen column width, e.g. a 100-pixel column prints 90
            ' wide.
            m_PrintAttr(0).Width = .Item(.IndexOf(chdSerialNo)).Width * printRate
            m_PrintAttr(1).Width = .Item(.IndexOf(chdModel)).Width * printRate
            m_PrintAttr(2).Width = .Item(.IndexOf(chdStationID)).Width * printRate
            m_PrintAttr(3).Width = .Item(.IndexOf(chdUserID)).Width * printRate
            m_PrintAttr(4).Width = .Item(.IndexOf(chdNextTestDate)).Width * printRate
            m_PrintAttr(5).Width = .Item(.IndexOf(chdNextCalDate)).Width * printRate
            m_PrintAttr(6).Width = .Item(.IndexOf(chdCalInterval)).Width * printRate
            m_PrintAttr(7).Width = .Item(.IndexOf(chdSamInterval)).Width * printRate
            m_PrintAttr(0).StrFormat = sfName
            m_PrintAttr(1).StrFormat = sfName
            m_PrintAttr(2).StrFormat = sfName
            m_PrintAttr(3).StrFormat = sfName
            m_PrintAttr(4).StrFormat = sfName
            m_PrintAttr(5).StrFormat = sfName
            ' Only the last two columns are right-aligned; the other six are left-aligned.
            m_PrintAttr(6).StrFormat = sfValue
            m_PrintAttr(7).StrFormat = sfValue
        End With

        For Each objItem As ListViewItem In lvwDevice.Items
            With lvwDevice.Columns
                ' The Then branch is empty, so items with any of these models are left out and
                ' only the other models are written.
                If objItem.SubItems(.IndexOf(chdModel)).Text = "SDM-E2" _
                    OrElse objItem.SubItems(.IndexOf(chdModel)).Text = "SDM-2012" _
                    OrElse objItem.SubItems(.IndexOf(chdModel)).Text = "Gas Tracer" _
                    OrElse objItem.SubItems(.IndexOf(chdModel)).Text = "SDM-2009" _
                    OrElse objItem.SubItems(.IndexOf(chdModel)).Text = "SDM-CX2" _
                    OrElse objItem.SubItems(.IndexOf(chdModel)).Text = "SDM-03" Then
                Else
                    swInfo.Write(objItem.SubItems(.IndexOf(chdSerialNo)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdModel)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdStationID)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdUserID)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdNextTestDate)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdNextCalDate)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdCalInterval)).Text)
                    swInfo.Write(sep)
                    swInfo.Write(objItem.SubItems(.IndexOf(chdSamInterval)).Text)
                    swInfo.Write(ControlChars.CrLf)
                End If
            End With
        Next

        ' Flushing pushes buffered text into the memory stream, and the seek lets readers start at
        ' the title line.
        swInfo.Flush()
        msInfo.Seek(0, SeekOrigin.Begin)
        If strSource = True Then chkConnectedDevice.Checked = strSource
        Return msInfo

    End Function

    '******************************************************************************
    '機能：プリントページイベントハンドラー
    '引数：
    '戻値：
    '備考：
    '******************************************************************************
    Private Sub pdcDeviceList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Runs once per page. Page 1 first reads the whole stream to count pages, then rewinds it
        ' and reads the title. Each page draws a title and time row, a page-number row, a gap, the
        ' column header and a rule, then data rows until the page is full or the stream ends.
        Try
            Dim fontTitle As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim fontHead As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim fontNormal As New Font(Font.Name, 9, FontStyle.Regular)
            Dim br As New SolidBrush(Color.Black)
            Dim pNormal As New Pen(Color.Black, 1)
            Dim pHead As New Pen(Color.Black, 2)

            Dim pHalf As New Pen(Color.Black, 0.5)

            Dim sep As String = vbTab
            Dim stFormatValue As New StringFormat
            Dim stFormatName As New StringFormat

            stFormatName.Alignment = StringAlignment.Near
            stFormatValue.Alignment = StringAlignment.Far

            Dim nRowHeight As Integer
            Dim nRows As Integer
            Dim nRow As Integer
            Dim pos As Integer
            Dim width As Short
            Dim nLine As Integer
            Dim nRowItem As Integer
            Dim nHeadRow As Integer
            Dim lstStr As String
            Dim colStr As String
            Dim nLstSep As Integer

            ' Row height is the font height scaled by 10/9 plus 2, e.g. 18 gives 22.
            nRowHeight = fontNormal.GetHeight(e.Graphics) / 9 * 10 + 2
            ' Rows per page from the margin height; e.g. 700 / 22 = 31.8, which rounds to 32 on
            ' assignment to Integer.
            nRows = e.MarginBounds.Height / nRowHeight
            nRow = 0

            ' Half the font height is added as padding to every column width.
            width = fontNormal.Height / 2

            If m_CountPage = 1 Then
                ' Skips the title and column-header lines so that only data lines are counted.
                lstStr = m_SRforPrint.ReadLine
                lstStr = m_SRforPrint.ReadLine
                m_TotalPage = 1
                nLine = 0
                nHeadRow = 0
                '見出し 3行
                '項目 1行
                nHeadRow = nHeadRow + 3
                nHeadRow = nHeadRow + 1
                nRowItem = nHeadRow

                Do
                    lstStr = m_SRforPrint.ReadLine
                    If lstStr Is Nothing Then
                        Exit Do
                    End If
                    nLine = nLine + 1
                    nRowItem = nRowItem + 1
                    ' When a page fills and more text remains, four more header rows are reserved
                    ' for the next page.
                    If nRowItem > nRows - 1 And m_SRforPrint.Peek > -1 Then
                        '見出し 3行
                        '項目 1行
                        nHeadRow = nHeadRow + 3
                        nHeadRow = nHeadRow + 1
                        nRowItem = 5
                        m_TotalPage = m_TotalPage + 1

                    End If
                Loop
                ' Ceiling of (data lines + header rows) / rows per page; e.g. 50 lines plus 8
                ' header rows over 32 rows gives 58 / 32 = 1.8, or 2 pages. This replaces the
                ' count kept in the loop.
                m_TotalPage = -Int(-((nLine + nHeadRow) / nRows))


                ' The counting loop read to end of stream, so the reader's buffer is empty and the
                ' next ReadLine refills from the rewound base stream.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)
                m_HeaderTitle = m_SRforPrint.ReadLine
                m_HeaderDateTime = Format(Now, "G")

            End If

            pos = e.MarginBounds.Top + nRow * nRowHeight
            e.Graphics.DrawString(m_HeaderTitle, fontTitle, br, e.MarginBounds.Left, pos, stFormatName)
            e.Graphics.DrawString(m_HeaderDateTime, fontHead, br, e.MarginBounds.Right, pos, stFormatValue)
            nRow = nRow + 1
            pos = e.MarginBounds.Top + nRow * nRowHeight
            e.Graphics.DrawString(CType(m_CountPage, String) & " / " & CType(m_TotalPage, String), fontHead, br, e.MarginBounds.Right, pos, stFormatValue)

            nRow = nRow + 2

            ' On page 1 the reader now sits on the column-header line; later pages reuse the saved
            ' copy.
            If m_CountPage = 1 Then m_LogColName = m_SRforPrint.ReadLine
            lstStr = m_LogColName
            pos = e.MarginBounds.Top + nRow * nRowHeight
            ' nLine is a 1-based column number, so nLine - 1 indexes m_PrintAttr.
            nLine = 1
            nLstSep = 0

            Do
                ' Takes the text up to the first tab as one field and keeps the rest. A line
                ' without a tab is its last field, and an empty remainder ends the line, so a
                ' trailing empty field is not drawn.
                If InStr(lstStr, sep) > 0 Then
                    colStr = CType(Strings.Left(lstStr, InStr(lstStr, sep) - 1), String)
                    lstStr = CType(Mid(lstStr, InStr(lstStr, sep) + 1), String)
                ElseIf lstStr = "" Then
                    Exit Do
                Else
                    colStr = CType(lstStr, String)
                    lstStr = ""
                End If

                ' Each field is drawn in a rectangle of the column width plus padding, starting at
                ' the running x offset nLstSep.
                e.Graphics.DrawString(colStr, fontNormal, br, _
                      New RectangleF(e.MarginBounds.Left + nLstSep, pos, m_PrintAttr(nLine - 1).Width + width, fontNormal.GetHeight(e.Graphics)), m_PrintAttr(nLine - 1).StrFormat)
                nLstSep = nLstSep + (m_PrintAttr(nLine - 1).Width + width)
                nLine = nLine + 1
            Loop

            ' One row for the column header and one for the gap below the rule.
            nRow = nRow + 1
            nRow = nRow + 1

            ' The rule is drawn one title-font height below the top of the header row.
            pos = pos + fontTitle.GetHeight(e.Graphics)
            e.Graphics.DrawLine(pNormal, e.MarginBounds.Left, pos, e.MarginBounds.Right, pos)


            Do While nRow < nRows

                ' The stream is shared across pages, so each page continues from the first line
                ' not yet printed.
                lstStr = m_SRforPrint.ReadLine

                If lstStr Is Nothing Then Exit Do

                pos = e.MarginBounds.Top + nRow * nRowHeight
                nLine = 1
                nLstSep = 0

                Do
                    If InStr(lstStr, sep) > 0 Then
                        colStr = CType(Strings.Left(lstStr, InStr(lstStr, sep) - 1), String)
                        lstStr = CType(Mid(lstStr, InStr(lstStr, sep) + 1), String)
                    ElseIf lstStr = "" Then
                        Exit Do
                    Else
                        colStr = CType(lstStr, String)
                        lstStr = ""
                    End If

                    e.Graphics.DrawString(colStr, fontNormal, br, _
                                    New RectangleF(e.MarginBounds.Left + nLstSep, pos, m_PrintAttr(nLine - 1).Width + width, fontNormal.GetHeight(e.Graphics)), m_PrintAttr(nLine - 1).StrFormat)
                    nLstSep = nLstSep + (m_PrintAttr(nLine - 1).Width + width)
                    nLine = nLine + 1

                Loop
                nRow = nRow + 1

            Loop

            m_CountPage = m_CountPage + 1
            ' After a line has been drawn, lstStr is an empty string rather than Nothing. More
            ' pages follow only if the loop stopped on a full page and characters remain in the
            ' stream.
            If Not lstStr Is Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim errorMsgStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(errorMsgStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Sets the port lamp from any thread; Invoke waits until the UI thread has applied the change.
    ''' </summary>
    Public WriteOnly Property SetPortSignal() As Boolean
        Set(ByVal Value As Boolean)
            If InvokeRequired Then
                Invoke(New DelegateBoolean(AddressOf SetPortSignal_), Value)
            Else
                SetPortSignal_(Value)
            End If
        End Set

    End Property
    Private Sub SetPortSignal_(ByVal isOn As Boolean)
        If isOn = True Then
            sigPort.Signal = Signal.EnumSignal.GREEN
        Else
            sigPort.Signal = Signal.EnumSignal.OFF
        End If

    End Sub


    ''' <summary>
    ''' Stores the status and shows its message on the status label; values outside the four handled
    ''' cases are stored as STANDBY with the standby message.
    ''' </summary>
    Public Property Status() As EnumStatus
        Set(ByVal Value As EnumStatus)

            m_Status = Value

            Dim messageStr As String

            Select Case m_Status
                Case EnumStatus.STANDBY
                    messageStr = g_ClsAppMessage.GetMessage("Message101")
                Case EnumStatus.CANCEL
                    messageStr = g_ClsAppMessage.GetMessage("Message648")
                Case EnumStatus.SAMPLING
                    messageStr = g_ClsAppMessage.GetMessage("Message103")
                Case EnumStatus.CALIBRATION
                    messageStr = g_ClsAppMessage.GetMessage("Message104")

                Case Else
                    messageStr = g_ClsAppMessage.GetMessage("Message101")
                    m_Status = EnumStatus.STANDBY
            End Select

            If InvokeRequired Then
                Invoke(New DelegateStr(AddressOf SetStatus_), messageStr)
            Else
                SetStatus_(messageStr)
            End If

        End Set
        Get
            Status = m_Status
        End Get
    End Property

    Private Sub SetStatus_(ByVal msgStr As String)
        lblStatus.Text = msgStr
    End Sub
    ''' <summary>
    ''' Enables or disables only the configuration button, switching to the UI thread when called
    ''' from another thread.
    ''' </summary>
    Public Sub EnableMenu(ByVal isEnable As Boolean)
        If InvokeRequired Then
            Invoke(New DelegateBoolean(AddressOf EnableMenu_), isEnable)
        Else
            EnableMenu_(isEnable)
        End If
    End Sub
    Private Sub EnableMenu_(ByVal isEnable As Boolean)
        btnConfig.Enabled = isEnable
    End Sub
    Public Sub WriteLogList(ByVal logMode As Short, ByVal logText As String)


        ' Serializes callers so that list updates and file appends from different threads do not
        ' interleave.
        SyncLock "WriteLogList"
            Try
                ' Entries of mode 2 are dropped entirely when LogListMode is 1.
                If logMode = 2 And g_Setting.LogListMode = 1 Then
                    Exit Sub
                End If

                Dim strNow As String = Format(Now, "G")
                Dim strSer As String = ""
                ' Indents by (logMode - 1) * 2 spaces, e.g. mode 3 gives 4 spaces. A logMode below
                ' 1 gives a negative width, which throws, and the catch below drops the entry.
                Dim strLog As String = strNow & " " & "".PadRight((logMode - 1) * 2) & logText

                ' BeginInvoke queues the list update without waiting, so worker threads are not
                ' blocked by the UI.
                BeginInvoke(New DelegateStr(AddressOf WriteLogList_), strLog)

                If g_Setting.LogListSaveFile = True Then

                    ' The sortable "s" format starts with yyyy-MM-dd; removing the dashes gives
                    ' one yyyyMMdd file per day. Append creates the file if it is missing.
                    Dim logFile As String = StartupDirectory & "\log\SDM" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                    Dim fsInfo As New FileStream(logFile, FileMode.Append)
                    Dim fwInfo As New StreamWriter(fsInfo, System.Text.Encoding.Default)
                    Dim loop2 As Integer

                    fwInfo.WriteLine(strLog)
                    fwInfo.Close()

                    ' When g_check is set, the same text is also appended, with a time to
                    ' hundredths of a second, to a per-port command log for each cradle.
                    If g_check = True Then
                        For loop2 = 0 To g_Cradles.Count - 1
                            logFile = StartupDirectory & "\log\SDM" & g_Cradles.Item(loop2).PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                            fsInfo = New FileStream(logFile, FileMode.Append)
                            fwInfo = New StreamWriter(fsInfo, System.Text.Encoding.Default)
                            fwInfo.WriteLine(Format(Now, "HH:mm:ss.ff") & " @ " & logText)
                            fwInfo.Close()
                        Next
                    End If
                End If

            Catch exTA As ThreadAbortException
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It appends the line, selects it when auto-scroll is checked, and
    ''' removes the oldest entry once the row limit is exceeded.
    ''' </summary>
    Private Sub WriteLogList_(ByVal logText As String)

        lstLog.BeginUpdate()
        Dim stInfo As Integer = lstLog.Items.Add(logText)

        If mniAutoScroll.Checked = True Then
            lstLog.SelectedIndex = stInfo
        End If

        ' Only one entry is removed per call, so a lowered limit shrinks the list by one line per
        ' new entry.
        If lstLog.Items.Count > g_Setting.LogListRows Then
            lstLog.Items.RemoveAt(0)
        End If

        lstLog.EndUpdate()
    End Sub


    ''' <summary>
    ''' Invoke is synchronous, so the caller returns only after both threads have been handled and
    ''' the UI has been reset.
    ''' </summary>
    Public Sub StopThread()
        If InvokeRequired Then
            Invoke(New DelegateNone(AddressOf StopThread_))
        Else
            StopThread_()
        End If
    End Sub

    '******************************************************************************
    '機能：スレッド停止処理
    '引数：なし
    '戻り値：なし
    '備考：
    '******************************************************************************
    Private Sub StopThread_()

        Dim isCommandStop As Boolean = False
        Dim isAutoProcStop As Boolean = False

        '自動処理の停止
        If Not m_AutoProcThread Is Nothing AndAlso Not m_AutoProcThread.ThreadState = System.Threading.ThreadState.Stopped Then

            m_AutoProcThread.Abort()
            isAutoProcStop = True
        End If

        '命令スレッドの停止
        If Not m_CommandThread Is Nothing AndAlso Not m_CommandThread.ThreadState = System.Threading.ThreadState.Stopped Then

            m_CommandThread.Abort()
            isCommandStop = True
        End If

        'LoadTestIntervalの初期化
        g_LoadTestInterval = -1

        'Cancelによるポートの色の変更
        pnlCommand.BackColor = SystemColors.Control

        'Cancelボタンの色の変更
        btnCancel.BackColor = SystemColors.Control

        'ランプ点灯の停止
        SetPortSignal = False

        If isCommandStop Then
            ' Called only when the command thread was actually aborted.
            CommandEnable(-1)
        End If

        'Status設定
        Status = EnumStatus.CANCEL

        '自動処理の回帰
        If isAutoProcStop Then

            m_AutoProcThread = New Thread(New ThreadStart(AddressOf AutoProcessCheck))
            ' A background thread does not keep the process alive when the form closes.
            m_AutoProcThread.IsBackground = True
            m_AutoProcThread.Name = "AutoProcessCheck"
            m_AutoProcThread.Start()
        End If

    End Sub

#Region "Windows フォーム デザイナで生成されたコード "

    '操作中にフォーム デザイナで必要とされます。
    Friend WithEvents chdCalInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSamInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdNextCalDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlCommand As System.Windows.Forms.Panel
    ''' <summary>
    ''' MakeDeviceListStream unchecks this box while building the list and restores it only if it
    ''' had been checked.
    ''' </summary>
    Friend WithEvents chkConnectedDevice As System.Windows.Forms.CheckBox
    Friend WithEvents chdNextTestDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    ''' <summary>
    ''' Lamp that SetPortSignal_ sets to green or off.
    ''' </summary>
    Friend WithEvents sigPort As DockingE2.Signal
#End Region

End Class
