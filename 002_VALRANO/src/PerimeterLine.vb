''' <summary>
''' A closed outline in a section plane (X across, Y up): tunnel and embankment regions.
''' </summary>
Friend Class PerimeterLine
    Public pt As New List(Of Dpoint)

    Public Function Clone() As PerimeterLine
        Dim c As New PerimeterLine
        c.pt.AddRange(pt)
        Return c
    End Function

    ''' <summary>Enclosed area (shoelace formula, absolute value; the outline may be open or closed).</summary>
    Public Function CalculateArea() As Double
        Dim n As Integer = pt.Count
        If n < 3 Then Return 0.0#
        Dim a As Double = 0.0#
        For i As Integer = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            a += pt(i).X * pt(j).Y - pt(j).X * pt(i).Y
        Next
        Return Math.Abs(a) / 2
    End Function

    ''' <summary>Y of the area centroid; the mean of the points when the area is zero.</summary>
    Public Function GetCentroidY() As Double
        Dim n As Integer = pt.Count
        If n = 0 Then Return 0.0#
        Dim a As Double = 0.0#, cy As Double = 0.0#
        For i As Integer = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            Dim cr As Double = pt(i).X * pt(j).Y - pt(j).X * pt(i).Y
            a += cr
            cy += (pt(i).Y + pt(j).Y) * cr
        Next
        If Math.Abs(a) < 0.000000001 Then
            Dim s As Double = 0.0#
            For Each p In pt
                s += p.Y
            Next
            Return s / n
        End If
        Return cy / (3 * a)
    End Function

    Public Function GetMaxY() As Double
        If pt.Count = 0 Then Return 0.0#
        Return pt.Max(Function(p) p.Y)
    End Function
    Public Function GetMinY() As Double
        If pt.Count = 0 Then Return 0.0#
        Return pt.Min(Function(p) p.Y)
    End Function
    Public Function GetMaxX() As Double
        If pt.Count = 0 Then Return 0.0#
        Return pt.Max(Function(p) p.X)
    End Function
    Public Function GetMinX() As Double
        If pt.Count = 0 Then Return 0.0#
        Return pt.Min(Function(p) p.X)
    End Function

    ''' <summary>Moves every point by (dx, dy).</summary>
    Public Sub Move(ByVal dx As Double, ByVal dy As Double)
        For i = 0 To pt.Count - 1
            pt(i) = New Dpoint With {.X = pt(i).X + dx, .Y = pt(i).Y + dy}
        Next
    End Sub
End Class

