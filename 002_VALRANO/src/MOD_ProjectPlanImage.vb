''' <summary>Images laid under the project plan (scanned plans, photos), each placed on a model rectangle.</summary>
Module MOD_ProjectPlanImage

    ''' <summary>The images shown under the plan, drawn in list order.</summary>
    Public PlanImages As New List(Of ProjectPlanImage)

    Public Class ProjectPlanImage
        Public Name As String = ""
        Public Image As Image
        ''' <summary>Model coordinates of the image's top-left and bottom-right corners.</summary>
        Public X1 As Double, Y1 As Double, X2 As Double, Y2 As Double
        Public IsVisible As Boolean = True

        ''' <summary>Draws the visible images with opacity Alpha (0-255), the model rectangle mapped through MyG: Xo + (X - Xmin)·ScaleX, Yo + (Ymax - Y)·ScaleY.</summary>
        Public Shared Sub DrawImages(ByRef L As List(Of ProjectPlanImage), ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal Alpha As Integer, ByVal Xo As Integer, ByVal Yo As Integer)
            If L Is Nothing OrElse g Is Nothing Then Exit Sub
            Dim CM As New Imaging.ColorMatrix With {.Matrix33 = Math.Max(0, Math.Min(255, Alpha)) / 255.0F}
            Using IA As New Imaging.ImageAttributes
                IA.SetColorMatrix(CM)
                For Each P In L
                    If P Is Nothing OrElse P.Image Is Nothing OrElse Not P.IsVisible Then Continue For
                    Dim L1 As Single = CSng(Xo + (Math.Min(P.X1, P.X2) - MyG.Xmin) * MyG.ScaleX)
                    Dim T1 As Single = CSng(Yo + (MyG.Ymax - Math.Max(P.Y1, P.Y2)) * MyG.ScaleY)
                    Dim W As Single = CSng(Math.Abs(P.X2 - P.X1) * MyG.ScaleX)
                    Dim H As Single = CSng(Math.Abs(P.Y2 - P.Y1) * MyG.ScaleY)
                    If W < 1 OrElse H < 1 Then Continue For
                    g.DrawImage(P.Image, Rectangle.Round(New RectangleF(L1, T1, W, H)), 0, 0, P.Image.Width, P.Image.Height, GraphicsUnit.Pixel, IA)
                Next
            End Using
        End Sub
    End Class

End Module
