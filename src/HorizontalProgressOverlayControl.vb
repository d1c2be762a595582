' Draws a thin horizontal progress bar along the top edge of a transparent control, with one line
' of white file-name text below it. The bar's track is BarBackImage stretched to full width and
' BarHeight, or a faint outline if there is none. The filled part is either the left portion of
' BarForeImage or a solid blue strip. The control repaints itself on resize.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Friend Class HorizontalProgressOverlayControl
    Inherits Control

    Public Property ProgressPercent As Integer
    Public Property CurrentFileName As String = ""
    Public Property BarBackImage As Image
    Public Property BarForeImage As Image
    Public Property BarHeight As Integer = 7
    Public Property TextOffsetY As Integer = 13

    Public Sub New()
        SetStyle(
            ControlStyles.UserPaint Or
            ControlStyles.ResizeRedraw Or
            ControlStyles.SupportsTransparentBackColor Or
            ControlStyles.AllPaintingInWmPaint Or
            ControlStyles.OptimizedDoubleBuffer,
            True)

        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        MyBase.OnPaintBackground(pevent)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' Clamping keeps the fill inside the bar; for example, 150 draws a full bar and -5 draws
        ' none.
        Dim percent As Integer = ProgressPercent
        If percent < 0 Then percent = 0
        If percent > 100 Then percent = 100

        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.HighQuality
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        Dim barX As Integer = 0
        Dim barY As Integer = 0
        ' The minimum of 1 keeps rectangles valid and the later division by barW nonzero when the
        ' control has zero width.
        Dim barW As Integer = Math.Max(1, Width)
        Dim barH As Integer = Math.Max(1, BarHeight)

        If BarBackImage IsNot Nothing Then
            g.DrawImage(BarBackImage, New Rectangle(barX, barY, barW, barH))
        Else
            Using pen As New Pen(Color.FromArgb(160, 80, 110, 120), 1.0F)
                ' Subtracting 1 keeps the outline's right and bottom edges inside the bar area.
                g.DrawRectangle(pen, barX, barY, barW - 1, barH - 1)
            End Using
        End If

        ' Example: barW 201 at 37% gives 201*37/100 = 74.37, which floors to 74 pixels.
        Dim fillW As Integer = CInt(Math.Floor(barW * percent / 100))
        If fillW < 0 Then fillW = 0
        If fillW > barW Then fillW = barW

        If fillW > 0 Then
            If BarForeImage IsNot Nothing Then
                ' Crops the source in the same ratio instead of squashing the whole image; for
                ' example, a 400-wide image with fillW 74 of barW 200 takes 148 source pixels.
                Dim srcW As Integer = CInt(Math.Max(1, Math.Floor(BarForeImage.Width * fillW / barW)))
                Dim srcRect As New Rectangle(0, 0, srcW, BarForeImage.Height)
                Dim dstRect As New Rectangle(barX, barY, fillW, barH)
                g.DrawImage(BarForeImage, dstRect, srcRect, GraphicsUnit.Pixel)
            Else
                Using br As New SolidBrush(Color.DeepSkyBlue)
                    ' The strip is inset one pixel at the top and bottom.
                    g.FillRectangle(br, barX, barY + 1, fillW, Math.Max(1, barH - 2))
                End Using
            End If
        End If

        Dim txt As String = If(CurrentFileName, "")
        ' With the defaults, text starts at 0+7+13 = 20, and its height never drops below 12 even
        ' when the control is shorter.
        Dim rectText As New RectangleF(0, barY + barH + TextOffsetY, Width, Math.Max(12, Height - (barY + barH + TextOffsetY)))
        Using brush As New SolidBrush(Color.White)
            Using fnt As New Font("Microsoft Sans Serif", 7.25F, FontStyle.Regular, GraphicsUnit.Point, CType(161, Byte))
                Using sf As New StringFormat()
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Near
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    ' Long names stay on one line and end in an ellipsis.
                    sf.FormatFlags = StringFormatFlags.NoWrap
                    g.DrawString(txt, fnt, brush, rectText, sf)
                End Using
            End Using
        End Using
    End Sub
End Class
