''' <summary>
''' The loaded monitoring site (inclinometers, sensors, topographic sets) shown on the project plan,
''' the plan's view options for it, and the drawing of monitoring graphs on the plan.
''' </summary>
Module MOD_InclinoViewer

    ''' <summary>The monitoring site of the project; Nothing when none is loaded.</summary>
    Public MySite As Saite
    ''' <summary>Display date and shown item kinds of the monitoring site.</summary>
    Public MyOptions As New SensorFilterOptions
    ''' <summary>Mouse-over state of the site's plan symbols.</summary>
    Public SiteImage As New SitePlanImage

    ''' <summary>Graph size on the plan in pixels.</summary>
    Public Const GraphWidthPixels As Integer = 160
    Public Const GraphHeightPixels As Integer = 120

    ''' <summary>Tracks which inclinometer symbols lie under the mouse.</summary>
    Public Class SitePlanImage
        Public DetectedInclinometers As New List(Of Integer)

        ''' <summary>Marks the inclinometers whose symbol lies under (X, Y) as selected; IsOver tells whether any does.</summary>
        Public Sub SetDetectedInclinometers(ByVal X As Single, ByVal Y As Single, ByRef S As Saite, ByRef IsOver As Boolean)
            DetectedInclinometers.Clear()
            IsOver = False
            If S Is Nothing Then Exit Sub
            DetectedInclinometers = S.DetectedInclinometerList(X, Y)
            For i = 0 To S.Inclinometers.Count - 1
                If S.Inclinometers(i).DetectPath IsNot Nothing Then S.Inclinometers(i).DetectPath.IsSelected = DetectedInclinometers.Contains(i)
            Next
            IsOver = DetectedInclinometers.Count > 0
        End Sub
    End Class

    ''' <summary>Screen rectangle of a graph container: its X, Y read as PositionType says (model units, pixels or percent of the view).</summary>
    Public Function GraphRectangle(ByRef C As GraphContainer, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer) As RectangleF
        Dim X As Single, Y As Single
        Select Case C.PositionType
            Case MODgraphs.EnumGraphPosition.pixel
                X = CSng(C.x) : Y = CSng(C.y)
            Case MODgraphs.EnumGraphPosition.percent
                X = CSng(Xo + C.x / 100.0 * (MyG.Xmax - MyG.Xmin) * MyG.ScaleX)
                Y = CSng(Yo + C.y / 100.0 * (MyG.Ymax - MyG.Ymin) * MyG.ScaleY)
            Case Else
                X = CSng(Xo + (C.x - MyG.Xmin) * MyG.ScaleX)
                Y = CSng(Yo + (MyG.Ymax - C.y) * MyG.ScaleY)
        End Select
        Return New RectangleF(X, Y, GraphWidthPixels, GraphHeightPixels)
    End Function

    ''' <summary>
    ''' Draws a graph container on the plan: a framed box with the title and the curve (Xv, Yv) scaled
    ''' into it (Y downwards when YDown), and sets the container's detection path to the box.
    ''' </summary>
    Public Sub DrawGraphContainer(ByRef g As Graphics, ByRef C As GraphContainer, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Xv As List(Of Double), ByVal Yv As List(Of Double), ByVal YDown As Boolean)
        If C Is Nothing OrElse Not C.IsVisible Then Exit Sub
        Dim R As RectangleF = GraphRectangle(C, MyG, Xo, Yo)
        Using B As New SolidBrush(Color.FromArgb(220, Color.White))
            g.FillRectangle(B, R)
        End Using
        g.DrawRectangle(Pens.Black, R.X, R.Y, R.Width, R.Height)
        g.DrawString(C.Title, MOD_DrawDeepEX2D.MyFontSmall, Brushes.Black, R.X + 2, R.Y + 2)
        If Xv IsNot Nothing AndAlso Yv IsNot Nothing AndAlso Xv.Count > 1 AndAlso Xv.Count = Yv.Count Then
            Dim x1 As Double = Xv.Min, x2 As Double = Xv.Max, y1 As Double = Yv.Min, y2 As Double = Yv.Max
            If x2 - x1 < 0.000000001 Then x1 -= 1 : x2 += 1
            If y2 - y1 < 0.000000001 Then y1 -= 1 : y2 += 1
            Dim Top As Single = R.Y + 16, H As Single = R.Height - 20, W As Single = R.Width - 8
            Dim P(Xv.Count - 1) As PointF
            For i = 0 To Xv.Count - 1
                Dim fy As Double = (Yv(i) - y1) / (y2 - y1)
                If Not YDown Then fy = 1 - fy
                P(i) = New PointF(CSng(R.X + 4 + (Xv(i) - x1) / (x2 - x1) * W), CSng(Top + fy * H))
            Next
            g.DrawLines(Pens.Blue, P)
        End If
        C.MyDetectPath = New MOD_NewDrawingFunctions.DetectionPath(R.X, R.Y, R.Width, R.Height)
    End Sub

    ''' <summary>The inclinometer graphs on the plan: displacement against depth on the display date.</summary>
    Public Class InclinoGraphContainerDrawing
        Public Shared Sub DrawContainersOnProjectPlan(ByRef g As Graphics, ByRef L As MOD_InclinoGraphController.InclinoGraphContainerList, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByVal DisplayDate As Date, ByVal DrawLeader As Boolean, ByRef S As Saite, ByRef MyI As MODprojectInfo.ProjectInformation)
            If L Is Nothing OrElse S Is Nothing Then Exit Sub
            For Each c In L.Items
                If c.InclinoIndex < 0 OrElse c.InclinoIndex >= S.Inclinometers.Count Then Continue For
                Dim I As Inclino = S.Inclinometers(c.InclinoIndex)
                Dim iR As Integer = I.ReturnReadingIndexOnDate(DisplayDate)
                Dim Xv As New List(Of Double), Yv As New List(Of Double)
                If iR >= 0 AndAlso iR < I.Disp.Count Then
                    For k = 0 To Math.Min(I.Depth.Count, I.Disp(iR).Count) - 1
                        Xv.Add(I.Disp(iR)(k))
                        Yv.Add(I.Depth(k))
                    Next
                End If
                c.MyGraph.Title = I.Name & " " & DisplayDate.ToShortDateString
                DrawGraphContainer(g, c.MyGraph, MyG, Xo, Yo, Xv, Yv, True)
                If DrawLeader AndAlso c.MyGraph.IsVisible Then
                    Dim R As RectangleF = GraphRectangle(c.MyGraph, MyG, Xo, Yo)
                    g.DrawLine(Pens.Gray, CSng(Xo + (I.X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - I.Y) * MyG.ScaleY), R.X, R.Y)
                End If
            Next
        End Sub
    End Class

End Module
