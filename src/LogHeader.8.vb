Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Draws text at (x, y) with the format's alignment, as Graphics.DrawString does. Text wider
    ''' than maxWidth is drawn with the font made smaller, in half-point steps, until it fits the
    ''' cell (no smaller than 1 point).
    ''' </summary>
    Private Sub DrawStringResize(ByVal e As PrintPageEventArgs, ByVal maxWidth As Single, ByVal text As String, ByVal font As Font, _
                                 ByVal brush As Brush, ByVal x As Single, ByVal y As Single, ByVal format As StringFormat)
        Dim fnt As Font = font
        Do While fnt.Size > 1.0! AndAlso e.Graphics.MeasureString(text, fnt, New PointF(x, y), format).Width > maxWidth
            fnt = New Font(font.FontFamily, Math.Max(fnt.Size - 0.5!, 1.0!), font.Style, font.Unit)
        Loop
        e.Graphics.DrawString(text, fnt, brush, x, y, format)
    End Sub

End Class