''' <summary>
''' A section outline placed in project coordinates: PT in plan X, Y and elevation Z.
''' </summary>
Friend Class PerimeterLine3D
    Public PT As New List(Of Node3D)
    ''' <summary>Indexes of the points of least and largest X and Z (section elevation), set by SetMinYminYmax; -1 until set.</summary>
    Public iXMin As Integer = -1
    Public iXMax As Integer = -1
    Public iYMIN As Integer = -1
    Public iYMAX As Integer = -1

    ''' <summary>Finds the points of least and largest plan X and elevation Z.</summary>
    Public Sub SetMinYminYmax()
        iXMin = -1 : iXMax = -1 : iYMIN = -1 : iYMAX = -1
        For i = 0 To PT.Count - 1
            If iXMin < 0 OrElse PT(i).X < PT(iXMin).X Then iXMin = i
            If iXMax < 0 OrElse PT(i).X > PT(iXMax).X Then iXMax = i
            If iYMIN < 0 OrElse PT(i).Z < PT(iYMIN).Z Then iYMIN = i
            If iYMAX < 0 OrElse PT(i).Z > PT(iYMAX).Z Then iYMAX = i
        Next
    End Sub

    Public Function Clone() As PerimeterLine3D
        Dim c As New PerimeterLine3D
        For Each p In PT
            c.PT.Add(p.Clone)
        Next
        Return c
    End Function

    ''' <summary>
    ''' Places the section outline P: a section point (X, Y) goes to plan position N1 + X·SCLX along
    ''' the unit plan vector DIR (the direction across the line), at elevation N1.z + Y·SCLY. Yref
    ''' (the callers pass N1.y) is not used for the placement.
    ''' </summary>
    Public Sub GenerateAndPosition(ByRef P As PerimeterLine, ByVal Yref As Double, ByRef DIR As sNodeCl, ByRef N1 As sNodeCl, ByVal SCLX As Double, ByVal SCLY As Double)
        PT.Clear()
        If P Is Nothing Then Exit Sub
        Dim dx As Double = DIR.x, dy As Double = DIR.y
        Dim L As Double = Math.Sqrt(dx * dx + dy * dy)
        If L <= 0 Then dx = 1 : dy = 0 : L = 1
        ' DIR is the direction across the line in plan (the callers turn each leg by -90 degrees), along which the section lies
        Dim nx As Double = dx / L, ny As Double = dy / L
        For Each q In P.pt
            PT.Add(New Node3D With {.X = N1.x + q.X * SCLX * nx, .Y = N1.y + q.X * SCLX * ny, .Z = N1.z + q.Y * SCLY})
        Next
        ' the extremes: in elevation, and across the line (the outline's own X), which the plan draws as the line's width
        SetMinYminYmax()
        For i = 0 To P.pt.Count - 1
            If P.pt(i).X < P.pt(iXMin).X Then iXMin = i
            If P.pt(i).X > P.pt(iXMax).X Then iXMax = i
        Next
    End Sub

    ''' <summary>Area of the outline in its vertical plane: horizontal distance along the outline against elevation.</summary>
    Public Function ReturnElevationArea() As Double
        Dim n As Integer = PT.Count
        If n < 3 Then Return 0.0#
        Dim s(n - 1) As Double
        For i = 0 To n - 1
            s(i) = Math.Sqrt((PT(i).X - PT(0).X) ^ 2 + (PT(i).Y - PT(0).Y) ^ 2)
        Next
        ' signed distance along the plane direction set by the farthest point
        Dim iFar As Integer = 0
        For i = 1 To n - 1
            If s(i) > s(iFar) Then iFar = i
        Next
        If s(iFar) > 0 Then
            Dim ux As Double = (PT(iFar).X - PT(0).X) / s(iFar), uy As Double = (PT(iFar).Y - PT(0).Y) / s(iFar)
            For i = 0 To n - 1
                s(i) = (PT(i).X - PT(0).X) * ux + (PT(i).Y - PT(0).Y) * uy
            Next
        End If
        Dim a As Double = 0.0#
        For i = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            a += s(i) * PT(j).Z - s(j) * PT(i).Z
        Next
        Return Math.Abs(a) / 2
    End Function

    Public Function ReturnPerimeterLength(ByVal Closed As Boolean) As Double
        Dim L As Double = 0.0#
        For i = 0 To PT.Count - 2
            L += Math.Sqrt((PT(i + 1).X - PT(i).X) ^ 2 + (PT(i + 1).Y - PT(i).Y) ^ 2 + (PT(i + 1).Z - PT(i).Z) ^ 2)
        Next
        If Closed AndAlso PT.Count > 2 Then
            Dim n As Integer = PT.Count - 1
            L += Math.Sqrt((PT(n).X - PT(0).X) ^ 2 + (PT(n).Y - PT(0).Y) ^ 2 + (PT(n).Z - PT(0).Z) ^ 2)
        End If
        Return L
    End Function
End Class

''' <summary>A path of 3D nodes (chainage paths of alignments).</summary>
Friend Class NodePath3D
    Public PT As New List(Of Node3D)

    Public Function Clone() As NodePath3D
        Dim c As New NodePath3D
        For Each p In PT
            c.PT.Add(p.Clone)
        Next
        Return c
    End Function
End Class
