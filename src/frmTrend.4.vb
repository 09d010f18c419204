' Handles the trend window's graph interaction and its command buttons. A left-button drag on the
' graph picture draws a selection box; on release, a click without movement selects the list row
' nearest in X, and a real drag zooms every captioned series to the box. Zoom state is shared
' between m_Graph (MinX/MaxX, per-series MinY/MaxY and their Old copies) and the two scroll bars,
' and DrawPreviousGraph swaps current and Old values. MouseDown must run first, since it sets
' m_P1, m_P2 and m_IsPaint, which MouseMove and MouseUp read. Print and save either emit the list
' as text from MakeLogStream or render the graph through DrawGraph.
Option Strict Off
Option Explicit On 
Imports Microsoft.win32
Imports System.IO
Imports System.Text
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    '00/10/21
    Private Sub picLogGraph_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseDown
        Try
            With e
                If .Button = MouseButtons.Left Then
                    ' A press inside the margins or outside the picture starts no selection and
                    ' leaves m_IsPaint unchanged, so the following moves and release do nothing
                    ' new.
                    If .X < m_Graph.MarginLeft Or .X > sender.Width - m_Graph.MarginRight Or .Y < m_Graph.MarginTop Or .Y > sender.height - m_Graph.MarginBottom Then
                        Return
                    End If
                    ' Both corners start at the press point, so the first erase in MouseMove
                    ' targets a zero-size box at that point rather than a stale box from an
                    ' earlier drag.
                    m_P1.X = .X
                    m_P1.Y = .Y
                    m_P2.X = .X
                    m_P2.Y = .Y
                    ' m_IsPaint marks an active drag; MouseMove and MouseUp act only while it is
                    ' True.
                    m_IsPaint = True
                End If
            End With
        Catch ex As Exception
            ' Every handler here follows the same pattern: log the message and stack trace, then
            ' show the generic error text instead of letting the exception escape the event.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the selection box while the left button is held, keeping the moving corner inside
    ''' the plot rectangle so the box never covers the axis margins.
    ''' </summary>
    Private Sub picLogGraph_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseMove
        Try
            ' マウスを移動したらプロットしたデータの一部分拡大
            If e.Button = MouseButtons.Left Then
                If m_IsPaint Then
                    Dim P3 As Point
                    ' Clamping example: with MarginLeft 50, a pointer at X=20 gives P3.X=50; the
                    ' press point itself was already checked to be inside by MouseDown.
                    If e.X < m_Graph.MarginLeft Then
                        P3.X = m_Graph.MarginLeft
                    ElseIf e.X > sender.Width - m_Graph.MarginRight Then
                        P3.X = sender.Width - m_Graph.MarginRight
                    Else
                        P3.X = e.X
                    End If
                    If e.Y < m_Graph.MarginTop Then
                        P3.Y = m_Graph.MarginTop
                    ElseIf e.Y > sender.height - m_Graph.MarginBottom Then
                        P3.Y = sender.height - m_Graph.MarginBottom
                    Else
                        P3.Y = e.Y
                    End If
                    ' The box is drawn reversibly, where drawing the same rectangle twice
                    ' removes it. That is why the old rectangle is drawn again first: it erases
                    ' the previous box without repainting the graph.
                    DrawZoomFrame(sender, m_P1, m_P2)
                    DrawZoomFrame(sender, m_P1, P3)
                    ' The new corner becomes m_P2 so the next move knows which box is currently on
                    ' screen and must be erased.
                    m_P2.X = P3.X
                    m_P2.Y = P3.Y
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a drag. A release at exactly the press point is treated as a click that picks a list
    ''' row; any other release validates the box and zooms all captioned series and the X range to
    ''' it.
    ''' </summary>
    Private Sub picLogGraph_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseUp
        Try
            If e.Button = MouseButtons.Left Then
                If m_IsPaint Then
                    m_IsPaint = False
                    If m_P1.X = e.X And m_P1.Y = e.Y Then
                        Dim lIndex As Integer = 0
                        ' With fewer than two rows no search is done, lIndex stays 0, and row 0 is
                        ' selected when it exists.
                        If lvwLogList.Items.Count >= 2 Then
                            ' TranslatePoint turns the pixel position into data coordinates using
                            ' series 0; only the X value is used here, truncated by Int.
                            Dim iPosD0 As Point = m_Graph.TranslatePoint(m_P1, 0)
                            iPosD0.X = Int(iPosD0.X)
                            ' The sub-item at index Columns.Count, one past the visible columns,
                            ' is parsed as an integer index into m_Graph.DataX.
                            Dim lSubI0 As Integer = lvwLogList.Columns.Count
                            Dim lID0 As Integer
                            Dim lID1 As Integer
                            ' The scan stops at the first row whose X reaches the click X, then
                            ' keeps whichever of that row and the previous one is closer; it
                            ' relies on DataX rising with list order. Example: previous X 100,
                            ' current X 110, click at 104: 6 > 4, so the previous row is chosen.
                            For lIndex = 1 To lvwLogList.Items.Count - 1
                                lID0 = CType(lvwLogList.Items(lIndex).SubItems(lSubI0).Text, Integer)
                                If m_Graph.DataX(lID0) >= iPosD0.X Then
                                    lID1 = CType(lvwLogList.Items(lIndex - 1).SubItems(lSubI0).Text, Integer)
                                    If Math.Abs(m_Graph.DataX(lID0) - iPosD0.X) > Math.Abs(m_Graph.DataX(lID1) - iPosD0.X) Then
                                        lIndex = lIndex - 1
                                    End If
                                    Exit For
                                End If
                            Next
                            ' If no row reaches the click X, the finished For loop leaves lIndex
                            ' at Items.Count, so it is pulled back to the last row.
                            If lIndex > lvwLogList.Items.Count - 1 Then
                                lIndex = lvwLogList.Items.Count - 1
                            End If
                        End If
                        If lvwLogList.Items.Count > 0 Then
                            lvwLogList.Items(lIndex).Selected = True
                            lvwLogList.EnsureVisible(lIndex)
                        End If
                    Else
                        ' A box with zero width or zero height produces no zoom and no repaint.
                        If m_P1.X = e.X Or m_P1.Y = e.Y Then
                            Return
                        End If
                        Dim P2 As Point
                        Dim P3 As Point
                        Dim P4 As Point
                        ' The release corner is clamped into the plot area exactly as in
                        ' MouseMove.
                        If e.X < m_Graph.MarginLeft Then
                            P2.X = m_Graph.MarginLeft
                        ElseIf e.X > sender.Width - m_Graph.MarginRight Then
                            P2.X = sender.Width - m_Graph.MarginRight
                        Else
                            P2.X = e.X
                        End If
                        If e.Y < m_Graph.MarginTop Then
                            P2.Y = m_Graph.MarginTop
                        ElseIf e.Y > sender.height - m_Graph.MarginBottom Then
                            P2.Y = sender.height - m_Graph.MarginBottom
                        Else
                            P2.Y = e.Y
                        End If
                        Dim namDrw As Graphics = sender.CreateGraphics
                        Dim intD As Integer = 0
                        Dim WorkData As General.Graph.PointData
                        ' First pass only validates: every captioned series is checked before any
                        ' range changes, so a rejected box leaves all ranges untouched. Series
                        ' with an empty caption are skipped.
                        For Each WorkData In m_Graph.PointDatas
                            If WorkData.Caption <> "" Then
                                P3 = m_Graph.TranslatePoint(m_P1, intD)
                                P4 = m_Graph.TranslatePoint(New Point(P2.X, P2.Y), intD)
                                ' Example: DefMaxY 500 gives a threshold of 5, so a box spanning 3
                                ' data units vertically is rejected; Refresh repaints the graph,
                                ' which also clears the box.
                                If Math.Abs(P4.Y - P3.Y) < (WorkData.DefMaxY / 100) Then
                                    '拡大できるのは１００分の１以上です。
                                    Dim sMessage As String = g_ClsAppMessage.GetMessage("Message036")
                                    MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    sender.Refresh()
                                    Exit Sub
                                End If
                            End If
                            intD += 1
                        Next
                        ' The smallest allowed X span is the gap between the first two data
                        ' points, so at least two DataX entries must exist. P3 and P4 still hold
                        ' the translation of the last captioned series from the loop above.
                        Dim intMinDistance As Integer = m_Graph.DataX(1) - m_Graph.DataX(0)
                        If Math.Abs(P4.X - P3.X) < intMinDistance Then
                            '拡大できるのは１００分の１以上です。
                            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message036")
                            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            sender.Refresh()
                            Exit Sub
                        End If
                        ' Second pass applies the zoom, saving each series' current range into
                        ' OldMinY/OldMaxY so DrawPreviousGraph can swap back.
                        intD = 0
                        For Each WorkData In m_Graph.PointDatas
                            If m_Graph.PointDatas(intD).Caption <> "" Then
                                P3 = m_Graph.TranslatePoint(m_P1, intD)
                                P4 = m_Graph.TranslatePoint(New Point(P2.X, P2.Y), intD)

                                WorkData.OldMinY = WorkData.MinY
                                WorkData.OldMaxY = WorkData.MaxY
                                ' Ordering the two corners keeps MinY below MaxY whichever
                                ' direction the box was dragged.
                                If P3.Y < P4.Y Then
                                    WorkData.MinY = P3.Y
                                    WorkData.MaxY = P4.Y
                                Else
                                    WorkData.MinY = P4.Y
                                    WorkData.MaxY = P3.Y
                                End If
                            End If
                            intD += 1
                        Next
                        ' The X range and both scroll positions are saved before they change, for
                        ' DrawPreviousGraph.
                        m_Graph.OldMinX = m_Graph.MinX
                        m_Graph.OldMaxX = m_Graph.MaxX
                        m_Graph.OldValX = hsbLogGraph.Value
                        m_Graph.OldValY = vsbLogGraph.Value
                        If P3.X < P4.X Then
                            m_Graph.MinX = P3.X
                            m_Graph.MaxX = P4.X
                        Else
                            m_Graph.MinX = P4.X
                            m_Graph.MaxX = P3.X
                        End If

                        ' The horizontal bar is enabled only when the X range is narrower than the
                        ' default. LargeChange equals the visible span and Value the left edge.
                        ' Example: default 0..1000, zoom 200..400 gives LargeChange 200,
                        ' SmallChange 20, Value 200.
                        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
                            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
                            hsbLogGraph.SmallChange = hsbLogGraph.LargeChange / 10
                            hsbLogGraph.Minimum = m_Graph.DefMinX
                            hsbLogGraph.Maximum = m_Graph.DefMaxX
                            hsbLogGraph.Value = m_Graph.MinX
                            hsbLogGraph.Enabled = True
                        Else
                            hsbLogGraph.Enabled = False
                        End If

                        ' The vertical bar follows series 0 only. Its Value is measured from the
                        ' top end, so a higher Y window gives a smaller Value. Example: default
                        ' 0..100, zoom 20..50 gives LargeChange 30 and Value 100-30+1-20+0 = 51.
                        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
                            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
                            vsbLogGraph.SmallChange = vsbLogGraph.LargeChange / 10
                            vsbLogGraph.Minimum = m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Maximum = m_Graph.PointDatas(0).DefMaxY
                            vsbLogGraph.Value = vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - m_Graph.PointDatas(0).MinY + m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Enabled = True
                        Else
                            vsbLogGraph.Enabled = False
                        End If
                        ' The repaint draws the graph with the new ranges and removes the
                        ' selection box.
                        sender.Refresh()
                    End If
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '00/10/21
    Private Sub picLogGraph_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles picLogGraph.Layout
        ' Any layout change of the picture box repaints the graph so it fits the new size.
        sender.Refresh()
    End Sub

    '01/01/31
    Private Sub btnLeftRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftRight.Click
        ' The container is hidden while docking changes so intermediate layouts are not drawn.
        pnlListAndGraph.Visible = False
        pnlList.Dock = DockStyle.Left
        ' The list takes half the container width; the splitter then lets the user move the
        ' boundary.
        pnlList.Width = pnlListAndGraph.Width / 2
        splGraph.Dock = DockStyle.Left
        pnlGraph.Dock = DockStyle.Fill
        ' WinForms docks controls from the back of the z-order forward, so sending the list back
        ' last docks it first at the left edge, with the splitter beside it and the graph filling
        ' the rest.
        splGraph.SendToBack()
        pnlList.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    '01/01/31
    Private Sub btnRightLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightLeft.Click
        ' Mirror of the left/right layout: the graph is sent back last, so it takes the left half
        ' and the list fills the remainder.
        pnlListAndGraph.Visible = False
        pnlGraph.Dock = DockStyle.Left
        pnlGraph.Width = pnlListAndGraph.Width / 2
        splGraph.Dock = DockStyle.Left
        pnlList.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlGraph.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    '01/01/31
    Private Sub btnUpDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpDown.Click
        ' Same sequence with top docking: the list takes the upper half, the splitter sits below
        ' it, and the graph fills the rest.
        pnlListAndGraph.Visible = False
        pnlList.Dock = DockStyle.Top
        pnlList.Height = pnlListAndGraph.Height / 2
        splGraph.Dock = DockStyle.Top
        pnlGraph.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlList.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    '01/01/31
    Private Sub btnDownUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownUp.Click
        ' Same top docking as above, with the graph in the upper half and the list below it.
        pnlListAndGraph.Visible = False
        pnlGraph.Dock = DockStyle.Top
        pnlGraph.Height = pnlListAndGraph.Height / 2
        splGraph.Dock = DockStyle.Top
        pnlList.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlGraph.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' Any series checkbox repaints the graph so series are shown or hidden at once.
    ''' </summary>
    Private Sub chkData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkData1.CheckedChanged, chkData2.CheckedChanged, chkData3.CheckedChanged, chkData0.CheckedChanged, chkData4.CheckedChanged, chkData5.CheckedChanged
        Me.picLogGraph.Refresh()
    End Sub

    ''' <summary>
    ''' Resets the X range and every series' Y range to the defaults and disables both scroll bars.
    ''' Old values are not touched, so a later Previous swaps to the range saved by the last zoom.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Try
            m_Graph.MinX = m_Graph.DefMinX
            m_Graph.MaxX = m_Graph.DefMaxX
            For Each WorkData As General.Graph.PointData In m_Graph.PointDatas
                WorkData.MinY = WorkData.DefMinY
                WorkData.MaxY = WorkData.DefMaxY
            Next
            hsbLogGraph.Enabled = False
            vsbLogGraph.Enabled = False
            Me.picLogGraph.Refresh()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Try
            DrawPreviousGraph()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps current and Old values instead of copying them, so a second call returns to the view
    ''' before the first. Scroll-bar Minimum and Maximum are not changed here and keep the values
    ''' set by the last zoom.
    ''' </summary>
    Public Sub DrawPreviousGraph()
        Dim lMin As Integer
        Dim lMax As Integer
        Dim lValX As Integer
        Dim lValY As Integer

        ' プロット データを元に戻す
        ' プロットエリアを拡大、縮小した場合にOldデータに
        ' また戻せるように現在のデータをOldデータに保存しておく
        Dim WorkData As General.Graph.PointData
        ' Each series swaps its Y range with the saved one through the lMin/lMax temporaries.
        For Each WorkData In m_Graph.PointDatas
            lMin = WorkData.MinY
            lMax = WorkData.MaxY
            WorkData.MinY = WorkData.OldMinY
            WorkData.MaxY = WorkData.OldMaxY
            WorkData.OldMinY = lMin
            WorkData.OldMaxY = lMax
        Next
        lMin = m_Graph.MinX
        lMax = m_Graph.MaxX
        m_Graph.MinX = m_Graph.OldMinX
        m_Graph.MaxX = m_Graph.OldMaxX
        m_Graph.OldMinX = lMin
        m_Graph.OldMaxX = lMax
        ' Scroll positions are swapped the same way, so the bars match the restored ranges.
        lValX = hsbLogGraph.Value
        lValY = vsbLogGraph.Value
        hsbLogGraph.Value = m_Graph.OldValX
        vsbLogGraph.Value = m_Graph.OldValY
        m_Graph.OldValX = lValX
        m_Graph.OldValY = lValY

        ' Same enable rule as in MouseUp, but only the thumb size and step are recomputed.
        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
            hsbLogGraph.SmallChange = hsbLogGraph.LargeChange / 10
            hsbLogGraph.Enabled = True
        Else
            hsbLogGraph.Enabled = False
        End If

        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
            vsbLogGraph.SmallChange = vsbLogGraph.LargeChange / 10
            vsbLogGraph.Enabled = True
        Else
            vsbLogGraph.Enabled = False
        End If
        picLogGraph.Refresh()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            ' メッセージを表示 '05/02/03
            '処理を続行してもよろしいですか?
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message037")
            ' Cancel in the confirmation dialog stops before anything is printed.
            If MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If
            '00/10/21
            Dim sPrinter As String
            ' If the configured printer is not installed, sPrinter stays empty and PrinterName is
            ' left unset, so the system default printer is used.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) Then
                sPrinter = g_Setting.Printer
            Else
                sPrinter = ""
            End If
            ' Tab-separated log text is built for both modes and held in the m_SRforPrint field,
            ' where the page handlers can read it.
            Dim wMemoryStream As MemoryStream = MakeLogStream(vbTab)
            m_SRforPrint = New StreamReader(wMemoryStream)
            If rdoList.Checked Then
                Dim wPD As New PrintDocument
                If sPrinter <> "" Then
                    wPD.PrinterSettings.PrinterName = sPrinter
                End If
                ' 初期設定:ヘッダー/フッタ出力しない為
                ' 用紙下余白絶対値は適当83(1/100インチ)にしておく)
                wPD.DefaultPageSettings.Margins.Left = 10
                wPD.DefaultPageSettings.Margins.Right = 10
                wPD.DefaultPageSettings.Margins.Top = 40
                wPD.DefaultPageSettings.Margins.Bottom = 80
                wPD.DefaultPageSettings.Landscape = False
                ' The page counter is reset to 1 for each list print job; the graph branch does
                ' not reset it.
                m_CountPage = 1
                ' ドキュメント名の設定
                wPD.DocumentName = Application.ProductName
                ' Print() raises PrintPage on this thread, once per page, until the handler
                ' reports that no more pages follow.
                AddHandler wPD.PrintPage, AddressOf pdcList_Print
                ' 印刷処理の開始
                Try
                    wPD.Print()
                Catch exn As System.ComponentModel.Win32Exception
                    Debug.WriteLine(exn.ErrorCode)
                End Try
            Else
                ' Same setup as the list branch, but orientation is left at the printer's default
                ' and pages go to pdcGraph_Print.
                Dim wPD As New PrintDocument
                If sPrinter <> "" Then
                    wPD.PrinterSettings.PrinterName = sPrinter
                End If
                ' 初期設定:ヘッダー/フッタ出力しない為
                ' 用紙下余白絶対値は適当83(1/100インチ)にしておく)
                wPD.DefaultPageSettings.Margins.Left = 10
                wPD.DefaultPageSettings.Margins.Right = 10
                wPD.DefaultPageSettings.Margins.Top = 40
                wPD.DefaultPageSettings.Margins.Bottom = 80
                AddHandler wPD.PrintPage, AddressOf pdcGraph_Print
                ' 印刷処理の開始
                Try
                    wPD.Print()
                Catch exn As System.ComponentModel.Win32Exception
                    Debug.WriteLine(exn.ErrorCode)
                End Try
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' The radio button decides the output: the list as delimited text, or the graph as a
            ' bitmap.
            If rdoList.Checked Then


                Dim wSaveFileDialog1 As New SaveFileDialog()
                wSaveFileDialog1.FileName = "Sample.csv"
                wSaveFileDialog1.OverwritePrompt = True
                wSaveFileDialog1.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"

                If wSaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                ' The same text builder as printing, but with separator() instead of a tab, so the
                ' file uses the configured delimiter.
                Dim wMemoryStream As MemoryStream = MakeLogStream(separator())
                Dim wStreamReader As StreamReader = New StreamReader(wMemoryStream)
                Dim wText As String = wStreamReader.ReadToEnd
                wStreamReader.Close()
                ' FileMode.Create replaces an existing file; the dialog has already asked for
                ' overwrite confirmation.
                Dim wFileStream As New FileStream(wSaveFileDialog1.FileName, FileMode.Create)
                ' Encoding.Default writes in the system's ANSI code page, not UTF-8.
                Dim wStreamWriter As New StreamWriter(wFileStream, System.Text.Encoding.Default)
                wStreamWriter.Write(wText)
                wStreamWriter.Close()
            Else
                Dim wSaveFileDialog1 As New SaveFileDialog()
                wSaveFileDialog1.FileName = "Sample.bmp"
                wSaveFileDialog1.OverwritePrompt = True
                wSaveFileDialog1.Filter = "Bitmap files (*.bmp)|*.bmp|All files (*.*)|*.*"
                If wSaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                ' The graph is drawn into an off-screen bitmap the same size as the picture box,
                ' so the image matches the view.
                Dim wBitmap As Bitmap = New Bitmap(Me.picLogGraph.Width, Me.picLogGraph.Height)
                Dim wGraph As Graphics = Graphics.FromImage(wBitmap)
                wGraph.Clear(Me.picLogGraph.BackColor)
                ' m_Graph's Graphics, Height and Width are switched to the bitmap before DrawGraph
                ' runs, so it draws onto the bitmap rather than the screen.
                m_Graph.Graphics = wGraph
                m_Graph.Height = Me.picLogGraph.Height
                m_Graph.Width = Me.picLogGraph.Width
                DrawGraph(False)
                wBitmap.Save(wSaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '処理できないエラーまたは未定義のエラーが発生しました。
            Dim sMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
