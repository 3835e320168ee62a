''' <summary>
''' DetectionPath: the screen outline of a drawn item, used to find the item under the mouse
''' (IsDetected) and to outline it when selected (IsSelected, Draw).
''' </summary>
Partial Module MOD_NewDrawingFunctions
    Public Class DetectionPath
        Public GRP As New Drawing2D.GraphicsPath
        Public Property IsSelected As Boolean

        ''' <summary>Half-width in pixels of the band around the outline that still counts as a hit.</summary>
        Public Const DetectionTolerancePixels As Single = 4.0F

        Public Sub New()
        End Sub

        ''' <summary>Starts the outline with the rectangle (X, Y, Width, Height) when it has a size.</summary>
        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
            If Width > 0 AndAlso Height > 0 Then GRP.AddRectangle(New RectangleF(X, Y, Width, Height))
        End Sub

        ''' <summary>True when the screen point lies inside the outline or within the tolerance of its lines.</summary>
        Public Function IsDetected(ByVal MyX As Single, ByVal MyY As Single) As Boolean
            If GRP Is Nothing OrElse GRP.PointCount = 0 Then Return False
            If GRP.IsVisible(MyX, MyY) Then Return True
            Using P As New Pen(Color.Black, 2 * DetectionTolerancePixels)
                Return GRP.IsOutlineVisible(MyX, MyY, P)
            End Using
        End Function

        Public Sub Draw(ByRef g As Graphics, ByVal MyColor As Color)
            If GRP Is Nothing OrElse GRP.PointCount = 0 Then Exit Sub
            Using P As New Pen(MyColor, 2)
                g.DrawPath(P, GRP)
            End Using
        End Sub

        ''' <summary>
        ''' Sets D's outline to the sliding mass of surface S on the screen: along the slice bases
        ''' from the first to the last slice, then back along the slice tops. Model points are moved
        ''' by (DXmodel, DYmodel) and drawn as Xo + (x - Xmin)·ScaleX, Yo + (Ymax - y)·ScaleY.
        ''' </summary>
        Public Sub GenerateFromSlopeSurfaceDirect(ByRef S As MOD_SlopeStabl.SlidingSurface, ByVal DXmodel As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal DYmodel As Double, ByRef D As DetectionPath)
            If D Is Nothing Then D = Me
            If D.GRP Is Nothing Then D.GRP = New Drawing2D.GraphicsPath Else D.GRP.Reset()
            If S Is Nothing OrElse S.Slices Is Nothing Then Exit Sub
            Dim n As Integer = S.Slices.GetUpperBound(0)
            If n < 0 Then Exit Sub
            Dim P As New List(Of PointF)
            For i As Integer = 0 To n
                P.Add(ToScreen(S.Slices(i).Xs1, S.Slices(i).Zs1, DXmodel, DYmodel, Xo, Yo, MyG))
            Next
            P.Add(ToScreen(S.Slices(n).Xs2, S.Slices(n).Zs2, DXmodel, DYmodel, Xo, Yo, MyG))
            P.Add(ToScreen(S.Slices(n).Xs2, S.Slices(n).ZT2, DXmodel, DYmodel, Xo, Yo, MyG))
            For i As Integer = n To 0 Step -1
                P.Add(ToScreen(S.Slices(i).Xs1, S.Slices(i).ZT1, DXmodel, DYmodel, Xo, Yo, MyG))
            Next
            D.GRP.AddLines(P.ToArray)
            D.GRP.CloseFigure()
        End Sub

        Private Shared Function ToScreen(ByVal x As Double, ByVal y As Double, ByVal DX As Double, ByVal DY As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting) As PointF
            Return New PointF(CSng(Xo + (x + DX - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - (y + DY)) * MyG.ScaleY))
        End Function
    End Class
End Module
