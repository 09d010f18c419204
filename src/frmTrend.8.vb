Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by the GX-2012 / Gas Tracer list code (CopyLogDataFromGraphClsToListView): 2 puts the
    ''' fifth channel's event into the first channel cell. Nothing in the program sets it.
    ''' </summary>
    Private EventType As Integer

    ''' <summary>
    ''' Prints the report header that MakeLogStream wrote after the title: the lines up to the blank
    ''' line before the log list (log information, then the sensor table, its cells spread evenly
    ''' over the width), one row each from row cnt_r on, with a rule under the first line and a
    ''' thick rule at the end. cnt_r ends past it.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As PrintPageEventArgs, ByVal sep As String)
        Dim dtFont As New Font(SystemInformation.MenuFont.Name, 7)
        Dim brs As New SolidBrush(Color.Black)
        Dim lineHeight As Integer = dtFont.GetHeight(e.Graphics) + 2
        Dim yPos As Integer
        Dim s As String
        Dim cols() As String
        Dim first As Boolean = True

        s = m_SRforPrint.ReadLine
        Do Until s = ""
            yPos = e.MarginBounds.Top + cnt_r * lineHeight
            cols = Split(s, sep)
            For c As Integer = 0 To cols.Length - 1
                If cols.Length = 2 And c = 1 Then
                    e.Graphics.DrawString(cols(c), dtFont, brs, e.MarginBounds.Left + 300, yPos)
                Else
                    e.Graphics.DrawString(cols(c), dtFont, brs, e.MarginBounds.Left + c * e.MarginBounds.Width \ cols.Length, yPos)
                End If
            Next
            cnt_r += 1
            If first Then
                e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, yPos + dtFont.GetHeight(e.Graphics), e.MarginBounds.Right, yPos + dtFont.GetHeight(e.Graphics))
                first = False
            End If
            s = m_SRforPrint.ReadLine
        Loop
        yPos = e.MarginBounds.Top + cnt_r * lineHeight
        e.Graphics.DrawLine(New Pen(Color.Black, 2), e.MarginBounds.Left, yPos, e.MarginBounds.Right, yPos)
        cnt_r += 1
    End Sub

    ''' <summary>The zoom box of a drag, drawn reversibly: drawing the same box again removes it.</summary>
    Private Sub DrawZoomFrame(ByVal ctl As Control, ByVal p1 As Point, ByVal p2 As Point)
        ControlPaint.DrawReversibleFrame(ctl.RectangleToScreen(System.Drawing.Rectangle.FromLTRB(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), _
                                         Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y))), Color.White, FrameStyle.Thick)
    End Sub

    Private Sub frmTrend_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        If Me.Owner IsNot Nothing Then Me.Owner.RemoveOwnedForm(Me)
        Me.Dispose()
    End Sub

    ''' <summary>Shows or hides the log header.</summary>
    Private Sub btnHeader_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHeader.Click
        pnlHeader.Visible = Not pnlHeader.Visible
        splHeader.Visible = pnlHeader.Visible
    End Sub

    ''' <summary>Event markers on the graph.</summary>
    Private Sub chkEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEvent.CheckedChanged
        If m_DoNotExec Then Exit Sub
        picLogGraph.Refresh()
    End Sub

    ''' <summary>The list shows only the event rows, or all rows.</summary>
    Private Sub chkOnlyEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOnlyEvent.CheckedChanged
        If m_DoNotExec Then Exit Sub
        CopyLogDataFromGraphClsToListView()
        picLogGraph.Refresh()
    End Sub

    ''' <summary>The graph cursor follows the selected row.</summary>
    Private Sub lvwLogList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwLogList.SelectedIndexChanged
        picLogGraph.Refresh()
    End Sub

    ''' <summary>Moves the zoomed X range: the bar's value is MinX, its LargeChange the visible width.</summary>
    Private Sub hsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbLogGraph.Scroll
        Dim width As Integer = m_Graph.MaxX - m_Graph.MinX
        m_Graph.MinX = e.NewValue
        m_Graph.MaxX = e.NewValue + width
        picLogGraph.Refresh()
    End Sub

    ''' <summary>
    ''' Moves the zoomed Y ranges. The bar follows series 0, mirrored (value Maximum - LargeChange + 1
    ''' is the bottom); every zoomed series moves by the same part of its full range.
    ''' </summary>
    Private Sub vsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vsbLogGraph.Scroll
        Dim first As General.Graph.PointData = m_Graph.PointDatas(0)
        Dim shift As Double = (vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - e.NewValue + first.DefMinY - first.MinY) / (first.DefMaxY - first.DefMinY)
        For Each WorkData As General.Graph.PointData In m_Graph.PointDatas
            If WorkData.Caption <> "" Then
                Dim d As Integer = CInt(shift * (WorkData.DefMaxY - WorkData.DefMinY))
                WorkData.MinY += d
                WorkData.MaxY += d
            End If
        Next
        picLogGraph.Refresh()
    End Sub

End Class
