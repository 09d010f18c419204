' Draws a round status lamp with a beveled frame and lets callers set its color. The Signal and
' FrameWidth setters and each SetStatus method store a value and then call Refresh. Refresh runs
' the Paint handler, which reads m_Signal and m_FrameWidth to draw the frame, the colored lamp and
' a highlight arc. A layout change also repaints.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class Signal

    Public Enum EnumSignal As Short
        OFF
        RED
        YELLOW
        BLUE
        GREEN
        ORANGE
    End Enum

    ''' <summary>
    ''' The default is 0, the first enum member OFF, so a new lamp paints in the plain control
    ''' color.
    ''' </summary>
    Private m_Signal As EnumSignal = 0
    Public Property Signal() As EnumSignal
        Get
            Return m_Signal
        End Get
        Set(ByVal value As EnumSignal)
            m_Signal = value
            Me.Refresh()
        End Set
    End Property

    Private m_FrameWidth As Short = 1
    Public Property FrameWidth() As Short
        Get
            Return m_FrameWidth
        End Get
        Set(ByVal value As Short)
            m_FrameWidth = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, this sets OFF, which the paint handler fills with SystemColors.Control
    ''' rather than white.
    ''' </summary>
    Public Sub SetStatusWhite()
        m_Signal = EnumSignal.OFF
        Me.Refresh()
    End Sub
    Public Sub SetStatusRed()
        m_Signal = EnumSignal.RED
        Me.Refresh()
    End Sub
    Public Sub SetStatusYellow()
        m_Signal = EnumSignal.YELLOW
        Me.Refresh()
    End Sub
    Public Sub SetStatusBlue()
        m_Signal = EnumSignal.BLUE
        Me.Refresh()
    End Sub
    Public Sub SetStatusGreen()
        m_Signal = EnumSignal.GREEN
        Me.Refresh()
    End Sub
    Public Sub SetStatusOrange()
        m_Signal = EnumSignal.ORANGE
        Me.Refresh()
    End Sub

    Private Sub StatusLight_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' The highlight arc is inset by four frame widths on each side, so drawing needs at
            ' least 8 times FrameWidth in both dimensions. For example, FrameWidth 3 needs 24
            ' pixels, so a 20-pixel-wide control paints nothing.
            If m_FrameWidth * 4 * 2 > Me.Width Or m_FrameWidth * 4 * 2 > Me.Height Then Exit Sub
            Dim oBrush As SolidBrush
            Dim oGraphics As Graphics = e.Graphics

            'Draw Paneled case
            oBrush = New SolidBrush(SystemColors.ControlDark)
            ' Dark half-pies cover the lower-left half (start 135°, sweep 180°) and light
            ' half-pies cover the upper-right half (start -45°). Each inner pie is inset one frame
            ' width, so the outer ring gives a bevel.
            oGraphics.FillPie(oBrush, 0, 0, Me.Width, Me.Height, 135, 180)
            oBrush.Color = SystemColors.ControlDarkDark
            oGraphics.FillPie(oBrush, m_FrameWidth * 1, m_FrameWidth * 1, Me.Width - m_FrameWidth * 1 * 2, Me.Height - m_FrameWidth * 1 * 2, 135, 180)
            oBrush.Color = SystemColors.ControlLight
            oGraphics.FillPie(oBrush, 0, 0, Me.Width, Me.Height, -45, 180)
            oBrush.Color = SystemColors.ControlLightLight
            oGraphics.FillPie(oBrush, m_FrameWidth * 1, m_FrameWidth * 1, Me.Width - m_FrameWidth * 1 * 2, Me.Height - m_FrameWidth * 1 * 2, -45, 180)

            'Draw status lamp
            Select Case m_Signal
                Case EnumSignal.OFF
                    oBrush.Color = SystemColors.Control
                Case EnumSignal.RED
                    oBrush.Color = Color.Red
                Case EnumSignal.YELLOW
                    oBrush.Color = Color.Yellow
                Case EnumSignal.BLUE
                    oBrush.Color = Color.Blue
                Case EnumSignal.GREEN
                    oBrush.Color = Color.Lime
                Case EnumSignal.ORANGE
                    oBrush.Color = Color.Orange
            End Select

            ' The lamp is inset two frame widths, which leaves a band of the beveled frame visible
            ' around it.
            oGraphics.FillEllipse(oBrush, m_FrameWidth * 2, m_FrameWidth * 2, Me.Width - m_FrameWidth * 2 * 2, Me.Height - m_FrameWidth * 2 * 2)
            If Not m_Signal = EnumSignal.OFF Then
                oBrush.Color = Color.White
                Dim oPen As New Pen(Color.White, m_FrameWidth)
                ' The arc starts at 165° and sweeps 105° to the top. It is drawn with a pen as
                ' wide as the frame.
                oGraphics.DrawArc(oPen, m_FrameWidth * 4, m_FrameWidth * 4, Me.Width - m_FrameWidth * 4 * 2, Me.Height - m_FrameWidth * 4 * 2, 165, 105)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Signal_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Me.Refresh()
    End Sub

End Class
