''' <summary>
''' Maps a rectangle of data values onto a pixel rectangle of a caller's Graphics and draws axes,
''' frames, boxes, ellipses, points, lines and text there in data units. The constructor fixes the
''' scales and offsets once. Every drawing method then calls PCnv, which writes the pixel results
''' into the shared xx1, yy1, xx2 and yy2 fields that the method reads right after. Shapes are drawn
''' only when their pixel points lie strictly inside the frame, a border 2 pixels outside the plot
''' rectangle. PutAPoint and DrawLine leave a pen position in xOld and yOld that DrawLineTo
''' continues from, so a polyline starts with one of them.
''' </summary>
Public Class Graph3
    ''' <summary>
    ''' xOld and yOld hold the last pixel pen position; zx and zy are the pixel positions of data
    ''' value 0 on each axis.
    ''' </summary>
    Protected xOld As Single, yOld As Single, zx As Single, zy As Single
    ''' <summary>
    ''' Pixel results of the latest PCnv call, overwritten by every drawing method.
    ''' </summary>
    Protected xx1 As Single, xx2 As Single, yy1 As Single, yy2 As Single
    ''' <summary>
    ''' Frame bounds in pixels, 2 pixels outside the plot rectangle; a point must lie strictly
    ''' between them to be drawn.
    ''' </summary>
    Protected Lx1 As Single, Lx2 As Single, Ly1 As Single, Ly2 As Single
    ''' <summary>
    ''' Pixels per data unit; ky is negative so that larger y values go up the screen.
    ''' </summary>
    Protected kx As Single, ky As Single
    ''' <summary>
    ''' Pen and brush are shared by all methods; each call sets the color and width it needs, and
    ''' those settings stay until the next call changes them.
    ''' </summary>
    Protected MyPen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
    Protected MyBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
    Protected g As System.Drawing.Graphics

    Sub New(ByRef f As System.Drawing.Graphics, _
    ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, _
    ByVal xn1 As Single, ByVal yn1 As Single, ByVal xn2 As Single, ByVal yn2 As Single)
        Lx1 = x1 - 2
        Lx2 = x2 + 2
        Ly1 = y1 - 2
        Ly2 = y2 + 2
        g = f
        ' With pixels 50..250 for data 0..10, kx is 20, and with pixels 20..220 for data 0..100,
        ' ky is -2.
        kx = (x2 - x1) / (xn2 - xn1) : ky = -(y2 - y1) / (yn2 - yn1)
        ' Data xn1 lands on pixel x1 and data yn1 on the bottom pixel y2; in the example zx is 50
        ' and zy is 220, so data (5, 50) maps to pixel (150, 120).
        zx = x1 + -xn1 * kx : zy = y2 + -yn1 * ky
    End Sub

    ''' <summary>
    ''' Converts two data points to pixels at once; callers with a single point pass zeros for the
    ''' second and ignore xx2 and yy2.
    ''' </summary>
    Sub PCnv(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        ' Clamping to plus or minus 10^9 keeps CInt inside the Integer range, where it would
        ' otherwise throw; CInt rounds halves to even.
        If zx + kx * x1 > 10 ^ 9 Then
            xx1 = 10 ^ 9
        ElseIf zx + kx * x1 < -10 ^ 9 Then
            xx1 = -10 ^ 9
        Else
            xx1 = CInt(zx + kx * x1)
        End If

        If zx + kx * x2 > 10 ^ 9 Then
            xx2 = 10 ^ 9
        ElseIf zx + kx * x2 < -10 ^ 9 Then
            xx2 = -10 ^ 9
        Else
            xx2 = CInt(zx + kx * x2)
        End If

        If zy + ky * y1 > 10 ^ 9 Then
            yy1 = 10 ^ 9
        ElseIf zy + ky * y1 < -10 ^ 9 Then
            yy1 = -10 ^ 9
        Else
            yy1 = CInt(zy + ky * y1)
        End If

        If zy + ky * y2 > 10 ^ 9 Then
            yy2 = 10 ^ 9
        ElseIf zy + ky * y2 < -10 ^ 9 Then
            yy2 = -10 ^ 9
        Else
            yy2 = CInt(zy + ky * y2)
        End If
    End Sub


    Sub DrawAxis(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer, ByVal index As String)
        Dim Xo1 As Single, Xo2 As Single, YO1 As Single, YO2 As Single
        MyPen.Width = wl : MyPen.Color = cl
        PCnv(x1, y1, x2, y2)
        Xo1 = xx1 : Xo2 = xx2 : YO1 = yy1 : YO2 = yy2
        ' The pixels of value 0, where "T" and "+" draw their axes.
        PCnv(0, 0, 0, 0)
        ' Proper case turns a lower-case letter into the upper-case one the cases expect; any
        ' other index draws nothing.
        index = StrConv(index, VbStrConv.ProperCase)
        Select Case index
            ' Horizontal axis at data y 0 across x1..x2, vertical axis along the left edge at x1.
            Case "T"
                g.DrawLine(MyPen, Xo1, yy1, Xo2, yy1)
                g.DrawLine(MyPen, Xo1, YO1, Xo1, YO2)
            ' Horizontal axis along y1, vertical axis along x1.
            Case "L"
                g.DrawLine(MyPen, Xo1, YO1, Xo2, YO1)
                g.DrawLine(MyPen, Xo1, YO2, Xo1, YO1)
            ' Horizontal axis along y2, vertical axis along x1.
            Case "R"
                g.DrawLine(MyPen, Xo1, YO2, Xo2, YO2)
                g.DrawLine(MyPen, Xo1, YO2, Xo1, YO1)
            ' Both axes pass through data zero, crossing at (0, 0).
            Case "+"
                g.DrawLine(MyPen, Xo1, yy1, Xo2, yy1)
                g.DrawLine(MyPen, xx1, YO1, xx1, YO2)
        End Select
    End Sub

    Sub DrawFrame(ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        MyPen.Color = cl : MyPen.Width = wl
        g.DrawLine(MyPen, Lx1, Ly1, Lx1, Ly2)
        g.DrawLine(MyPen, Lx2, Ly1, Lx2, Ly2)
        g.DrawLine(MyPen, Lx1, Ly1, Lx2, Ly1)
        g.DrawLine(MyPen, Lx1, Ly2, Lx2, Ly2)
    End Sub
    ''' <summary>
    ''' Fills the whole frame, erasing everything plotted inside it.
    ''' </summary>
    Sub ClearFrame(ByVal cl As System.Drawing.Color)
        Dim MyBrush1 As New System.Drawing.SolidBrush(cl)
        g.FillRectangle(MyBrush1, Lx1, Ly1, Lx2 - Lx1, Ly2 - Ly1)
        MyBrush1.Dispose()
    End Sub

    Sub DrawBox(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        PCnv(x1, y1, x2, y2)
        ' Both corners must be strictly inside the frame; a box with any corner outside is skipped
        ' whole, not clipped.
        If (xx1 > Lx1 And xx1 < Lx2 And yy1 < Ly2 And yy1 > Ly1 And xx2 > Lx1 And xx2 < Lx2 And yy2 < Ly2 And yy2 > Ly1) Then
            MyPen.Color = cl : MyPen.Width = wl
            g.DrawLine(MyPen, xx1, yy1, xx1, yy2)
            g.DrawLine(MyPen, xx2, yy1, xx2, yy2)
            g.DrawLine(MyPen, xx1, yy1, xx2, yy1)
            g.DrawLine(MyPen, xx1, yy2, xx2, yy2)
        End If
    End Sub

    Sub DrawEllipse(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        PCnv(x1, y1, x2, y2)
        If (xx1 > Lx1 And xx1 < Lx2 And yy1 < Ly2 And yy1 > Ly1) And _
        (xx2 > Lx1 And xx2 < Lx2 And yy2 < Ly2 And yy2 > Ly1) Then
            MyPen.Color = cl : MyPen.Width = wl
            ' Width and height are positive only when x1 < x2 and, since ky is negative, y1 > y2
            ' in data units.
            g.DrawEllipse(MyPen, xx1, yy1, xx2 - xx1, yy2 - yy1)
        End If
    End Sub

    Sub PutAPoint(ByVal x As Double, ByVal y As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        MyBrush.Color = cl : MyPen.Width = wl
        PCnv(x, y, 0, 0)
        If xx1 > Lx1 And xx1 < Lx2 And yy1 < Ly2 And yy1 > Ly1 Then
            g.FillRectangle(MyBrush, xx1, yy1, 1, 1)
        End If
        ' The pen position is recorded even when the point is outside, so a following DrawLineTo
        ' from it draws nothing.
        xOld = xx1 : yOld = yy1
    End Sub

    Sub DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        PCnv(x1, y1, x2, y2)
        MyPen.Color = cl : MyPen.Width = wl
        If xx1 > Lx1 And xx1 < Lx2 And yy1 < Ly2 And yy1 > Ly1 And xx2 > Lx1 And xx2 < Lx2 And yy2 < Ly2 And yy2 > Ly1 Then
            g.DrawLine(MyPen, xx1, yy1, xx2, yy2)
        End If
        ' The end point becomes the pen position whether or not the line was drawn.
        xOld = xx2 : yOld = yy2
    End Sub

    Sub DrawLineTo(ByVal x As Double, ByVal y As Double, ByVal cl As System.Drawing.Color, ByVal wl As Integer)
        MyPen.Color = cl : MyPen.Width = wl
        PCnv(x, y, 0, 0)
        ' A segment is drawn only if both of its ends are inside the frame; either way the new
        ' point becomes the start of the next segment.
        If xx1 > Lx1 And xx1 < Lx2 And yy1 < Ly2 And yy1 > Ly1 And xOld > Lx1 And xOld < Lx2 And yOld < Ly2 And yOld > Ly1 Then
            g.DrawLine(MyPen, xOld, yOld, xx1, yy1)
        End If
        xOld = xx1 : yOld = yy1
    End Sub

    Sub Drawtext(ByVal s As String, ByVal x As Double, ByVal y As Double, _
    ByVal cl As System.Drawing.Color, ByVal fsize As Integer, ByVal Align As String, _
    ByVal xs As Single, ByVal ys As Single)
        Dim MyFont As System.Drawing.Font
        Dim textHeight As Single, textWidth As Single
        MyFont = New System.Drawing.Font("System", fsize, System.Drawing.FontStyle.Regular)
        MyBrush.Color = cl
        PCnv(x, y, 0, 0)
        textHeight = CSng(fsize)
        ' Text width is estimated at fsize pixels per character rather than measured.
        textWidth = textHeight * Len(s)
        ' The first letter places the text vertically: C centres it on the point, B ends it ys
        ' above the point and T starts it ys below. The second letter places it horizontally: L
        ' starts xs to the right, C centres it and R ends it xs to the left. For "Hi" at size 10,
        ' CC moves the corner 10 left and 5 up, and any other code leaves the text's top-left at
        ' the point.
        Select Case Align
            Case "CL"
                xx1 += xs : yy1 -= textHeight / 2
            Case "CC"
                xx1 -= textWidth / 2 : yy1 -= textHeight / 2
            Case "CR"
                xx1 = xx1 - xs - textWidth : yy1 -= textHeight / 2
            Case "BL"
                xx1 += xs : yy1 = yy1 - textHeight - ys
            Case "BC"
                xx1 -= textWidth / 2 : yy1 = yy1 - textHeight - ys
            Case "BR"
                xx1 = xx1 - xs - textWidth : yy1 = yy1 - textHeight - ys
            Case "TL"
                xx1 += xs : yy1 += ys
            Case "TC"
                xx1 -= textWidth / 2 : yy1 += ys
            Case "TR"
                xx1 = xx1 - xs - textWidth : yy1 += ys
        End Select
        g.DrawString(s, MyFont, MyBrush, xx1, yy1)
        MyFont.Dispose()
    End Sub

    ''' <summary>
    ''' Draws text with its top-left corner at the point, turned fAngle degrees about it, clockwise
    ''' on screen for positive angles; no alignment is applied.
    ''' </summary>
    Sub Drawtext(ByVal s As String, ByVal x As Double, ByVal y As Double, _
    ByVal cl As System.Drawing.Color, ByVal fsize As Integer, ByVal fAngle As Integer)
        Dim MyFont As System.Drawing.Font
        MyFont = New System.Drawing.Font("MS明朝", fsize, System.Drawing.FontStyle.Regular)
        MyBrush.Color = cl
        PCnv(x, y, 0, 0)

        ' Moves the origin to the point and turns about it, so the text drawn at the origin stands
        ' at the point, turned.
        g.TranslateTransform(xx1, yy1)
        g.RotateTransform(CSng(fAngle))
        g.DrawString(s, MyFont, MyBrush, 0, 0)
        MyFont.Dispose()
        ' Reverses the rotation and the move so later drawing on g is neither turned nor moved.
        g.RotateTransform(CSng(-fAngle))
        g.TranslateTransform(-xx1, -yy1)
    End Sub
End Class
