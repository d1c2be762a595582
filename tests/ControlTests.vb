''' <summary>
''' Renders the progress control into bitmaps and checks single pixels or counts of light pixels to
''' pin down its drawing. Every test goes through Render, which places the control on a maroon panel
''' before drawing it. Any part of the control that does not paint over its background therefore
''' reads as maroon. AssertBarPixel samples row 3, and LightPixels finds the white text.
''' </summary>
Public Class ControlTests
    ' Draws a 250 x 60 control, lying on a maroon parent, into a bitmap.
    Private Shared Function Render(percent As Integer, Optional name As String = "", Optional back As Image = Nothing, Optional fore As Image = Nothing) As Bitmap
        Dim c As New HorizontalProgressOverlayControl With {.ProgressPercent = percent, .CurrentFileName = name, .BarBackImage = back, .BarForeImage = fore, .Size = New Size(250, 60)}
        ' The maroon parent is what the transparency checks compare against.
        Dim parent As New Panel With {.BackColor = Color.Maroon}
        parent.Controls.Add(c)
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, c.ClientRectangle)
        Return bmp
    End Function

    ' Counts the light pixels, the white text, from the given row down.
    Private Shared Function LightPixels(bmp As Bitmap, top As Integer) As Integer
        Dim n As Integer = 0
        For y = top To bmp.Height - 1
            For x = 0 To bmp.Width - 1
                ' A threshold of 0.6 leaves out the bar and the background: DeepSkyBlue
                ' (0,191,255) has brightness 0.5 and maroon 0.25.
                If bmp.GetPixel(x, y).GetBrightness() > 0.6 Then n += 1
            Next
        Next
        Return n
    End Function

    Private Shared Sub AssertBarPixel(expected As Color, bmp As Bitmap, x As Integer)
        ' Row 3 is inside the bar band, while rows 0 and 6 fall outside it.
        Assert.Equal(expected.ToArgb(), bmp.GetPixel(x, 3).ToArgb())
    End Sub

    <Fact>
    Public Sub PlainBarFillsTheFlooredShareInDeepSkyBlue()
        Dim bmp = Render(35)
        ' 35% of 250 px is 87.5, which is floored to 87, so columns 0 to 86 are filled and column
        ' 87 is not.
        AssertBarPixel(Color.DeepSkyBlue, bmp, 86)
        AssertBarPixel(Color.Maroon, bmp, 87)
        Assert.NotEqual(Color.DeepSkyBlue.ToArgb(), bmp.GetPixel(40, 0).ToArgb())
        Assert.NotEqual(Color.DeepSkyBlue.ToArgb(), bmp.GetPixel(40, 6).ToArgb())
    End Sub

    <Fact>
    Public Sub SkinnedBarStretchesTheBackAndCropsTheFore()
        Dim back As New Bitmap(1, 1)
        back.SetPixel(0, 0, Color.Red)
        Dim fore As New Bitmap(20, 1)
        For x = 0 To 19
            fore.SetPixel(x, 0, If(x < 10, Color.Lime, Color.Blue))
        Next
        ' 40% of 250 px fills 100 px with the first 8 px of the fore image, all lime.
        Dim bmp = Render(40, , back, fore)
        AssertBarPixel(Color.Lime, bmp, 90)
        ' The 1 x 1 red back image is stretched across the unfilled part.
        AssertBarPixel(Color.Red, bmp, 200)
    End Sub

    <Fact>
    Public Sub FileNameIsDrawnOnOneLineUnderTheBarOrNotAtAll()
        Dim bmp = Render(100, "file.txt")
        Dim underBar As Integer = LightPixels(bmp, 20)
        ' Equal counts from row 0 and row 20 mean no text lies beside or above the bar.
        Assert.Equal(LightPixels(bmp, 0), underBar)
        Assert.True(underBar > 0)
        ' A very long name leaves nothing lit below row 35, so it is not wrapped onto a second
        ' line.
        Assert.Equal(0, LightPixels(Render(0, String.Join(" ", Enumerable.Repeat("a long folder name", 20))), 35))
        Assert.Equal(0, LightPixels(Render(0, Nothing), 0))
        Assert.Equal(0, LightPixels(Render(0), 0))
    End Sub

    <Fact>
    Public Sub ParentBackgroundShowsThroughTheControl()
        Dim bmp = Render(50, "file.txt")
        AssertBarPixel(Color.Maroon, bmp, 200)
        Assert.Equal(Color.Maroon.ToArgb(), bmp.GetPixel(200, 50).ToArgb())
    End Sub

    <Fact>
    Public Sub PercentIsClampedToZeroAndHundred()
        ' -5 clamps to 0 and leaves x 1 empty; 150 clamps to 100 and fills x 248.
        AssertBarPixel(Color.Maroon, Render(-5), 1)
        AssertBarPixel(Color.DeepSkyBlue, Render(150), 248)
    End Sub
End Class
