' Stand-in for the outside UIControls library, which cannot be had here: a Button that paints
' itself in GlossyColor (or in BackColor once that is set to another colour) with a lighter top half.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace UIControls
    Public Class GlossyButton
        Inherits Button

        Public Property GlossyColor As Color = Color.DimGray

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim baseColor = If(BackColor = DefaultBackColor, GlossyColor, BackColor)
            Dim rect = ClientRectangle
            Using b As New SolidBrush(baseColor)
                e.Graphics.FillRectangle(b, rect)
            End Using
            Dim top As New Rectangle(rect.X, rect.Y, rect.Width, Math.Max(1, rect.Height \ 2))
            Using gloss As New LinearGradientBrush(top, Color.FromArgb(160, Color.White), Color.FromArgb(30, Color.White), LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(gloss, top)
            End Using
            ControlPaint.DrawBorder(e.Graphics, rect, ControlPaint.Dark(baseColor), ButtonBorderStyle.Solid)
            TextRenderer.DrawText(e.Graphics, Text, Font, rect, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class
End Namespace
