Partial Module Mod_Math

    ''' <summary>True when (X, Y) lies inside the polygon of the CAD nodes L (x, y), as the other PointInPolygon overloads.</summary>
    Public Function PointInPolygon(ByRef L As List(Of sNodeCl), ByVal X As Double, ByVal Y As Double) As Boolean
        If L Is Nothing Then Return False
        Return PointInRing(L.Select(Function(p) p.x).ToArray, L.Select(Function(p) p.y).ToArray, X, Y)
    End Function

End Module
