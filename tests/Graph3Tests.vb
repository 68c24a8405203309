''' <summary>
''' Graph3 draws on a 320 by 260 bitmap through a Graphics that the tests share, and the tests read
''' pixels back to check the results. Plot builds the common frame. Ink and Px flush the Graphics
''' before sampling, so that drawing still pending reaches the bitmap. xUnit makes a new instance
''' for each test, so each test starts on a fresh, fully transparent bitmap. The axis test clears to
''' transparent between its two drawings.
''' </summary>
Public Class Graph3Tests
    Private bmp As New Bitmap(320, 260)
    Private gr As Graphics = Graphics.FromImage(bmp)

    ' Values 0..10 by -1..1 on pixels 40..280 by 20..220: x = 1 is at 64, y = 0.5 at 70.
    Private Function Plot() As Graph3
        Return New Graph3(gr, 40, 20, 280, 220, 0, -1, 10, 1)
    End Function

    ' Counts the pixels of a rectangle that something was drawn on.
    Private Function Ink(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Integer
        Dim n As Integer = 0
        gr.Flush()
        For i = x To x + w - 1
            For j = y To y + h - 1
                ' Alpha above zero counts as drawn, because the bitmap starts with every pixel
                ' transparent.
                If bmp.GetPixel(i, j).A > 0 Then n += 1
            Next
        Next
        Return n
    End Function

    Private Function Px(ByVal x As Integer, ByVal y As Integer) As Integer
        gr.Flush()
        Return bmp.GetPixel(x, y).ToArgb()
    End Function

    <Fact>
    Sub ClearFrameCoversTheMarginAndDrawFrameLinesTheFourSides()
        Dim p = Plot()
        p.ClearFrame(Color.Red)
        ' (39, 19) lies one pixel outside the frame corner (40, 20), so ClearFrame fills a margin
        ' past the frame; blank rows 0..16 bound that margin.
        Assert.Equal(Color.Red.ToArgb(), Px(39, 19))
        Assert.Equal(Color.Red.ToArgb(), Px(280, 220))
        Assert.Equal(0, Ink(0, 0, 320, 17))
        p.DrawFrame(Color.Blue, 1)
        ' The border lies two pixels outside each side: 38 and 282 against 40 and 280, and 18 and
        ' 222 against 20 and 220.
        For Each pt In {New Point(38, 120), New Point(282, 120), New Point(160, 18), New Point(160, 222)}
            Assert.Equal(Color.Blue.ToArgb(), Px(pt.X, pt.Y))
        Next
        Assert.Equal(Color.Red.ToArgb(), Px(160, 120))
    End Sub

    <Fact>
    Sub DrawEllipseDrawsInsideTheFrameOnly()
        Dim p = Plot()
        ' An x of 12 reaches past the frame's 10, so nothing at all is drawn, not even a clipped
        ' part.
        p.DrawEllipse(2, 0.5, 12, -0.5, Color.Red, 1)
        Assert.Equal(0, Ink(0, 0, 320, 260))
        p.DrawEllipse(2, 0.5, 8, -0.5, Color.Red, 1)
        ' x = 2 maps to pixel 88 and x = 8 to pixel 232; each sample straddles an edge at row 120.
        Assert.True(Ink(86, 115, 5, 10) > 0)
        Assert.True(Ink(230, 115, 5, 10) > 0)
        ' The centre stays blank, so only the outline is drawn.
        Assert.Equal(0, Ink(120, 100, 80, 40))
    End Sub

    ' Each code leaves blank the side of the point, (160, 120), that its text must not reach.
    <Theory>
    <InlineData("CL", 0, 0, 160, 260)>
    <InlineData("CR", 160, 0, 160, 260)>
    <InlineData("BC", 0, 120, 320, 140)>
    <InlineData("TC", 0, 0, 320, 120)>
    Sub AlignedDrawtextSitsOnItsSideOfThePoint(ByVal align As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        ' The value point (5, 0) maps to pixel (160, 120).
        Plot().Drawtext("100", 5, 0, Color.Black, 10, align, 4, 4)
        Assert.True(Ink(0, 0, 320, 260) > 0)
        Assert.Equal(0, Ink(x, y, w, h))
    End Sub

    <Fact>
    Sub DrawtextWithAnUnknownCodePutsItsTopLeftAtThePoint()
        Plot().Drawtext("100", 5, 0, Color.Black, 10, "XX", 20, 20)
        ' Placing the top-left corner at the point leaves nothing above row 120 or left of column
        ' 160.
        Assert.Equal(0, Ink(0, 0, 320, 120) + Ink(0, 0, 160, 260))
        Assert.True(Ink(160, 120, 12, 12) > 0)
    End Sub

    ' Value 0 is at (160, 120); "T" is given in lower case, as StrConv makes it proper case.
    <Fact>
    Sub DrawAxisCrossesAtZeroForPlusAndDrawsTheTimeAxisForT()
        Dim p As New Graph3(gr, 40, 20, 280, 220, -5, -1, 5, 1)
        p.DrawAxis(-5, 5, -1, 1, Color.Black, 1, "+")
        ' At 24 pixels per unit, (100, 120) lies on the x axis at -2.5, and (160, 60) lies on the
        ' y axis at 0.5.
        Assert.Equal(2, Ink(100, 120, 1, 1) + Ink(160, 60, 1, 1))
        Assert.Equal(0, Ink(40, 60, 1, 1) + Ink(100, 220, 1, 1))
        gr.Clear(Color.Transparent)
        p.DrawAxis(-5, 5, -1, 1, Color.Black, 1, "t")
        ' "T" moves the vertical axis to the left edge, column 40, but keeps the horizontal axis
        ' at y = 0.
        Assert.Equal(2, Ink(100, 120, 1, 1) + Ink(40, 60, 1, 1))
        Assert.Equal(0, Ink(160, 60, 1, 1) + Ink(160, 130, 1, 1))
    End Sub

    <Fact>
    Sub DrawBoxDrawsInsideTheFrameOnly()
        Dim p = Plot()
        p.DrawBox(2, -0.5, 12, 0.5, Color.Red, 1)
        Assert.Equal(0, Ink(0, 0, 320, 260))
        p.DrawBox(2, -0.5, 8, 0.5, Color.Red, 1)
        ' The box maps to pixels 88..232 by 70..170, and each sample is the midpoint of one side.
        Assert.Equal(4, Ink(88, 120, 1, 1) + Ink(232, 120, 1, 1) + Ink(160, 70, 1, 1) + Ink(160, 170, 1, 1))
    End Sub

    ' x = 1, 2, 3... lies at pixels 64, 88, 112... Points 3 and 6 are outside the frame.
    <Fact>
    Sub ATraceIsDrawnInsideTheFrameAndBreaksAtAPointOutside()
        Dim p = Plot()
        p.DrawLine(1, 0, 2, 0, Color.Red, 1)
        p.DrawLineTo(3, 2, Color.Red, 1)
        p.DrawLineTo(4, 0, Color.Red, 1)
        p.DrawLineTo(5, 0, Color.Red, 1)
        p.DrawLineTo(6, 1.0E+12, Color.Red, 1)
        p.DrawLineTo(7, 0, Color.Red, 1)
        ' Pixels 76 and 148 are the midpoints of segments 1–2 and 4–5; the blank bands cover every
        ' segment that touches point 3 or point 6.
        Assert.Equal(2, Ink(76, 120, 1, 1) + Ink(148, 120, 1, 1))
        Assert.Equal(0, Ink(90, 0, 44, 260) + Ink(162, 0, 44, 260))
    End Sub

    ' A line from the corner, or from the first point to the second, would ink more than two pixels.
    <Fact>
    Sub PutAPointDrawsOnlyItsDotInItsColour()
        Dim p = Plot()
        p.PutAPoint(1, 0.5, Color.Red, 1)
        p.PutAPoint(3, 0.5, Color.Red, 1)
        Assert.Equal(Color.Red.ToArgb(), Px(112, 70))
        Assert.Equal(2, Ink(0, 0, 320, 260))
    End Sub

    ' (1, 0.5) is at (64, 70); at -90 degrees the text runs up from there.
    <Fact>
    Sub RotatedDrawtextTurnsAboutItsPointAndLeavesGAsItWas()
        Dim p = Plot()
        p.Drawtext("Volt", 1, 0.5, Color.Black, 10, -90)
        ' Running up from (64, 70), the text lands in columns 64..83 and rows 30..70.
        Assert.True(Ink(64, 30, 20, 41) > 0)
        Assert.Equal(0, Ink(0, 0, 20, 20))
        p.DrawLine(2, 0, 8, 0, Color.Red, 1)
        ' A line at y = 0 still hits (160, 120), which shows that the rotation no longer applies.
        Assert.Equal(Color.Red.ToArgb(), Px(160, 120))
    End Sub
End Class
