' Draws a line chart onto a caller-supplied Graphics: a framed plot area, gridlines, axis labels,
' a header, a footer, event marks and a cursor. It can also turn pixel points back into data
' values. The caller first fills the shared state: Graphics, Width, Height, the margins, the
' per-entry arrays DataType, DataX and DataXLabel, MinX/MaxX, DataMagnification, and one PointData
' per series in PointDatas holding its Y range and DataY values. Each drawing method returns at
' once when the area inside the margins has no width or height, then resets the transform and
' rebuilds its own mapping from data units to pixels. Only entries whose DataType is 0 become
' plotted points, X gridlines and X labels. All series share MinX/MaxX for X, while each series
' scales Y by its own MinY/MaxY.
Namespace General
Public Class Graph
    Dim m_Graphics As System.Drawing.Graphics

    Dim m_Height, m_Width As Integer
    ''' <summary>
    ''' Margins are pixel gaps between the Width x Height canvas and the plot rectangle; the drawing
    ''' methods size the plot as Width - (MarginLeft + MarginRight) by Height - (MarginTop +
    ''' MarginBottom).
    ''' </summary>
    Dim m_MarginLeft As Integer = 40
    Dim m_MarginRight As Integer = 30
    Dim m_MarginTop As Integer
    Dim m_MarginBottom As Integer = 40
    Dim m_Font As New Font(System.Windows.Forms.SystemInformation.MenuFont, FontStyle.Regular)
    ''' <summary>
    ''' Used for all text and for DrawEvent's filled marks.
    ''' </summary>
    Dim m_Brush As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Width 0 draws one-pixel lines whatever the transform; this pen draws gridlines and data
    ''' lines, while ticks and the frame use their own black pens.
    ''' </summary>
    Dim m_Pen As New Pen(Color.Black, 0.0F)

    ''' <summary>
    ''' DrawGraphYLabel sets this to right alignment on every call, so Y labels end at the series'
    ''' label X position.
    ''' </summary>
    Dim m_StrFormatYLabel As New StringFormat()

    ''' <summary>
    ''' Divisor from stored integer values to shown values: with 10, a stored 255 is labelled 25.5.
    ''' DrawGraphLine also divides by it before its -200 and -101 comparisons.
    ''' </summary>
    Dim m_DataMagnification As Integer

    ''' <summary>
    ''' Data X range on screen; every X scale divides the plot width by MaxX - MinX, so the two must
    ''' differ.
    ''' </summary>
    Dim m_MinX As Integer = 0
    Dim m_MaxX As Integer = 0
    Dim m_DefMinX As Integer = 0
    Dim m_DefMaxX As Integer = 0
    Dim m_OldMinX As Integer = 0
    Dim m_OldMaxX As Integer = 0
    Dim m_OldValX As Integer = 0
    Dim m_OldValY As Integer = 0

    Dim m_DataDate() As System.DateTime
    ''' <summary>
    ''' Entries with value 0 are the ones plotted; assigning this array also sets DataUBound, so
    ''' DataX and DataXLabel need at least that many entries.
    ''' </summary>
    Dim m_DataType() As Integer          'DataTypeはMyDataUBoundまで設定する事‼
    ''' <summary>
    ''' X of each entry in data units, compared with MinX/MaxX and multiplied by the X scale; the
    ''' loops take these as rising.
    ''' </summary>
    Dim m_DataX() As Integer
    Dim m_DataXLabel() As String
    Dim m_DataSEQNO() As Integer         'DataSEQNOはMyDataUBoundまで設定する事‼
    ''' <summary>
    ''' Highest index of the data arrays, taken from DataType when it is assigned; the drawing loops
    ''' run from 0 to this value.
    ''' </summary>
    Dim m_DataUBound As Integer

    ''' <summary>
    ''' One entry per series; DrawGraphYGraduation uses entry 0, the other series methods take an
    ''' index.
    ''' </summary>
    Dim m_PointDatas As New PointDataCollection

    ''' <summary>
    ''' Settings and values of one series; the drawing methods read its Y range, DataY, label
    ''' position, caption, unit and digit setting.
    ''' </summary>
    Public Class PointData
        Dim m_SensorNo As Integer = 0
        ''' <summary>
        ''' Visible Y range in stored units; the Y scale is minus the plot height over MaxY - MinY,
        ''' so larger values sit higher.
        ''' </summary>
        Dim m_MinY As Integer = 0
        Dim m_MaxY As Integer = 0
        ''' <summary>
        ''' DefMaxY sets the Y tick step and is the ceiling DrawGraphLine clamps values to; DefMinY
        ''' is the base of the grid step and, for °C series, the first Y label.
        ''' </summary>
        Dim m_DefMinY As Integer = 0
        Dim m_DefMaxY As Integer = 0
        Dim m_OldMinY As Integer = 0
        Dim m_OldMaxY As Integer = 0
        ''' <summary>
        ''' Indexed like DataX; DrawGraphLine reads only indices whose DataType is 0.
        ''' </summary>
        Dim m_DataY() As Integer
        ''' <summary>
        ''' Pixel X where the Y labels end, counted from the left edge, or back from the right edge
        ''' of Width when negative.
        ''' </summary>
        Dim m_PosX As Integer = 0
        Dim m_Caption As String = ""
        Dim m_Unit As String = ""
        ''' <summary>
        ''' Passed with each Y label value to DigitToFormat2.
        ''' </summary>
        Dim m_Digit As Single = 1
        Dim m_Enable As Boolean
        Dim m_FullScale As Single = 1
        Dim m_Ratio As Single = 1
        Dim m_Point As Single = 0
        Dim m_IrHighFS As Single = 0
        Dim m_IrHighChg As Single = 0
        Dim m_IrHighPoint As Single = 1
        Dim m_IrHighUnit As String = ""
        Dim m_UpperLimit As Single = 1
        Public Property UpperLimit() As Single
            Get
                Return (m_UpperLimit)
            End Get
            Set(ByVal Value As Single)
                m_UpperLimit = Value
            End Set
        End Property
        Public Property FullScale() As Single
            Get
                Return (m_FullScale)
            End Get
            Set(ByVal Value As Single)
                m_FullScale = Value
            End Set
        End Property
        Public Property Ratio() As Single
            Get
                Return (m_Ratio)
            End Get
            Set(ByVal Value As Single)
                m_Ratio = Value
            End Set
        End Property
        Public Property Point() As Single
            Get
                Return (m_Point)
            End Get
            Set(ByVal Value As Single)
                m_Point = Value
            End Set
        End Property
        Public Property IrHighFS() As Single
            Get
                Return (m_IrHighFS)
            End Get
            Set(ByVal Value As Single)
                m_IrHighFS = Value
            End Set
        End Property
        Public Property IrHighChg() As Single
            Get
                Return (m_IrHighChg)
            End Get
            Set(ByVal Value As Single)
                m_IrHighChg = Value
            End Set
        End Property
        Public Property IrHighPoint() As Single
            Get
                Return (m_IrHighPoint)
            End Get
            Set(ByVal Value As Single)
                m_IrHighPoint = Value
            End Set
        End Property
        Public Property IrHighUnit() As String
            Get
                Return (m_IrHighUnit)
            End Get
            Set(ByVal Value As String)
                m_IrHighUnit = Value
            End Set
        End Property
        Public Property SensorNo() As Integer
            Get
                Return (m_SensorNo)
            End Get
            Set(ByVal Value As Integer)
                m_SensorNo = Value
            End Set
        End Property
        Public Property Enable() As Boolean
            Get
                Return (m_Enable)
            End Get
            Set(ByVal Value As Boolean)
                m_Enable = Value
            End Set
        End Property
        Public Property MinY() As Integer
            Get
                Return (m_MinY)
            End Get
            Set(ByVal Value As Integer)
                m_MinY = Value
            End Set
        End Property
        Public Property MaxY() As Integer
            Get
                Return (m_MaxY)
            End Get
            Set(ByVal Value As Integer)
                m_MaxY = Value
            End Set
        End Property
        Public Property DefMinY() As Integer
            Get
                Return (m_DefMinY)
            End Get
            Set(ByVal Value As Integer)
                m_DefMinY = Value
            End Set
        End Property
        Public Property DefMaxY() As Integer
            Get
                Return (m_DefMaxY)
            End Get
            Set(ByVal Value As Integer)
                m_DefMaxY = Value
            End Set
        End Property
        Public Property OldMinY() As Integer
            Get
                Return (m_OldMinY)
            End Get
            Set(ByVal Value As Integer)
                m_OldMinY = Value
            End Set
        End Property
        Public Property OldMaxY() As Integer
            Get
                Return (m_OldMaxY)
            End Get
            Set(ByVal Value As Integer)
                m_OldMaxY = Value
            End Set
        End Property
        Public Property DataY() As Integer()
            Get
                Return (m_DataY)
            End Get
            Set(ByVal Value As Integer())
                m_DataY = Value
            End Set
        End Property
        Public Property PosX() As Integer
            Get
                Return (m_PosX)
            End Get
            Set(ByVal Value As Integer)
                m_PosX = Value
            End Set
        End Property
        Public Property Caption() As String
            Get
                Return (m_Caption)
            End Get
            Set(ByVal Value As String)
                m_Caption = Value
            End Set
        End Property
        Public Property Unit() As String
            Get
                Return (m_Unit)
            End Get
            Set(ByVal Value As String)
                m_Unit = Value
            End Set
        End Property
        Public Property Digit() As Single
            Get
                Return (m_Digit)
            End Get
            Set(ByVal Value As Single)
                m_Digit = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase; indexes follow the order of Add calls.
    ''' </summary>
    Public Class PointDataCollection
        Inherits CollectionBase

        Public Sub Add(ByVal pntData As PointData)
            List.Add(pntData)
        End Sub

        Public Sub Remove(ByVal idx As Integer)
            ' An out-of-range index is ignored without an error.
            If idx > Count - 1 Or idx < 0 Then Exit Sub
            List.RemoveAt(idx)
        End Sub

        Default Public ReadOnly Property Item(ByVal idx As Integer) As PointData
            Get
                ' An out-of-range index shows a message box; the list lookup below still runs
                ' afterwards.
                If idx > Count - 1 Or idx < 0 Then
                    MessageBox.Show("Index not valid!")
                End If
                Return CType(List(idx), PointData)
            End Get
        End Property
    End Class

    Property Width() As Integer
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Integer)
            m_Width = Value
        End Set
    End Property

    Property Height() As Integer
        Get
            Return m_Height
        End Get
        Set(ByVal Value As Integer)
            m_Height = Value
        End Set
    End Property

    Property Graphics() As System.Drawing.Graphics
        Get
            Return m_Graphics
        End Get
        Set(ByVal Value As System.Drawing.Graphics)
            m_Graphics = Value
        End Set
    End Property

    Property MarginLeft() As Integer
        Get
            Return m_MarginLeft
        End Get
        Set(ByVal Value As Integer)
            m_MarginLeft = Value
        End Set
    End Property

    Property MarginRight() As Integer
        Get
            Return m_MarginRight
        End Get
        Set(ByVal Value As Integer)
            m_MarginRight = Value
        End Set
    End Property

    Property MarginTop() As Integer
        Get
            Return m_MarginTop
        End Get
        Set(ByVal Value As Integer)
            m_MarginTop = Value
        End Set
    End Property

    Property MarginBottom() As Integer
        Get
            Return m_MarginBottom
        End Get
        Set(ByVal Value As Integer)
            m_MarginBottom = Value
        End Set
    End Property

    Property Font() As System.Drawing.Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            m_Font = Value
        End Set
    End Property

    Property Brush() As SolidBrush
        Get
            Return m_Brush
        End Get
        Set(ByVal Value As SolidBrush)
            m_Brush = Value
        End Set
    End Property

    Property Pen() As System.Drawing.Pen
        Get
            Return m_Pen
        End Get
        Set(ByVal Value As System.Drawing.Pen)
            m_Pen = Value
        End Set
    End Property

    Property StrFormatYLabel() As StringFormat
        Get
            Return m_StrFormatYLabel
        End Get
        Set(ByVal Value As StringFormat)
            m_StrFormatYLabel = Value
        End Set
    End Property

    Property DataDate() As System.DateTime()
        Get
            Return m_DataDate
        End Get
        Set(ByVal Value As System.DateTime())
            m_DataDate = Value
        End Set
    End Property
    Property DataType() As Integer()
        Get
            Return m_DataType
        End Get
        Set(ByVal Value As Integer())
            m_DataType = Value
            ' DataUBound changes only here, so replacing DataX or DataXLabel alone leaves the
            ' bound at the last DataType's length.
            m_DataUBound = m_DataType.GetUpperBound(0)
        End Set
    End Property
    Property DataSEQNO() As Integer()
        Get
            Return m_DataSEQNO
        End Get
        Set(ByVal Value As Integer())
            m_DataSEQNO = Value
        End Set
    End Property
    Property DataX() As Integer()
        Get
            Return m_DataX
        End Get
        Set(ByVal Value As Integer())
            m_DataX = Value
        End Set
    End Property
    Property DataXLabel() As String()
        Get
            Return m_DataXLabel
        End Get
        Set(ByVal Value As String())
            m_DataXLabel = Value
        End Set
    End Property
    ReadOnly Property DataUBound() As Integer
        Get
            Return m_DataUBound
        End Get
    End Property

    Property PointDatas() As PointDataCollection
        Get
            Return m_PointDatas
        End Get
        Set(ByVal Value As PointDataCollection)
            m_PointDatas = Value
        End Set
    End Property

    Property MinX() As Integer
        Get
            Return m_MinX
        End Get
        Set(ByVal Value As Integer)
            m_MinX = Value
        End Set
    End Property

    Property MaxX() As Integer
        Get
            Return m_MaxX
        End Get
        Set(ByVal Value As Integer)
            m_MaxX = Value
        End Set
    End Property

    Property DefMinX() As Integer
        Get
            Return m_DefMinX
        End Get
        Set(ByVal Value As Integer)
            m_DefMinX = Value
        End Set
    End Property

    Property DefMaxX() As Integer
        Get
            Return m_DefMaxX
        End Get
        Set(ByVal Value As Integer)
            m_DefMaxX = Value
        End Set
    End Property

    Property OldMinX() As Integer
        Get
            Return m_OldMinX
        End Get
        Set(ByVal Value As Integer)
            m_OldMinX = Value
        End Set
    End Property

    Property OldMaxX() As Integer
        Get
            Return m_OldMaxX
        End Get
        Set(ByVal Value As Integer)
            m_OldMaxX = Value
        End Set
    End Property

    Property OldValX() As Integer
        Get
            Return m_OldValX
        End Get
        Set(ByVal Value As Integer)
            m_OldValX = Value
        End Set
    End Property

    Property OldValY() As Integer
        Get
            Return m_OldValY
        End Get
        Set(ByVal Value As Integer)
            m_OldValY = Value
        End Set
    End Property

    Property DataMagnification() As Integer
        Get
            Return m_DataMagnification
        End Get
        Set(ByVal Value As Integer)
            m_DataMagnification = Value
        End Set
    End Property

    Sub DrawGraphFrameLine()
        ' Skips drawing when the plot area would be zero or negative in either direction; every
        ' drawing method except TranslatePoint begins with this guard.
        If m_Height - (m_MarginTop + m_MarginBottom) <= 0 _
            Or m_Width - (m_MarginLeft + m_MarginRight) <= 0 Then Exit Sub

        'グラフフレーム描画
        m_Graphics.ResetTransform()
        Dim pn As New Pen(Color.Black, 0.0)
        m_Graphics.DrawRectangle(pn, m_MarginLeft, m_MarginTop, _
                            m_Width - (m_MarginLeft + m_MarginRight), m_Height - (m_MarginTop + m_MarginBottom))

    End Sub

    ''' <summary>
    ''' Draws series idx's Y value labels, an extra label for MaxY, its caption above the plot and
    ''' its unit near value zero, all ending at the series' PosX.
    ''' </summary>
    Sub DrawGraphYLabel(ByVal idx As Integer)
        If m_Height - (m_MarginTop + m_MarginBottom) <= 0 _
            Or m_Width - (m_MarginLeft + m_MarginRight) <= 0 Then Exit Sub

        'Y目盛り、ラベル用ローカル変数
        Dim xMin, xMax As Integer
        Dim yMin, yMax As Integer
        Dim yVal As Integer
        Dim xScale, yScale As Single
        Dim yStr As String
        Dim yPos As Integer
        Dim interval, strHeight As Integer
        Dim pn As Pen
        Dim lblPosX As Integer
        Dim addition As Single
        xMin = m_MinX
        xMax = m_MaxX
        yMin = m_PointDatas(idx).MinY
        yMax = m_PointDatas(idx).MaxY
        lblPosX = m_PointDatas(idx).PosX
        ' Pixels per data unit: Width 640, margins 40 and 30, MinX 0 and MaxX 57 give 570 / 57 =
        ' 10.
        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (xMax - xMin)
        ' Negative because screen Y grows downward: Height 400, margins 0 and 40, MinY 0 and MaxY
        ' 180 give -2, so value 100 lands 200 pixels above the bottom edge.
        yScale = -(m_Height - (m_MarginTop + m_MarginBottom)) / (yMax - yMin)

        m_Graphics.ResetTransform()
        ' Moves the origin to the plot's bottom-left corner, then shifts it by -MinX and -MinY
        ' scaled, so drawing at value * scale puts MinX/MinY on that corner.
        m_Graphics.TranslateTransform(m_MarginLeft, m_Height - m_MarginBottom)
        m_Graphics.TranslateTransform(CInt((0 - xMin) * xScale), CInt((0 - yMin) * yScale))

        Dim m_mini As Boolean = False
        Dim TrueMinVal As Integer = 0
        ' °C series start their labels at DefMinY instead of 0, so values below zero get labels;
        ' TrueMinVal carries the same base into the step.
        If m_PointDatas(idx).Unit = "°C" Then
            TrueMinVal = m_PointDatas(idx).DefMinY
            m_mini = True
        End If

        Dim DefMaxDisp As Integer = m_PointDatas(idx).DefMaxY
        ' Tick step from the visible range against DefMaxY: with DefMaxY 1000 and base 0, a range
        ' up to 100 steps by 10, up to 500 by 50, and anything larger by 100.
        If (DefMaxDisp / 10) * 1 >= (yMax - yMin) Then
            interval = (DefMaxDisp - TrueMinVal) / 100
        ElseIf (DefMaxDisp / 10) * 5 >= (yMax - yMin) Then
            interval = (DefMaxDisp - TrueMinVal) / 20
        Else
            interval = (DefMaxDisp - TrueMinVal) / 10
        End If

        ' Negative PosX counts back from the right: Width 600 and PosX -10 give 590. Subtracting
        ' OffsetX then turns that page pixel into the translated coordinates DrawString uses here.
        If lblPosX < 0 Then lblPosX = m_Width + lblPosX
        lblPosX = lblPosX - m_Graphics.Transform.OffsetX

        pn = New Pen(Color.Black, 0.0F)

        ' Text height in whole pixels, used to centre each label on its tick.
        strHeight = m_Font.GetHeight(m_Graphics)
        m_StrFormatYLabel.Alignment = StringAlignment.Far

        yVal = 0
        If m_mini Then
            yVal = m_PointDatas(idx).DefMinY
        End If
        ' Labels for negative values move right by a fifth of the font height; the shift stops
        ' once the loop reaches zero.
        If yVal >= 0 Then
            addition = 0.0
        Else
            addition = m_Font.GetHeight(m_Graphics) / 5
        End If
        ' Walks from the start value up to yMax and draws only values at or above yMin; yPos keeps
        ' the last label drawn for the MaxY check below.
        Do While yVal <= yMax
            If yVal >= yMin Then
                ' The stored integer is divided by DataMagnification before formatting: 255 with
                ' 10 becomes 25.5.
                yStr = mdlCalibrationStation.g_ClsOther.DigitToFormat2(yVal / m_DataMagnification, m_PointDatas(idx).Digit)
                yPos = CInt(yVal * yScale) - strHeight / 2
                m_Graphics.DrawString(yStr, m_Font, m_Brush, lblPosX + addition, yPos, m_StrFormatYLabel)
            End If
            yVal = yVal + interval

            If yVal >= 0 Then
                addition = 0.0
            End If
        Loop

        'MAX値のラベル(m_interval間隔でY-ラベルを表示した場合、最大値のラベルを表示しない)
        If (yPos - (CInt(yMax * yScale) - strHeight / 2)) > strHeight Then
            ' Reached only when the last tick label sits more than one text height below yMax's
            ' position: last at -180, yMax at -200, strHeight 15 gives 20 > 15, so it is drawn.
            yStr = mdlCalibrationStation.g_ClsOther.DigitToFormat2(yMax / m_DataMagnification, m_PointDatas(idx).Digit)
            yPos = CInt(yMax * yScale) - strHeight / 2
            m_Graphics.DrawString(yStr, m_Font, m_Brush, lblPosX, yPos, m_StrFormatYLabel)
        End If

        'Captionのラベル
        yPos = (m_MarginTop - m_Font.GetHeight(m_Graphics) / 2 - m_Graphics.Transform.OffsetY)
        ' MarginTop less half a text line, moved into translated space by OffsetY, then one more
        ' line up, puts the caption above the plot's top edge.
        m_Graphics.DrawString(m_PointDatas(idx).Caption, m_Font, m_Brush, lblPosX, yPos - strHeight, m_StrFormatYLabel)

        'Unitのラベル
        yPos = CInt(m_Font.GetHeight(m_Graphics) / 2) - (strHeight / 1)
        ' The unit label normally sits half a line below value 0; for °C series it moves to half a
        ' line below DefMinY's position.
        If m_mini Then
            yPos = yPos + (m_PointDatas(idx).DefMinY * yScale)
        End If
        m_Graphics.DrawString(m_PointDatas(idx).Unit, m_Font, m_Brush, lblPosX, yPos + strHeight, m_StrFormatYLabel)
    End Sub

    ''' <summary>
    ''' Draws horizontal gridlines and short ticks left of the plot for series 0's range, stepping
    ''' up from 0 to MaxY; values below MinY get nothing.
    ''' </summary>
    Sub DrawGraphYGraduation()
        'Y目盛り用ローカル変数
        Dim yMin, yMax As Integer
        Dim xMin, xMax As Integer
        Dim yVal As Integer
        Dim xScale, yScale As Single

        Dim interval As Integer
        Dim defaxYMin, defaxYMax As Integer

        Dim p As Pen

        If m_Height - (m_MarginTop + m_MarginBottom) <= 0 _
            Or m_Width - (m_MarginLeft + m_MarginRight) <= 0 Then Exit Sub

        xMin = m_MinX
        xMax = m_MaxX
        yMin = m_PointDatas(0).MinY
        yMax = m_PointDatas(0).MaxY

        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (xMax - xMin)
        yScale = -(m_Height - (m_MarginTop + m_MarginBottom)) / (yMax - yMin)

        m_Graphics.ResetTransform()
        m_Graphics.TranslateTransform(m_MarginLeft, m_Height - m_MarginBottom)

        m_Graphics.TranslateTransform(CInt((0 - xMin) * xScale), CInt((0 - yMin) * yScale))
        defaxYMin = m_PointDatas(0).DefMinY
        defaxYMax = m_PointDatas(0).DefMaxY

        ' Same step rule as DrawGraphYLabel, except the base is always DefMinY, not only for °C
        ' series.
        If defaxYMax / 10 * 1 >= yMax - yMin Then
            interval = (defaxYMax - defaxYMin) / 100
        ElseIf defaxYMax / 10 * 5 >= yMax - yMin Then
            interval = (defaxYMax - defaxYMin) / 20
        Else
            interval = (defaxYMax - defaxYMin) / 10
        End If

        p = New Pen(Color.Black, 0.0F)
        ' Starts at 0 whatever DefMinY is, so negative values never get a gridline.
        yVal = 0
        'Y-目盛線描画
        Do While yVal <= yMax
            If yVal >= yMin Then
                'Y軸
                m_Graphics.DrawLine(p, CInt(xMin * xScale), yVal * yScale, CInt(xMin * xScale) - 4, yVal * yScale)
                ' Full-width line from MinX to MaxX in m_Pen; the line before it is a black tick 4
                ' pixels long left of the plot.
                m_Graphics.DrawLine(m_Pen, CInt(xMin * xScale), yVal * yScale, CInt(xMax * xScale), yVal * yScale)
            End If

            yVal = yVal + interval
        Loop
    End Sub

    ''' <summary>
    ''' Draws vertical gridlines, downward ticks and text labels at DataType-0 entries, thinning
    ''' them so that labels don't overlap.
    ''' </summary>
    Sub DrawGraphXLabel()
        'X座標変換用ローカル変数
        Dim xMin, xMax As Integer
        Dim yMin, yMax As Integer
        Dim xScale, yScale As Single

        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub

        xMin = m_MinX
        xMax = m_MaxX
        ' Y is in plain pixels here: with yScale -1 and yMin 0, y 0 is the bottom edge and -yMax
        ' is the top.
        yMin = 0
        yMax = m_Height - (m_MarginTop + m_MarginBottom)

        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (m_MaxX - m_MinX)
        yScale = -1

        m_Graphics.ResetTransform()
        m_Graphics.TranslateTransform(m_MarginLeft, m_Height - m_MarginBottom)
        m_Graphics.TranslateTransform(CInt((0 - xMin) * xScale), CInt((0 - yMin) * yScale))

        'X-軸の描画
        Dim lbl As New Label
        Dim posX As Integer
        Dim i As Integer
        Dim j As Integer
        Dim grad As Integer

        ' A hidden, auto-sized Label measures the first X label's width in m_Font; that width
        ' stands for every label's width.
        With lbl
            .Visible = False
            .Font = m_Font
            .AutoSize = True
            'X-軸グラフ間隔設定 (両端距離が大きい場合)
            .Text = m_DataXLabel(0)
        End With

        ' j becomes the first DataType-0 index; the next loop finds the second and spaces the
        ' labels by the gap between these two.
        For i = 0 To m_DataUBound
            If m_DataType(i) = 0 Then
                j = i
                Exit For
            End If
        Next i
        For i = j + 1 To m_DataUBound
            If m_DataType(i) = 0 Then
                ' -Int(-x) rounds up: a label width of 50 over a 20-pixel gap gives 2.5, then 3,
                ' so every third point gets a label.
                grad = -Int(-((lbl.PreferredWidth) / ((m_DataX(i) * xScale) - (m_DataX(j) * xScale))))
                Exit For
            End If
        Next i

        Dim p As Pen
        Dim j2 As Integer = 0
        p = New Pen(Color.Black, 0.0F)

        For i = 0 To m_DataUBound
            ' Stops at the first X past MaxX, since entries are taken in rising X order.
            If m_DataX(i) > m_MaxX Then Exit For
            If m_DataType(i) = 0 Then
                ' Points at or left of MinX get no line but still advance j2, so which points are
                ' labelled doesn't depend on MinX.
                If m_DataX(i) > m_MinX Then
                    If j2 Mod grad = 0 Then
                        posX = (m_DataX(i) * xScale)
                        ' The tick runs 4 pixels down from the bottom edge; the gridline goes up
                        ' to the top edge.
                        m_Graphics.DrawLine(p, posX, yMin * yScale, posX, yMin * yScale + 4)
                        m_Graphics.DrawLine(m_Pen, posX, yMin * yScale, posX, yMax * yScale)
                        ' Centres the label under its line; labels whose left edge would fall at
                        ' or left of x 0 in the translated space are skipped.
                        posX = posX - lbl.PreferredWidth / 2
                        ' Label text starts 5 pixels below the bottom edge, just under the tick.
                        If posX > 0 Then m_Graphics.DrawString(m_DataXLabel(i), m_Font, m_Brush, posX, yMin * yScale + 5)
                    End If
                End If
                j2 = j2 + 1
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Draws the text centred over the plot, 38 pixels above MarginTop, with no transform.
    ''' </summary>
    Sub DrawGraphHeader(ByVal headerStr As String)
        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub
        'ヘッダー描画
        Dim posX As Integer
        Dim posY As Integer

        m_Graphics.ResetTransform()
        posX = (m_Width - (m_MarginLeft + m_MarginRight)) / 2 + m_MarginLeft
        posY = m_MarginTop - 38

        Dim strFormat As New StringFormat()
        strFormat.Alignment = StringAlignment.Center
        m_Graphics.DrawString(headerStr, m_Font, m_Brush, posX, posY, strFormat)
    End Sub

    Sub DrawGraphFooter(ByVal footerStr As String)
        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub
        'フッター描画
        Dim posX As Integer
        Dim posY As Integer

        m_Graphics.ResetTransform()
        posX = (m_Width - (m_MarginLeft + m_MarginRight)) / 2 + m_MarginLeft
        ' Below the X labels: those start 5 pixels under the bottom edge, and the footer sits one
        ' font height plus 6 pixels under it.
        posY = m_Height - m_MarginBottom + CInt(m_Font.GetHeight(m_Graphics)) + 4 + 2

        Dim strFormat As New StringFormat()
        strFormat.Alignment = StringAlignment.Center
        m_Graphics.DrawString(footerStr, m_Font, m_Brush, posX, posY, strFormat)
    End Sub

    ''' <summary>
    ''' Draws series idx as straight segments joining consecutive DataType-0 entries, with limit
    ''' values handled as described below.
    ''' </summary>
    Sub DrawGraphLine(ByVal idx As Integer)
        Dim i As Integer
        Dim Ratio As Single
        Dim xVal As Integer
        Dim xValNext As Integer

        'X座標変換用ローカル変数
        Dim xMin, xMax As Integer
        Dim yMin, yMax As Integer
        Dim posX As Integer
        Dim xScale, yScale As Single
        'データ点本数
        Dim datacnt As Integer
        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub

        xMin = m_MinX
        xMax = m_MaxX
        yMin = m_PointDatas(idx).MinY
        yMax = m_PointDatas(idx).MaxY
        posX = m_PointDatas(idx).PosX

        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (xMax - xMin)
        yScale = -(m_Height - (m_MarginTop + m_MarginBottom)) / (yMax - yMin)

        m_Graphics.ResetTransform()
        m_Graphics.TranslateTransform(m_MarginLeft, m_Height - m_MarginBottom)
        m_Graphics.TranslateTransform(CInt((0 - xMin) * xScale), CInt((0 - yMin) * yScale))


        'グラフの面(枠内)だけにデータを表示する(2006.05.17Trial)
        Dim clip As New System.Drawing.Rectangle(xMin * xScale, yMin * yScale, _
                                        (xMax - xMin) * xScale, (yMax - yMin) * yScale)
        ' The clip is set from the data range in translated coordinates and cleared by ResetClip
        ' after the loop, so later drawing calls aren't clipped.
        m_Graphics.SetClip(clip)

        'TypeUpper位置を探す
        For i = 0 To m_DataUBound - 1
            ' If no entry before the last has DataType 0, i ends at DataUBound and no segments are
            ' drawn.
            If m_DataType(i) = 0 Then
                Exit For
            End If
        Next i

        'データポイント
        Ratio = 1
        ' datacnt holds the previous DataType-0 index; each later one is joined to it and then
        ' becomes the new previous index.
        datacnt = i
        For i = i + 1 To m_DataUBound
            Dim y1 As Integer, y2 As Integer
            If m_DataType(i) = 0 Then
                xVal = m_DataX(datacnt)
                ' Stops once a segment would start right of MaxX.
                If xVal > m_MaxX Then Exit For
                xValNext = m_DataX(i)

                ' Only segments that overlap the shown range are drawn: the end at or past MinX
                ' and the start at or before MaxX.
                If xValNext >= xMin And xVal <= xMax Then
                    y1 = m_PointDatas(idx).DataY(datacnt) / Ratio
                    ' A value equal to -200 after dividing by DataMagnification, or above DefMaxY,
                    ' is drawn at DefMaxY: with 10, both -2000 and DefMaxY + 5 become DefMaxY.
                    If y1 / m_DataMagnification <> -200 AndAlso y1 <= m_PointDatas(idx).DefMaxY Then
                    Else 'limit over
                        y1 = m_PointDatas(idx).DefMaxY
                    End If
                    y2 = m_PointDatas(idx).DataY(i) / Ratio
                    If y2 / m_DataMagnification <> -200 AndAlso y2 <= m_PointDatas(idx).DefMaxY Then
                    Else 'limit over
                        y2 = m_PointDatas(idx).DefMaxY
                    End If
                    'データ値が上限(-101も下限になるので含む)と等しい時は表示しない
                    If y1 / m_DataMagnification > -101 And y2 / m_DataMagnification > -101 Then
                        ' Drawn only when both ends exceed -101 after dividing by
                        ' DataMagnification: with 10, a value of -1010 or lower at either end
                        ' leaves the segment undrawn, while -1009 is drawn.
                        m_Graphics.DrawLine(m_Pen, xVal * xScale, y1 * yScale, xValNext * xScale, y2 * yScale)
                    End If
                End If
                datacnt = i
            End If
        Next i

        'リセットClip
        m_Graphics.ResetClip()
    End Sub

    ''' <summary>
    ''' Inverse of the drawing mapping: turns a pixel point into data X and series idx's data Y,
    ''' rounded to integers.
    ''' </summary>
    Function TranslatePoint(ByVal pnt1 As System.Drawing.Point, ByVal idx As Integer) As System.Drawing.Point
        'X座標変換用ローカル変数
        Dim xMin, xMax As Integer
        Dim yMin, yMax As Integer
        Dim xScale, yScale As Single

        xMin = m_MinX
        xMax = m_MaxX
        yMin = m_PointDatas(idx).MinY
        yMax = m_PointDatas(idx).MaxY

        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (xMax - xMin)
        yScale = -(m_Height - (m_MarginTop + m_MarginBottom)) / (yMax - yMin)
        Dim pnt2 As New System.Drawing.Point
        With pnt2
            ' With MarginLeft 40, xScale 10 and MinX 0, pixel X 140 gives 10; with Height 400,
            ' MarginBottom 40, yScale -2 and MinY 0, pixel Y 160 gives (160 - 360) / -2 = 100.
            .X = ((pnt1.X - m_MarginLeft) / xScale) + xMin
            .Y = ((pnt1.Y - (m_Height - m_MarginBottom)) / yScale) + yMin
        End With
        TranslatePoint = pnt2
    End Function

    ''' <summary>
    ''' Marks an event at data X x (only when MinX &lt;= x &lt;= MaxX): a filled square of markSize
    ''' pixels on the top edge of the plot, text gap pixels to its right, both in Brush's colour;
    ''' line moves them down by that many text lines.
    ''' </summary>
    Sub DrawEvent(ByVal x As Integer, ByVal markSize As Integer, ByVal gap As Integer, ByVal text As String, ByVal line As Integer)
        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub
        If x < m_MinX Or x > m_MaxX Then Exit Sub
        ' The same mapping as the translated methods, worked by hand: MinX 0, MaxX 100, plot width
        ' 500, MarginLeft 40 and x 20 give 40 + 100 = 140.
        Dim posX As Integer = m_MarginLeft + CInt((x - m_MinX) * (m_Width - (m_MarginLeft + m_MarginRight)) / (m_MaxX - m_MinX))
        Dim posY As Integer = m_MarginTop + line * CInt(m_Font.GetHeight(m_Graphics))

        m_Graphics.ResetTransform()
        ' Integer division centres the square on posX: markSize 7 starts 3 pixels to its left.
        m_Graphics.FillRectangle(m_Brush, posX - markSize \ 2, posY, markSize, markSize)
        m_Graphics.DrawString(text, m_Font, m_Brush, posX + gap, posY)
    End Sub

    ''' <summary>
    ''' Draws a vertical line at entry cnt's X from the bottom to the top edge of the plot when it
    ''' lies within MinX..MaxX; DataType is not checked.
    ''' </summary>
    Sub DrawCursor(ByVal cnt As Integer)
        If m_Height <= m_MarginTop + m_MarginBottom _
            Or m_Width <= m_MarginLeft + m_MarginRight Then Exit Sub

        'X軸カーソル描画用ローカル変数
        Dim posX As Integer
        'X座標変換用ローカル変数
        Dim xMin, xMax As Integer
        Dim yMin, yMax As Integer
        Dim xScale, yScale As Single
        xMin = m_MinX
        xMax = m_MaxX
        yMin = 0
        yMax = m_Height - (m_MarginTop + m_MarginBottom)

        xScale = (m_Width - (m_MarginLeft + m_MarginRight)) / (m_MaxX - m_MinX)
        yScale = -1

        m_Graphics.ResetTransform()
        m_Graphics.TranslateTransform(m_MarginLeft, m_Height - m_MarginBottom)
        m_Graphics.TranslateTransform(CInt((0 - xMin) * xScale), CInt((0 - yMin) * yScale))

        'X軸カーソル描画
        If m_DataX(cnt) >= xMin And m_DataX(cnt) <= m_MaxX Then
            posX = (m_DataX(cnt) * xScale)
            m_Graphics.DrawLine(m_Pen, posX, yMin * yScale, posX, yMax * yScale)
        End If
    End Sub
End Class
End Namespace
