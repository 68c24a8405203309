''' <summary>
''' A window whose Paint handler draws a framed plot of a sampled sine through Graph3.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New PlotForm())
    End Sub
End Module

Public Class PlotForm
    Inherits Form

    Sub New()
        Text = "Graph3"
        ClientSize = New Size(420, 300)
    End Sub

    Private Sub PlotForm_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        ' The frame spans pixels 70..400 by 20..260 and maps values 0..10 by -1..1, so one unit of
        ' x is 33 pixels and one unit of y is 120 pixels.
        Dim gr As New Graph3(e.Graphics, 70, 20, 400, 260, 0, -1, 10, 1)
        gr.ClearFrame(Color.White)
        gr.DrawFrame(Color.Black, 1)
        gr.DrawAxis(0, 10, -1, 1, Color.Gray, 1, "T")
        ' DrawLine draws the first segment, 0 to 0.1, and the loop from i = 2 continues the trace
        ' with DrawLineTo up to x = 10.
        gr.DrawLine(0, 0, 0.1, Math.Sin(0.1), Color.Blue, 1)
        For i = 2 To 100
            gr.DrawLineTo(i / 10, Math.Sin(i / 10), Color.Blue, 1)
        Next
        For v = -1 To 1
            ' "CR" keeps each label to the left of its point at x = 0, and "TC" below, as the
            ' alignment test shows.
            gr.Drawtext(CStr(v), 0, v, Color.Black, 8, "CR", 6, 0)
        Next
        For t = 0 To 10 Step 5
            gr.Drawtext(CStr(t), t, -1, Color.Black, 8, "TC", 0, 6)
        Next
        ' x = -1.8 lands near pixel 11 and y = -0.15 near 158, left of the frame, with the text
        ' running upwards.
        gr.Drawtext("Volt", -1.8, -0.15, Color.Black, 10, -90)
    End Sub
End Class
