Public Module MODULE_graphicsSketches

    ''' <summary>
    ''' A sketch drawn in model units on a bitmap the size of a picture box, then shown with
    ''' RenderInPicture. The model origin is the picture's centre, x to the right and y up; a model
    ''' length times the scale given with each call is its length in pixels.
    ''' </summary>
    Public Class graphicsSketch2D
        Public Sketch As Bitmap
        Public BackColor As Color = Color.White
        Public ShowAxes As Boolean
        Public Margin As Integer
        Public SketchFont As New Font("Arial", 8)
        Private G As Graphics

        ''' <summary>Sets the sketch to the size of Target (at least 1 x 1 pixel), its background colour, axes and margin.</summary>
        Public Sub define(ByVal Target As Control, ByVal MyBackColor As Color, ByVal DrawAxes As Boolean, ByVal MyMargin As Integer)
            Dim W As Integer = 1, H As Integer = 1
            If Target IsNot Nothing Then
                W = Math.Max(1, Target.Width)
                H = Math.Max(1, Target.Height)
            End If
            define(W, H, MyBackColor, DrawAxes, MyMargin)
        End Sub

        Public Sub define(ByVal Width As Integer, ByVal Height As Integer, ByVal MyBackColor As Color, ByVal DrawAxes As Boolean, ByVal MyMargin As Integer)
            If G IsNot Nothing Then G.Dispose()
            If Sketch IsNot Nothing Then Sketch.Dispose()
            Sketch = New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            G = Graphics.FromImage(Sketch)
            G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            BackColor = MyBackColor
            ShowAxes = DrawAxes
            Margin = MyMargin
        End Sub

        ''' <summary>Fills the sketch with its background colour; with ShowAxes, draws the axes through the origin.</summary>
        Public Sub clearBackGround()
            If G Is Nothing Then define(1, 1, BackColor, ShowAxes, Margin)
            G.Clear(BackColor)
            If ShowAxes Then
                Using P As New Pen(Color.LightGray)
                    P.DashStyle = Drawing2D.DashStyle.Dot
                    G.DrawLine(P, Margin, Sketch.Height \ 2, Sketch.Width - Margin, Sketch.Height \ 2)
                    G.DrawLine(P, Sketch.Width \ 2, Margin, Sketch.Width \ 2, Sketch.Height - Margin)
                End Using
            End If
        End Sub

        Private Function SX(ByVal x As Double, ByVal ScaleX As Double) As Single
            Return CSng(Sketch.Width / 2 + x * ScaleX)
        End Function
        Private Function SY(ByVal y As Double, ByVal ScaleY As Double) As Single
            Return CSng(Sketch.Height / 2 - y * ScaleY)
        End Function

        ''' <summary>A line from (x1, y1) to (x2, y2); note the order of the arguments: both x, then both y.</summary>
        Public Sub drawline(ByVal P As Pen, ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal ScaleX As Double, ByVal ScaleY As Double)
            G.DrawLine(P, SX(x1, ScaleX), SY(y1, ScaleY), SX(x2, ScaleX), SY(y2, ScaleY))
        End Sub

        Public Sub polyline(ByVal P As Pen, ByVal xlist As IList(Of Double), ByVal ylist As IList(Of Double), ByVal Scale As Double)
            Dim Pts As PointF() = ToPoints(xlist, ylist, Scale, 0, 0)
            If Pts.Length > 1 Then G.DrawLines(P, Pts)
        End Sub

        ''' <summary>The closed polygon of the points, moved by (ShiftX, ShiftY) model units, filled and outlined.</summary>
        Public Sub drawFillPolygon(ByVal P As Pen, ByVal B As Brush, ByVal xlist As IList(Of Double), ByVal ylist As IList(Of Double), ByVal Scale As Double, ByVal ShiftX As Double, ByVal ShiftY As Double)
            Dim Pts As PointF() = ToPoints(xlist, ylist, Scale, ShiftX, ShiftY)
            If Pts.Length < 3 Then Exit Sub
            G.FillPolygon(B, Pts)
            G.DrawPolygon(P, Pts)
        End Sub

        ''' <summary>
        ''' A Width x Height rectangle (model units) at (ShiftX, ShiftY): its centre there when
        ''' Centered, else its lower left corner.
        ''' </summary>
        Public Sub drawFillRectangular(ByVal P As Pen, ByVal B As Brush, ByVal Width As Double, ByVal Height As Double, ByVal ScaleX As Double, ByVal ScaleY As Double, ByVal ShiftX As Double, ByVal ShiftY As Double, ByVal Centered As Boolean)
            Dim x0 As Double = ShiftX, y0 As Double = ShiftY
            If Centered Then
                x0 -= Width / 2
                y0 -= Height / 2
            End If
            Dim R As New RectangleF(SX(x0, ScaleX), SY(y0 + Height, ScaleY), CSng(Width * ScaleX), CSng(Height * ScaleY))
            G.FillRectangle(B, R)
            G.DrawRectangle(P, R.X, R.Y, R.Width, R.Height)
        End Sub

        ''' <summary>Text with its upper left corner at the model point (x, y).</summary>
        Public Sub drawString(ByVal x As Double, ByVal y As Double, ByVal Text As String, ByVal Scale As Double)
            G.DrawString(Text, SketchFont, Brushes.Black, SX(x, Scale), SY(y, Scale))
        End Sub

        ''' <summary>A horizontal dimension of the span x1..x2, drawn Offset model units above y1 (below when negative).</summary>
        Public Sub drawHorDim(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Text As String, ByVal Offset As Double, ByVal Scale As Double)
            Dim yd As Double = y1 + Offset
            Using P As New Pen(Color.Black, 1)
                G.DrawLine(P, SX(x1, Scale), SY(y1, Scale), SX(x1, Scale), SY(yd, Scale))
                G.DrawLine(P, SX(x2, Scale), SY(y2, Scale), SX(x2, Scale), SY(yd, Scale))
                DimensionLine(P, SX(x1, Scale), SY(yd, Scale), SX(x2, Scale), SY(yd, Scale))
            End Using
            Dim SZ As SizeF = G.MeasureString(Text, SketchFont)
            G.DrawString(Text, SketchFont, Brushes.Black, (SX(x1, Scale) + SX(x2, Scale)) / 2 - SZ.Width / 2, SY(yd, Scale) - SZ.Height)
        End Sub

        ''' <summary>A vertical dimension of the span y1..y2, drawn Offset model units right of x1 (left when negative), its text on the outer side.</summary>
        Public Sub drawVertDim(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Text As String, ByVal Offset As Double, ByVal Scale As Double)
            Dim xd As Double = x1 + Offset
            Using P As New Pen(Color.Black, 1)
                G.DrawLine(P, SX(x1, Scale), SY(y1, Scale), SX(xd, Scale), SY(y1, Scale))
                G.DrawLine(P, SX(x2, Scale), SY(y2, Scale), SX(xd, Scale), SY(y2, Scale))
                DimensionLine(P, SX(xd, Scale), SY(y1, Scale), SX(xd, Scale), SY(y2, Scale))
            End Using
            Dim SZ As SizeF = G.MeasureString(Text, SketchFont)
            Dim tx As Single = If(Offset < 0, SX(xd, Scale) - SZ.Width - 2, SX(xd, Scale) + 2)
            G.DrawString(Text, SketchFont, Brushes.Black, tx, (SY(y1, Scale) + SY(y2, Scale)) / 2 - SZ.Height / 2)
        End Sub

        ''' <summary>Shows the sketch at the upper left corner of the picture's graphics.</summary>
        Public Sub RenderInPicture(ByVal Target As Graphics)
            If Sketch Is Nothing Then Exit Sub
            Target.DrawImageUnscaled(Sketch, 0, 0)
        End Sub

        Private Sub DimensionLine(ByVal P As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            G.DrawLine(P, x1, y1, x2, y2)
            Dim a As Double = Math.Atan2(y2 - y1, x2 - x1)
            For Each End1 As PointF In {New PointF(x1, y1), New PointF(x2, y2)}
                ' ticks at 45 degrees at both ends
                G.DrawLine(P, CSng(End1.X - 4 * Math.Cos(a + Math.PI / 4)), CSng(End1.Y - 4 * Math.Sin(a + Math.PI / 4)),
                              CSng(End1.X + 4 * Math.Cos(a + Math.PI / 4)), CSng(End1.Y + 4 * Math.Sin(a + Math.PI / 4)))
            Next
        End Sub

        Private Function ToPoints(ByVal xlist As IList(Of Double), ByVal ylist As IList(Of Double), ByVal Scale As Double, ByVal ShiftX As Double, ByVal ShiftY As Double) As PointF()
            If xlist Is Nothing OrElse ylist Is Nothing Then Return New PointF() {}
            Dim n As Integer = Math.Min(xlist.Count, ylist.Count)
            Dim Pts(n - 1) As PointF
            For i As Integer = 0 To n - 1
                Pts(i) = New PointF(SX(xlist(i) + ShiftX, Scale), SY(ylist(i) + ShiftY, Scale))
            Next
            Return Pts
        End Function
    End Class

End Module
