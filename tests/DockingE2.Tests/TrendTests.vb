' Tests the trend window against a log built on disk. SetUp points the global g_Setting at a temp
' folder, creates the log database, and inserts one log header and one interval event. It fills
' the null columns, writes a binary .Dat file of ten readings, and then shows frmTrend with the
' log's identifying properties. The tests read controls and private members by reflection and
' raise mouse and scroll events through the controls' protected On… methods. TearDown disposes the
' form, restores the saved g_Setting and removes the folder.
Imports System.IO
Imports System.Reflection
Imports System.Linq
Imports DockingE2

''' <summary>The trend window (issue 13): frmTrend on an interval log of ten readings and one alarm event.</summary>
<TestFixture>
Public Class TrendTests

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private Const Serial As String = "TR0002"
    Private ReadOnly Start As Date = #5/3/2024 8:00:00 AM#
    Private m_Dir As String
    Private m_OldSetting As Setting
    Private m_Trend As frmTrend

    ''' <summary>A GX-2012 interval log with a CH4 channel: readings 10, 20 … 100 %LEL a minute apart, an alarm at 08:04:30.</summary>
    <SetUp>
    Public Sub OpenTheTrendOfALog()
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        ' The global is saved here and restored in TearDown, so later tests get the original
        ' settings back.
        m_OldSetting = g_Setting
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
        db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, NAMES, TYPES, MODEL, SERIALNO, USERID, STATIONID, DATES, [LAST], [INTERVAL], DCOUNT, FOLDERID," &
                      " GAS1NAME, GAS1FULL, GAS1UNIT, GAS1DESIT, GAS1POINT, GAS1ENABLE) VALUES (1, 'INT0002', 1, 'GX-2012', '" & Serial & "', 'USER-01', 'STATION-01'," &
                      " #2024/05/03 08:00:00#, #2024/05/03 08:09:00#, 60, 10, '1', 'CH4', 100, '%LEL', 1, 0, True)")
        ' A download fills every column of the other channels too: numbers 0, texts empty.
        Dim cols As New List(Of String)
        Dim dr As System.Data.Common.DbDataReader = db.SelectSql("SELECT name, type FROM pragma_table_info('LOG_HEAD') WHERE type <> 'DATETIME'")
        While dr.Read()
            ' A TEXT column X becomes "[X] = IFNULL([X], '')" and any other column gets 0 instead,
            ' so only nulls are replaced.
            cols.Add("[" & dr.GetString(0) & "] = IFNULL([" & dr.GetString(0) & "], " & If(dr.GetString(1) = "TEXT", "''", "0") & ")")
        End While
        dr.Close()
        db.ExecuteSql("UPDATE LOG_HEAD SET " & String.Join(", ", cols))
        ' The event lies 270 seconds after the first reading. Gas 1 carries -150 and the other
        ' five -101.
        db.ExecuteSql("INSERT INTO INTERVAL_EVENT (SEQNO, RELNO, DATETIMES, GAS1EVENT, GAS2EVENT, GAS3EVENT, GAS4EVENT, GAS5EVENT, GAS6EVENT)" &
                      " VALUES (1, 1, #2024/05/03 08:04:30#, -150, -101, -101, -101, -101, -101)")
        db.Disconnect()
        ' The path is built with backslashes and then converted to the platform separator, so it
        ' also works where the separator is "/".
        Dim dat As String = (g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & Serial & "\" & g_ClsOther.SwitchRL("1") & "\INT0002.Dat").Replace("\", Path.DirectorySeparatorChar)
        Directory.CreateDirectory(Path.GetDirectoryName(dat))
        ' Each record is a Double OLE date followed by six Singles, and only gas 1 is non-zero.
        ' For i = 0 the record is the start time and 10; for i = 9 it is start plus 9 minutes and
        ' 100.
        Using w As New BinaryWriter(File.Create(dat))
            For i As Integer = 0 To 9
                w.Write(Start.AddMinutes(i).ToOADate())
                For g As Integer = 0 To 5
                    w.Write(If(g = 0, CSng(10 * (i + 1)), 0.0F))
                Next
            Next
        End Using
        ' as frmLog opens it for the selected log
        m_Trend = New frmTrend()
        m_Trend.LogID = 1
        m_Trend.LogSerialNo = Serial
        m_Trend.LogSamID = "INT0002"
        m_Trend.LogModel = "GX-2012"
        m_Trend.LogType = 0
        m_Trend.LogSamDate = Start
        ' The serial is typed into the header user control's text box before Show, as the log
        ' window does.
        Ctl(Of TextBox)(Ctl(Of Object)("lhdHeader"), "txtSerialNo").Text = Serial
        m_Trend.Show()
        ' Lets the load and paint messages run so that the list and graph are filled before the
        ' tests look at them.
        Pump()
    End Sub

    <TearDown>
    Public Sub CloseTheTrend()
        m_Trend.Dispose()
        g_Setting = m_OldSetting
        ' An IOException on delete is ignored so that cleanup cannot fail the test; the folder may
        ' then stay behind.
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
    End Sub

    Private Function Ctl(Of T)(ByVal name As String) As T
        Return Ctl(Of T)(m_Trend, name)
    End Function

    ''' <summary>A control of a form (the designer's Friend WithEvents property).</summary>
    Private Shared Function Ctl(Of T)(ByVal form As Object, ByVal name As String) As T
        ' Designer controls are properties; a wrong name makes GetProperty return Nothing, and
        ' GetValue then throws.
        Return CType(form.GetType().GetProperty(name, Flags).GetValue(form), T)
    End Function

    ''' <summary>Raises a control's event as the user would (its protected On… method).</summary>
    Private Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        ' The lookup matches the exact runtime type of e, so a MouseEventArgs selects
        ' OnMouseDown(MouseEventArgs) and not an overload taking EventArgs.
        target.GetType().GetMethod(method, Flags, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

    Private ReadOnly Property Graph As General.Graph
        Get
            Return CType(GetType(frmTrend).GetField("m_Graph", Flags).GetValue(m_Trend), General.Graph)
        End Get
    End Property

    Private Function Rows() As String()
        ' Each row becomes the time subitem, a space, and the trimmed value subitem, for example
        ' the start time followed by " 10%LEL".
        Return Ctl(Of ListView)("lvwLogList").Items.Cast(Of ListViewItem)().Select(Function(r) r.SubItems(1).Text & " " & r.SubItems(2).Text.Trim()).ToArray()
    End Function

    ''' <summary>The log's readings and its event are listed in time order and drawn; a drag zooms, the scroll bar moves the zoomed range.</summary>
    <Test>
    Public Sub TheTrendOfTheSelectedLogIsDrawnZoomedAndScrolled()
        Assert.IsTrue(m_Trend.Visible, "the window closed on loading the log")
        Dim r() As String = Rows()
        ' The list holds ten readings plus one event, so 11 rows.
        Assert.AreEqual(11, r.Length)
        Assert.AreEqual(Format(Start, "G") & " 10%LEL", r(0))
        Assert.AreEqual(Format(Start.AddMinutes(9), "G") & " 100%LEL", r(10))
        ' The event at 270 seconds falls after the readings at 0 to 4 minutes, so it sorts to
        ' index 5.
        StringAssert.StartsWith(Format(Start.AddSeconds(270), "G"), r(5))

        Dim pic As PictureBox = Ctl(Of PictureBox)("picLogGraph")
        Dim g As General.Graph = Graph
        ' the CH4 line in its trend colour across the plot
        Dim red As Integer = 0
        Using bmp As New Bitmap(pic.Width, pic.Height)
            pic.DrawToBitmap(bmp, New Rectangle(0, 0, pic.Width, pic.Height))
            ' Only the plot's interior inside the margins is scanned. Pixels are counted that
            ' exactly match the trend colour of gas 1.
            For x As Integer = g.MarginLeft + 1 To bmp.Width - g.MarginRight - 1
                For y As Integer = g.MarginTop + 1 To bmp.Height - g.MarginBottom - 1
                    If bmp.GetPixel(x, y).ToArgb() = g_Setting.TrendColor1.ToArgb() Then red += 1
                Next
            Next
        End Using
        ' At least a quarter of the picture's width in matching pixels counts as a drawn line.
        Assert.Greater(red, pic.Width \ 4)
        Dim hsb As HScrollBar = Ctl(Of HScrollBar)("hsbLogGraph")
        ' The drag runs from a quarter in from the left plot edge to a quarter in from the right.
        ' With width 600 and margins 50 and 50, that is 175 to 425, from near the top of the plot
        ' to near its bottom.
        Dim x1 As Integer = g.MarginLeft + (pic.Width - g.MarginLeft - g.MarginRight) \ 4
        Dim x2 As Integer = pic.Width - g.MarginRight - (pic.Width - g.MarginLeft - g.MarginRight) \ 4
        Raise(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x1, g.MarginTop + 10, 0))
        Raise(pic, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x2, pic.Height - g.MarginBottom - 10, 0))
        Raise(pic, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x2, pic.Height - g.MarginBottom - 10, 0))
        Assert.IsTrue(hsb.Enabled, "no zoom")
        ' After the zoom the scroll bar mirrors the graph: its range is the full X range, its
        ' value is the zoom start, and its LargeChange is the zoom width.
        Assert.AreEqual(New Integer() {g.DefMinX, g.DefMaxX, g.MinX, g.MaxX - g.MinX}, New Integer() {hsb.Minimum, hsb.Maximum, hsb.Value, hsb.LargeChange})
        Assert.Greater(g.MinX, g.DefMinX)

        Dim width As Integer = g.MaxX - g.MinX
        ' Scrolling to the minimum must shift the window to the left edge while keeping its width.
        Raise(hsb, "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, hsb.Minimum))
        Assert.AreEqual(New Integer() {g.DefMinX, g.DefMinX + width}, New Integer() {g.MinX, g.MaxX})
    End Sub

    ''' <summary>The CSV the list is saved as (past the file dialog): header, sensor table, then the list.</summary>
    <Test>
    Public Sub TheListIsSavedAsCsv()
        Dim sep As String = separator()
        ' MakeLogStream is invoked as the save would call it. Splitting with
        ' StringSplitOptions.None keeps empty entries, so the text after the last line break also
        ' counts.
        Dim csv() As String = New StreamReader(CType(GetType(frmTrend).GetMethod("MakeLogStream", Flags).Invoke(m_Trend, New Object() {sep}), Stream)).ReadToEnd().Split(New String() {vbNewLine}, StringSplitOptions.None)
        StringAssert.StartsWith("GX-2012 ", csv(0))
        Assert.AreEqual(Ctl(Of Label)(Ctl(Of Object)("lhdHeader"), "lblSerialNo").Text & sep & Serial, csv(3))
        ' The list section starts at the line that equals the list's column titles joined by the
        ' separator.
        Dim list As Integer = Array.IndexOf(csv, String.Join(sep, Ctl(Of ListView)("lvwLogList").Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text)))
        Assert.Greater(list, 3, "no list columns")
        Assert.AreEqual("1" & sep & Format(Start, "G") & sep & "10%LEL", csv(list + 1))
        ' The header line plus 11 data rows and one closing entry gives an index of list + 12 for
        ' the last line, hence a length of list + 13.
        Assert.AreEqual(list + 13, csv.Length, "11 rows and the closing line")
    End Sub

    ''' <summary>Only events: the list keeps the alarm row alone, and all rows come back when unchecked.</summary>
    <Test>
    Public Sub OnlyEventsListsTheEventRows()
        ' Pump lets the CheckedChanged handling refill the list before the rows are read.
        Ctl(Of CheckBox)("chkOnlyEvent").Checked = True
        Pump()
        Dim r() As String = Rows()
        Assert.AreEqual(1, r.Length)
        StringAssert.StartsWith(Format(Start.AddSeconds(270), "G"), r(0))
        Ctl(Of CheckBox)("chkOnlyEvent").Checked = False
        Pump()
        Assert.AreEqual(11, Rows().Length)
    End Sub
End Class
