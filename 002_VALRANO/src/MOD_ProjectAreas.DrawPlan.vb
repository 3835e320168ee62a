Partial Module MOD_ProjectAreas

    Partial Public Class ProjectArea

        ''' <summary>
        ''' Outlines the area on the plan with pen P (filled with Fill when given) and makes the outline
        ''' the perimeter's detection path. Project coordinates PT go through MyG (Xo + (x - Xmin)·ScaleX,
        ''' Yo + (Ymax - y)·ScaleY); an area known only in longitude/latitude is placed through the map GMP.
        ''' </summary>
        Public Sub DrawPlan(ByRef GMP As GMap.NET.WindowsForms.GMapControl, ByRef P As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush)
            Dim pts As New List(Of PointF)
            If Perimeter.PT.Count >= 2 Then
                For Each N In Perimeter.PT
                    pts.Add(New PointF(CSng(Xo + (N.x - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - N.y) * MyG.ScaleY)))
                Next
            ElseIf Perimeter.PT_GLOBAL.Count >= 2 AndAlso GMP IsNot Nothing Then
                For Each N In Perimeter.PT_GLOBAL
                    Dim L As GMap.NET.GPoint = GMP.FromLatLngToLocal(New GMap.NET.PointLatLng(N.y, N.x))
                    pts.Add(New PointF(L.X, L.Y))
                Next
            Else
                Exit Sub
            End If
            Dim GRP As New Drawing2D.GraphicsPath
            If Perimeter.IsOpen Then GRP.AddLines(pts.ToArray) Else GRP.AddPolygon(pts.ToArray)
            Perimeter.DetectPath.GRP = GRP
            If Fill IsNot Nothing AndAlso Not Perimeter.IsOpen Then g.FillPath(Fill, GRP)
            g.DrawPath(P, GRP)
        End Sub
    End Class

End Module
