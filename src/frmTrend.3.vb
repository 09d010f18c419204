' Fills the log list and paints the trend graph for one loaded log, both from the shared m_Graph
' data, the m_LogModel and m_LogType settings, and the series check boxes.
' CopyLogDataFromGraphClsToListView builds one row per data index and stores that index in an
' extra, header-less last cell of each row. DrawGraph reads that cell back from the selected row
' to place the red cursor. The list should therefore be filled before the graph is painted for the
' cursor to appear. Both methods open the log database only to look up the -182 entries in
' INTERVAL_EVENT, and they disconnect it in a Finally block.
Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "Declare"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the list's columns and rows from m_Graph: first a row-number column and a date
    ''' column, then one column for each enabled point within the model's point count. Each row then
    ''' gets one cell per enabled point and a trailing cell holding the raw data index i. DrawGraph
    ''' reads that trailing cell, so the row layout must stay one cell per column plus that extra
    ''' cell. BeginUpdate stops the control from repainting while rows are added one at a time.
    ''' </summary>
    Private Sub CopyLogDataFromGraphClsToListView()
        Dim i As Integer
        Dim j As Integer
        Dim displayNumberOfPoint As Integer

        lvwLogList.BeginUpdate()

        lvwLogList.Columns.Clear()

        lvwLogList.Items.Clear()

        ' Sets how many PointDatas entries become columns: all of them for the first model group,
        ' 1 or 2 or 4 for the others, and 4 otherwise. For example, the 2-point model loops over
        ' PointDatas(0) and (1) only. PointDatas must hold at least that many entries, or Item(i -
        ' 1) fails.
        If (m_LogModel = "EAGLE2") Or (m_LogModel = "GX-3R") Or (m_LogModel = "GX-3R Pro") Then
            displayNumberOfPoint = m_Graph.PointDatas.Count
        ElseIf (m_LogModel = "GP-03") Or (m_LogModel = "HS-03") Or (m_LogModel = "CO-03") Or (m_LogModel = "OX-03") Then
            displayNumberOfPoint = 1
        ElseIf (m_LogModel = "CX-2") Then
            displayNumberOfPoint = 2
        ElseIf (m_LogModel = "GX-2009") Then
            displayNumberOfPoint = 4
        Else
            displayNumberOfPoint = 4
        End If

        ' Column headers come from the message table, so their text follows the application's
        ' language resources.
        lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 40, HorizontalAlignment.Right)

        lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String122"), 160, HorizontalAlignment.Left)

        For i = 1 To displayNumberOfPoint
            If m_Graph.PointDatas.Item(i - 1).Enable Then

                ' For the two models in this test, a point captioned "Temperature" gets a bare
                ' caption header. Every other point gets "Caption(FullScale Unit)", with the full
                ' scale formatted by the point's own gas value format.
                If Not (((m_LogModel = "GX-3R") Or (m_LogModel = "GX-3R Pro")) AndAlso (m_Graph.PointDatas.Item(i - 1).Caption = "Temperature")) Then
                    lvwLogList.Columns.Add(m_Graph.PointDatas.Item(i - 1).Caption & _
                                           "(" & Format(m_Graph.PointDatas.Item(i - 1).FullScale, _
                                                        g_ClsOther.GasValueFormat(CInt(m_Graph.PointDatas.Item(i - 1).Point))) & _
                                                        m_Graph.PointDatas.Item(i - 1).Unit & ")", _
                                           80, _
                                           HorizontalAlignment.Center)
                Else
                    lvwLogList.Columns.Add(m_Graph.PointDatas.Item(i - 1).Caption, _
                                           80, _
                                           HorizontalAlignment.Center)
                End If

            End If
        Next

        ' The connection is used only to read COMMONDATA for -182 cells. The Finally block
        ' disconnects it even when filling fails partway.
        Dim logDataBase As General.OleDbCon = Nothing
        Try
            logDataBase = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            Dim logData As DockingE2.General.Graph.PointDataCollection

            ' logData refers to the same collection as m_Graph.PointDatas. It is only a shorter
            ' name for the cell loop below.
            logData = m_Graph.PointDatas

            Dim displayIndex As Integer
            Dim pointIndex As Integer
            ' displayIndex is the 1-based row number shown in the first column. It advances only
            ' when a row is kept, so displayIndex - 1 is always the zero-based position of the
            ' current row in lvwLogList.Items.
            Dim selectedIndex As Integer

            displayIndex = 1
            selectedIndex = -1

            Dim SENSORTPE As Integer

            Dim tmpItem As ListViewItem
            Dim tmpValue As Single
            Dim tmpStr As String


            tmpStr = ""
            SENSORTPE = 0

            j = 0

            ' SENSORTPE is set once here, not per row. After that it changes only when a cell
            ' value is exactly -173, -174 or -175, so such a value keeps affecting unit text for
            ' all later cells and rows.
            If (m_LogType = 1) Then
                SENSORTPE = m_CurrentGraphUnit
            Else
                SENSORTPE = -173
            End If

            For i = 0 To m_Graph.DataUBound
                ' With chkOnlyEvent checked, rows whose DataType is 0 are skipped entirely and get
                ' no row number. Only rows with a non-zero DataType are listed.
                If chkOnlyEvent.Checked And (m_Graph.DataType(i) = 0) Then
                Else
                    tmpItem = lvwLogList.Items.Add(displayIndex)

                    tmpItem.SubItems.Add(Format(m_Graph.DataDate(i), "G"))

                    ' The row whose date equals the header's date text is painted red and
                    ' remembered for selection. If several rows match, the last one wins. This
                    ' applies only when m_LogType is 1.
                    If (m_LogType = 1) AndAlso m_Graph.DataDate(i) = lhdHeader.txtDateTime.Text Then
                        tmpItem.BackColor = Color.Red
                        selectedIndex = displayIndex - 1
                    End If

                    For pointIndex = 1 To displayNumberOfPoint
                        If logData(pointIndex - 1).Enable Then
                            ' Stored Y values are scaled by DataMagnification. With a
                            ' magnification of 10, a raw 500 becomes 50, and a raw -1000 becomes
                            ' the -100 marker.
                            tmpValue = logData(pointIndex - 1).DataY(i) / m_Graph.DataMagnification

                            ' Log type 0 lets each cell keep its own BackColor, which the event
                            ' colouring below needs. For log type 1, the row style applies to all
                            ' cells, so the red highlight covers the whole row.
                            If m_LogType = 0 Then
                                tmpItem.UseItemStyleForSubItems = False
                            End If

                            Dim isOutOfScope As Boolean = False
                            Dim isEventFullScale As Boolean = False
                            ' Select Case takes the first matching case, so the exact values -173,
                            ' -174, -175 and -137 never reach "Is < -101". For example, -182 or
                            ' -150 set isEventFullScale, while -137 with g_DevEnv set sets neither
                            ' flag. -100 matches no case.
                            Select Case tmpValue
                                Case -173
                                    SENSORTPE = -173
                                    isOutOfScope = True
                                Case -174
                                    SENSORTPE = -174
                                    isOutOfScope = True
                                Case -175
                                    SENSORTPE = -175
                                    isOutOfScope = True
                                Case -137
                                    If Not g_DevEnv Then
                                        isOutOfScope = True
                                    End If
                                Case Is < -101
                                    isEventFullScale = True
                            End Select

                            ' Rows with DataType 0 are formatted as gas readings with units. Rows
                            ' with any other DataType are formatted as event cells with an event
                            ' colour.
                            If m_Graph.DataType(i) = 0 Then
                                ' For these two models, the first point's cell can show the fifth
                                ' point's value instead of its own. That happens when SENSORTPE is
                                ' -175, or for log type 1 when point 5 is enabled, the first value
                                ' is at or above its full scale, and point 5's value is above 0.
                                If (m_LogModel = "GX-2012") Or (m_LogModel = "Gas Tracer") Then
                                    Dim resetupdatePointData As Boolean = False
                                    If (m_LogType = 1) AndAlso (pointIndex = 1) AndAlso (logData(4).Enable) AndAlso (tmpValue >= logData(pointIndex - 1).FullScale) Then
                                        resetupdatePointData = True
                                    End If
                                    If ((pointIndex = 1) AndAlso (SENSORTPE = -175)) Or (resetupdatePointData And logData(4).DataY(i) > 0) Then
                                        tmpValue = logData(4).DataY(i) / m_Graph.DataMagnification
                                        ' The replacement value is formatted with the fifth
                                        ' point's full scale, ratio and units. tmpValue is
                                        ' overwritten, so UnitStr sees the fifth point's value
                                        ' too.
                                        tmpStr = g_ClsOther.CheckGasFullScale(g_ClsOther.GasValueAtFormat(tmpValue, logData(4).Point, -101, -101, -101, -101, "", False), _
                                                                              logData(4).FullScale, _
                                                                              0)
                                        ' A unit is appended only when the formatted text is
                                        ' numeric. Any non-numeric text returned by the formatters
                                        ' is shown without a unit.
                                        If IsNumeric(tmpStr) Then
                                            tmpStr = tmpStr _
                                                     & g_ClsOther.UnitStr(SENSORTPE, _
                                                                          logData(4).Ratio, _
                                                                          tmpValue, _
                                                                          logData(4).FullScale, _
                                                                          logData(4).IrHighUnit, _
                                                                          logData(4).Unit, _
                                                                          False)
                                        End If
                                    Else
                                        tmpStr = g_ClsOther.CheckGasFullScale(g_ClsOther.GasValueAtFormat(tmpValue, logData(pointIndex - 1).Point, -101, -101, -101, -101, "", False), _
                                                                              logData(pointIndex - 1).FullScale, _
                                                                              0)
                                        If IsNumeric(tmpStr) Then
                                            tmpStr = tmpStr & _
                                                     g_ClsOther.UnitStr(SENSORTPE, _
                                                                        logData(pointIndex - 1).Ratio, _
                                                                        tmpValue, _
                                                                        logData(pointIndex - 1).FullScale, _
                                                                        logData(pointIndex - 1).IrHighUnit, _
                                                                        logData(pointIndex - 1).Unit, _
                                                                        False)
                                        End If
                                    End If
                                Else
                                    ' This model uses catFS to combine full scale and ratio, plus
                                    ' its IrHigh settings, when formatting. For log type 0 it also
                                    ' runs the text through catData with the current SENSORTPE.
                                    If m_LogModel = "EAGLE2" Then
                                        tmpStr = g_ClsOther.GasValueAtFormat(tmpValue, _
                                                                             logData(pointIndex - 1).Point, _
                                                                             g_ClsOther.catFS(logData(pointIndex - 1).FullScale, logData(pointIndex - 1).Ratio), _
                                                                             logData(pointIndex - 1).IrHighChg, _
                                                                             logData(pointIndex - 1).IrHighPoint, _
                                                                             logData(pointIndex - 1).IrHighFS, _
                                                                             logData(pointIndex - 1).Caption, _
                                                                             False)
                                        If m_LogType = 0 Then
                                            tmpStr = g_ClsOther.catData(SENSORTPE, tmpStr, logData(pointIndex - 1).Ratio, True)
                                        End If
                                    Else
                                        ' All remaining models format against the point's full
                                        ' scale and then pass the text through MinusOverCheck with
                                        ' the point's UpperLimit.
                                        tmpStr = g_ClsOther.CheckGasFullScale(g_ClsOther.GasValueAtFormat(tmpValue, logData(pointIndex - 1).Point, -101, -101, -101, -101, "", False), _
                                                                              logData(pointIndex - 1).FullScale, _
                                                                              0)
                                        tmpStr = g_ClsOther.MinusOverCheck(tmpStr, logData(pointIndex - 1).UpperLimit)
                                    End If
                                    If IsNumeric(tmpStr) Then
                                        tmpStr = tmpStr & _
                                                 g_ClsOther.UnitStr(SENSORTPE, _
                                                                    logData(pointIndex - 1).Ratio, _
                                                                    tmpValue, _
                                                                    logData(pointIndex - 1).FullScale, _
                                                                    logData(pointIndex - 1).IrHighUnit, _
                                                                    logData(pointIndex - 1).Unit, _
                                                                    False)
                                    End If
                                End If
                                tmpItem.SubItems.Add(tmpStr)
                            Else
                                ' On non-zero DataType rows, -100 is shown as "-----". Those
                                ' dashes are what the empty-row check further down counts.
                                If tmpValue = -100 Then
                                    tmpItem.SubItems.Add("-----")
                                Else
                                    ' Because the two flags are never both set, this shows a value
                                    ' exactly when the cell is not one of the -173, -174, -175 or
                                    ' (outside g_DevEnv) -137 values. Those cells get dashes
                                    ' instead.
                                    If Not isOutOfScope Or isEventFullScale Then
                                        If tmpValue = -182 Then
                                            ' For -182 the cell text comes from
                                            ' INTERVAL_EVENT.COMMONDATA of the row with this data
                                            ' index's SEQNO, prefixed with "S ID Change:". Only
                                            ' the first returned row is read.
                                            Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                            sqlText = sqlText & _
                                                      " WHERE SEQNO = " & m_Graph.DataSEQNO(i)
                                            Dim dataReader As System.Data.Common.DbDataReader

                                            Dim tmpOwner As String

                                            dataReader = logDataBase.SelectSql(sqlText)
                                            dataReader.Read()
                                            tmpOwner = "S ID Change:" & dataReader.GetValue(0)
                                            dataReader.Close()
                                            tmpStr = tmpOwner
                                        Else
                                            tmpStr = g_ClsOther.GasValueAtFormat(tmpValue, 0, -101, -101, -101, -101, "", False)
                                        End If

                                        Dim tmpsubitem As ListViewItem.ListViewSubItem
                                        tmpsubitem = tmpItem.SubItems.Add(tmpStr)
                                        ' The colour depends on the event value. It is visible
                                        ' only for log type 0, where UseItemStyleForSubItems was
                                        ' turned off above.
                                        tmpsubitem.BackColor = g_ClsOther.EventColor(tmpValue)
                                    Else
                                        tmpItem.SubItems.Add("-----")
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' For these two models, point 5's value on a non-zero DataType row with
                    ' EventType 2 goes into column index 2, the first value column. It fills that
                    ' cell if the cell holds dashes; otherwise it starts a new row.
                    If (m_LogModel = "GX-2012") Or (m_LogModel = "Gas Tracer") Then
                        If logData(4).Enable Then
                            If Not (m_Graph.DataType(i) = 0) Then
                                tmpValue = logData(4).DataY(i) / m_Graph.DataMagnification

                                If tmpValue <> -100 Then
                                    tmpStr = g_ClsOther.GasValueAtFormat(tmpValue, 0, -101, -101, -101, -101, "", False)
                                    If EventType = 2 Then
                                        If tmpItem.SubItems(2).Text = "-----" Then
                                            tmpItem.SubItems(2).Text = tmpStr & " <" & logData(4).Unit & ">"
                                            tmpItem.SubItems(2).BackColor = g_ClsOther.EventColor(tmpValue)
                                        Else
                                            ' The current row is closed here with its data index.
                                            ' The new row repeats the same date and data index,
                                            ' shows point 5's value and fills the next three cells
                                            ' with dashes. This filler matches a layout of four
                                            ' value columns after the date.
                                            tmpItem.SubItems.Add(i)
                                            displayIndex += 1
                                            tmpItem = lvwLogList.Items.Add(displayIndex)

                                            tmpItem.SubItems.Add(Format(m_Graph.DataDate(i), "G"))

                                            tmpItem.UseItemStyleForSubItems = False
                                            tmpItem.SubItems.Add(tmpStr & " <" & logData(4).Unit & ">")
                                            tmpItem.SubItems.Add("-----")
                                            tmpItem.SubItems.Add("-----")
                                            tmpItem.SubItems.Add("-----")

                                        End If
                                        ' This colours SubItems(2) of whichever row is current:
                                        ' either the row just filled in place or the newly added
                                        ' row.
                                        tmpItem.SubItems.Item(2).BackColor = g_ClsOther.EventColor(tmpValue)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Counts dash cells from index 2 onward, skipping the row number and date. For
                    ' example, a row with number, date and three "-----" cells has 5 subitems and
                    ' a count of 3, equal to 5 - 2, so it counts as empty.
                    Dim FindEmptyValue As Integer = 0

                    For pointIndex = 2 To tmpItem.SubItems.Count - 1
                        If tmpItem.SubItems(pointIndex).Text = "-----" Then
                            FindEmptyValue = FindEmptyValue + 1
                        End If
                    Next pointIndex

                    ' For log type 0, a row whose every value cell is dashes is removed without
                    ' advancing displayIndex. Kept rows receive the data index i as the extra last
                    ' cell that DrawGraph uses for the cursor.
                    If (m_LogType = 0) And (FindEmptyValue = tmpItem.SubItems.Count - 2) Then
                        'If the data is "on the minute event" and other items do not have data, remove that blank row.
                        lvwLogList.Items.Remove(tmpItem)
                    Else
                        tmpItem.SubItems.Add(i)
                        displayIndex += 1
                    End If

                End If
            Next

            ' A width of -2 makes the ListView size each column to its header, with the last
            ' column filling the remaining space.
            For j = 0 To lvwLogList.Columns.Count - 1
                lvwLogList.Columns(j).Width = -2
            Next

            lvwLogList.EndUpdate()

            ' Selection is applied after EndUpdate, using the position recorded for the red row.
            If (selectedIndex > -1) Then
                lvwLogList.Items(selectedIndex).Selected = True
            End If

        Finally
            If (logDataBase IsNot Nothing) Then
                logDataBase.Disconnect()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Redraws the graph onto the picture box's own Graphics at its current size on every paint.
    ''' m_Graph must therefore receive the Graphics and size before DrawGraph runs.
    ''' </summary>
    Private Sub picLogGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picLogGraph.Paint
        Try
            m_Graph.Graphics = e.Graphics
            m_Graph.Height = sender.Height
            m_Graph.Width = sender.Width

            ' If drawing throws, the form falls back to a list-only view. The graph panel is
            ' hidden, the list takes the full width, and the graph option and layout buttons are
            ' disabled, so later paints stop drawing it.
            Try
                DrawGraph(False)
            Catch tmpErrEx As Exception
                pnlList.Width = pnlListAndGraph.Width
                pnlGraph.Visible = False

                rdoGraph.Enabled = False

                btnLeftRight.Enabled = False
                btnRightLeft.Enabled = False
                btnUpDown.Enabled = False
                btnDownUp.Enabled = False
            End Try
        Catch ex As Exception
            Dim tmpStr As String = ex.Message & vbCrLf & ex.StackTrace

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, tmpStr)

            Dim tmpMessage As String = g_ClsAppMessage.GetMessage("Message000")

            MessageBox.Show(tmpMessage, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the graph in layers so later items sit on top: dotted Y grid and labels, X labels,
    ''' frame, then series lines, header, footer, cursor and event labels. Only the series whose
    ''' check box is ticked are drawn, each in its configured trend colour. forPrint switches grid
    ''' and label pens from gray to black.
    ''' </summary>
    Private Sub DrawGraph(ByVal forPrint As Boolean)
        Dim pointIndex As Integer
        Dim drawIndex As Integer
        Dim tmpTitle As String
        Dim tmpDateStr As String

        If forPrint Then
            m_Graph.Pen.Color = Color.Black
        Else
            m_Graph.Pen.Color = Color.Gray
        End If
        m_Graph.Pen.DashStyle = Drawing2D.DashStyle.Dot
        m_Graph.DrawGraphYGraduation()
        m_Graph.Pen.DashStyle = Drawing2D.DashStyle.Solid

        ' Each ticked series draws its own Y-axis labels in its trend colour. The brush is reset
        ' to black afterwards so the X labels, header and footer are drawn in black.
        If chkData0.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor1

            m_Graph.DrawGraphYLabel(0)
        End If
        If chkData1.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor2
            m_Graph.DrawGraphYLabel(1)
        End If
        If chkData2.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor3
            m_Graph.DrawGraphYLabel(2)
        End If
        If chkData3.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor4
            m_Graph.DrawGraphYLabel(3)
        End If
        If chkData4.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor5
            m_Graph.DrawGraphYLabel(4)
        End If
        If chkData5.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor6
            m_Graph.DrawGraphYLabel(5)
        End If
        m_Graph.Brush.Color = Color.Black

        If forPrint Then
            m_Graph.Pen.Color = Color.Black
        Else
            m_Graph.Pen.Color = Color.Gray
        End If
        m_Graph.Pen.DashStyle = Drawing2D.DashStyle.Dot
        m_Graph.DrawGraphXLabel()
        m_Graph.Pen.DashStyle = Drawing2D.DashStyle.Solid

        m_Graph.DrawGraphFrameLine()

        ' Series lines use a width of 2 whether drawn for print or for screen. Pen.Width is then
        ' set back to 0 so later strokes use the thinnest line.
        If forPrint Then
            m_Graph.Pen.Width = 2
        Else
            m_Graph.Pen.Width = 2
        End If

        If chkData0.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor1
            m_Graph.DrawGraphLine(0)
        End If
        If chkData1.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor2
            m_Graph.DrawGraphLine(1)
        End If
        If chkData2.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor3
            m_Graph.DrawGraphLine(2)
        End If
        If chkData3.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor4
            m_Graph.DrawGraphLine(3)
        End If
        If chkData4.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor5
            m_Graph.DrawGraphLine(4)
        End If
        If chkData5.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor6
            m_Graph.DrawGraphLine(5)
        End If

        m_Graph.Pen.Width = 0

        tmpTitle = g_ClsAppMessage.GetMessage("String151")

        ' The title is the message-table caption, the serial number in parentheses, and then one
        ' of two labels chosen by m_LogType (0 or otherwise).
        tmpTitle = tmpTitle & " (" & m_LogSerialNo & ")"

        tmpTitle = tmpTitle & " - "

        If m_LogType = 0 Then
            tmpTitle = tmpTitle & g_ClsAppMessage.GetMessage("String152")
        Else
            tmpTitle = tmpTitle & g_ClsAppMessage.GetMessage("String153")
        End If

        m_Graph.DrawGraphHeader(tmpTitle)

        ' The footer spans the first and last entries of DataDate, formatted with the general date
        ' pattern.
        tmpDateStr = g_ClsAppMessage.GetMessage("String154")

        tmpDateStr = tmpDateStr & Format(m_Graph.DataDate(0), "G")

        tmpDateStr = tmpDateStr & " " & g_ClsAppMessage.GetMessage("String155") & " "

        tmpDateStr = tmpDateStr & Format(m_Graph.DataDate(m_Graph.DataDate.GetUpperBound(0)), "G")

        m_Graph.DrawGraphFooter(tmpDateStr)

        ' The cursor position is read from the selected row's cell at index Columns.Count, which
        ' is the data-index cell that CopyLogDataFromGraphClsToListView appends after the last
        ' column. For example, with 2 fixed and 3 point columns, cell 5 holds the data index.
        If (lvwLogList.SelectedItems.Count > 0) AndAlso (lvwLogList.SelectedItems(0).Tag = 0) Then
            drawIndex = lvwLogList.Columns.Count
            pointIndex = CInt(lvwLogList.SelectedItems(0).SubItems(drawIndex).Text)

            m_Graph.Pen.Color = Color.Red

            m_Graph.DrawCursor(pointIndex)
        End If

        ' Event labels are drawn only when chkEvent is ticked. The database connection opened here
        ' is used for -182 lookups and disconnected in Finally.
        If chkEvent.Checked Then
            Dim logDataBase As General.OleDbCon = Nothing
            Try
                logDataBase = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

                For pointIndex = 0 To m_Graph.DataUBound
                    ' Only data indexes with a non-zero DataType get event labels. Each ticked
                    ' series is checked at that index.
                    If Not (m_Graph.DataType(pointIndex) = 0) Then
                        Dim sEvent As String
                        Dim intEvent As Integer

                        If chkData0.Checked Then
                            drawIndex = 1

                            ' The quotient is stored in an Integer, so fractional results are
                            ' rounded to the nearest even integer. For example, a raw -1825 with a
                            ' magnification of 10 gives -182.5, which becomes -182 and triggers
                            ' the lookup below.
                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            ' The first series also skips -173, -174 and -175. The other five
                            ' series skip only -100.
                            If (intEvent <> -100) And (intEvent <> -173) And (intEvent <> -174) And (intEvent <> -175) Then
                                m_Graph.Brush.Color = g_Setting.TrendColor1

                                ' For -182 the label is the COMMONDATA text of the INTERVAL_EVENT
                                ' row with this index's SEQNO. Any other value is formatted as a
                                ' plain gas value.
                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                ' The label is drawn at this data index's X position in the series
                                ' colour set on the brush just above.
                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If

                        ' Series 2 to 6 repeat the same steps using PointDatas 1 to 5 and their
                        ' own trend colours.
                        If chkData1.Checked Then
                            drawIndex = 2

                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            If intEvent <> -100 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor2

                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If

                        If chkData2.Checked Then
                            drawIndex = 3

                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            If intEvent <> -100 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor3

                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If

                        If chkData3.Checked Then
                            drawIndex = 4

                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            If intEvent <> -100 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor4

                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If

                        If chkData4.Checked Then
                            drawIndex = 5

                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            If intEvent <> -100 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor5

                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If

                        If chkData5.Checked Then
                            drawIndex = 6

                            intEvent = m_Graph.PointDatas(drawIndex - 1).DataY(pointIndex) / m_Graph.DataMagnification

                            If intEvent <> -100 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor6

                                If intEvent = -182 Then
                                    Dim sqlText As String = "SELECT COMMONDATA FROM INTERVAL_EVENT"

                                    sqlText = sqlText & _
                                              " WHERE SEQNO = " & m_Graph.DataSEQNO(pointIndex)
                                    Dim dataReader As System.Data.Common.DbDataReader

                                    dataReader = logDataBase.SelectSql(sqlText)
                                    dataReader.Read()
                                    sEvent = dataReader.GetValue(0)
                                    dataReader.Close()
                                Else
                                    sEvent = g_ClsOther.GasValueAtFormat(intEvent, 0, -101, -101, -101, -101, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(pointIndex), 4, 6, sEvent, 0)
                            End If
                        End If
                    End If
                Next
            Finally
                ' Disconnecting in Finally releases the database even if a lookup or a draw call
                ' throws partway through the event loop.
                If (logDataBase IsNot Nothing) Then
                    logDataBase.Disconnect()
                End If
            End Try
        End If
    End Sub

#End Region

End Class
