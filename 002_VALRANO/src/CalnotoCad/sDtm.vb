Namespace calnotoCad.Dtm

    ''' <summary>
    ''' Triangle of a terrain model: its index in the model's triangle list and the indices of its
    ''' three vertices in the vertex list, counter-clockwise in plan.
    ''' </summary>
    Public Class sDtmTriangleL
        Public id As Integer
        Public v0 As Integer
        Public v1 As Integer
        Public v2 As Integer
    End Class

    ''' <summary>
    ''' The stored form of a terrain model: its vertices and triangles only.
    ''' </summary>
    Public Class sDtmLite
        Public vertexList As New List(Of sDtmVertexL)
        Public triangleList As New List(Of sDtmTriangleL)
    End Class

    ''' <summary>
    ''' Terrain model: a Delaunay triangulation of surveyed points, with triangle search by a grid of
    ''' plan cells and linear interpolation of the elevation inside a triangle. Vertices keep the
    ''' order they were imported in, so triangle vertex indices point into the caller's point list.
    ''' </summary>
    Public Class sDtm
        Public vertexList As New List(Of sDtmVertexL)
        Public triangleList As New List(Of sDtmTriangleL)

        ''' <summary>
        ''' Longest triangle edge in plan: every vertex of a triangle holding a point lies within
        ''' this distance of the point.
        ''' </summary>
        Public VertexSearchRange As Double

        ' plan grid of triangle indices, built by InitializeSearches
        Private gridX0 As Double, gridY0 As Double, gridCell As Double
        Private gridNx As Integer, gridNy As Integer
        Private grid As List(Of Integer)(,)

        Public Sub Initialize()
            vertexList = New List(Of sDtmVertexL)
            triangleList = New List(Of sDtmTriangleL)
            VertexSearchRange = 0
            grid = Nothing
        End Sub

        ''' <summary>
        ''' Adds the points as vertices, with id set to their index.
        ''' </summary>
        Public Sub importFromTopoPoints(ByRef points As List(Of sVector3))
            For Each p In points
                vertexList.Add(New sDtmVertexL With {.x = p.x, .y = p.y, .z = p.z, .id = vertexList.Count})
            Next
        End Sub

        Public Sub importFromDTMlite(ByRef dtml As sDtmLite)
            vertexList = New List(Of sDtmVertexL)(dtml.vertexList)
            triangleList = New List(Of sDtmTriangleL)(dtml.triangleList)
            InitializeSearches()
        End Sub

        Public Function generateDTMlite() As sDtmLite
            Dim lite As New sDtmLite
            lite.vertexList.AddRange(vertexList)
            lite.triangleList.AddRange(triangleList)
            Return lite
        End Function

        ''' <summary>
        ''' Delaunay triangulation of the vertices in plan (Bowyer-Watson, points taken in x order so
        ''' that triangles left behind the sweep are set aside). A point repeating another in plan is
        ''' left out of the triangles.
        ''' </summary>
        Public Sub Triangulate()
            triangleList = New List(Of sDtmTriangleL)
            Dim n As Integer = vertexList.Count
            If n < 3 Then
                InitializeSearches()
                Exit Sub
            End If
            ' local coordinates around the lower-left corner keep the arithmetic accurate
            Dim x0 As Double = vertexList.Min(Function(v) v.x), y0 As Double = vertexList.Min(Function(v) v.y)
            Dim px(n + 2) As Double, py(n + 2) As Double
            For i = 0 To n - 1
                px(i) = vertexList(i).x - x0
                py(i) = vertexList(i).y - y0
            Next
            Dim w As Double = Math.Max(px.Take(n).Max(), py.Take(n).Max())
            If w <= 0 Then w = 1
            ' super triangle, well outside all points
            px(n) = -10 * w : py(n) = -10 * w
            px(n + 1) = 30 * w : py(n + 1) = -10 * w
            px(n + 2) = 0.5 * w : py(n + 2) = 30 * w

            Dim order = Enumerable.Range(0, n).OrderBy(Function(i) px(i)).ThenBy(Function(i) py(i)).ToList()
            Dim open As New List(Of Integer())
            Dim closed As New List(Of Integer())
            open.Add(New Integer() {n, n + 1, n + 2})
            Dim circ As New List(Of Double())
            circ.Add(Circumcircle(px, py, n, n + 1, n + 2))
            Dim tol As Double = w * 0.000000000001
            Dim prev As Integer = -1

            For Each ip In order
                If prev >= 0 AndAlso Math.Abs(px(ip) - px(prev)) <= tol AndAlso Math.Abs(py(ip) - py(prev)) <= tol Then Continue For
                prev = ip
                Dim edges As New List(Of Integer())
                For t = open.Count - 1 To 0 Step -1
                    Dim c = circ(t)
                    Dim dx As Double = px(ip) - c(0)
                    If dx > 0 AndAlso dx * dx > c(2) Then
                        ' the sweep has passed this circle: no later point can fall in it
                        closed.Add(open(t))
                        open.RemoveAt(t) : circ.RemoveAt(t)
                        Continue For
                    End If
                    Dim dy As Double = py(ip) - c(1)
                    If dx * dx + dy * dy < c(2) Then
                        Dim tr = open(t)
                        edges.Add(New Integer() {tr(0), tr(1)})
                        edges.Add(New Integer() {tr(1), tr(2)})
                        edges.Add(New Integer() {tr(2), tr(0)})
                        open.RemoveAt(t) : circ.RemoveAt(t)
                    End If
                Next
                ' the edges met twice lie inside the cavity; the others bound it
                Dim count As New Dictionary(Of Long, Integer)
                For Each e In edges
                    Dim k = EdgeKey(e(0), e(1))
                    count(k) = If(count.ContainsKey(k), count(k), 0) + 1
                Next
                For Each e In edges
                    If count(EdgeKey(e(0), e(1))) = 1 Then
                        open.Add(New Integer() {e(0), e(1), ip})
                        circ.Add(Circumcircle(px, py, e(0), e(1), ip))
                    End If
                Next
            Next
            closed.AddRange(open)

            For Each tr In closed
                If tr(0) >= n OrElse tr(1) >= n OrElse tr(2) >= n Then Continue For
                Dim area2 As Double = (px(tr(1)) - px(tr(0))) * (py(tr(2)) - py(tr(0))) - (px(tr(2)) - px(tr(0))) * (py(tr(1)) - py(tr(0)))
                If Math.Abs(area2) <= tol * w Then Continue For
                Dim t As New sDtmTriangleL With {.id = triangleList.Count, .v0 = tr(0)}
                If area2 > 0 Then
                    t.v1 = tr(1) : t.v2 = tr(2)
                Else
                    t.v1 = tr(2) : t.v2 = tr(1)
                End If
                triangleList.Add(t)
            Next
            InitializeSearches()
        End Sub

        Private Shared Function EdgeKey(a As Integer, b As Integer) As Long
            Return CLng(Math.Min(a, b)) << 32 Or CLng(Math.Max(a, b))
        End Function

        ''' <summary>
        ''' Centre x, y and squared radius of the circle through three points.
        ''' </summary>
        Private Shared Function Circumcircle(px() As Double, py() As Double, a As Integer, b As Integer, c As Integer) As Double()
            Dim bx As Double = px(b) - px(a), by As Double = py(b) - py(a)
            Dim cx As Double = px(c) - px(a), cy As Double = py(c) - py(a)
            Dim d As Double = 2 * (bx * cy - by * cx)
            If d = 0 Then
                ' collinear: a circle so large that it holds every later point
                Return New Double() {px(a), py(a), Double.MaxValue}
            End If
            Dim b2 As Double = bx * bx + by * by, c2 As Double = cx * cx + cy * cy
            Dim ux As Double = (cy * b2 - by * c2) / d
            Dim uy As Double = (bx * c2 - cx * b2) / d
            Return New Double() {px(a) + ux, py(a) + uy, ux * ux + uy * uy}
        End Function

        ''' <summary>
        ''' Builds the plan grid of triangles and sets VertexSearchRange.
        ''' </summary>
        Public Sub InitializeSearches()
            grid = Nothing
            VertexSearchRange = 0
            If triangleList.Count = 0 Then Exit Sub
            Dim xmin = Double.MaxValue, ymin = Double.MaxValue, xmax = Double.MinValue, ymax = Double.MinValue
            For Each t In triangleList
                For Each iv In {t.v0, t.v1, t.v2}
                    Dim v = vertexList(iv)
                    xmin = Math.Min(xmin, v.x) : xmax = Math.Max(xmax, v.x)
                    ymin = Math.Min(ymin, v.y) : ymax = Math.Max(ymax, v.y)
                Next
                VertexSearchRange = Math.Max(VertexSearchRange, Math.Max(PlanDistance(t.v0, t.v1), Math.Max(PlanDistance(t.v1, t.v2), PlanDistance(t.v2, t.v0))))
            Next
            Dim side As Integer = Math.Max(1, CInt(Math.Sqrt(triangleList.Count)))
            gridCell = Math.Max(xmax - xmin, ymax - ymin) / side
            If gridCell <= 0 Then gridCell = 1
            gridX0 = xmin : gridY0 = ymin
            gridNx = CInt(Math.Floor((xmax - xmin) / gridCell)) + 1
            gridNy = CInt(Math.Floor((ymax - ymin) / gridCell)) + 1
            ReDim grid(gridNx - 1, gridNy - 1)
            For Each t In triangleList
                Dim a = vertexList(t.v0), b = vertexList(t.v1), c = vertexList(t.v2)
                Dim i1 = CellX(Math.Min(a.x, Math.Min(b.x, c.x))), i2 = CellX(Math.Max(a.x, Math.Max(b.x, c.x)))
                Dim j1 = CellY(Math.Min(a.y, Math.Min(b.y, c.y))), j2 = CellY(Math.Max(a.y, Math.Max(b.y, c.y)))
                For i = i1 To i2
                    For j = j1 To j2
                        If grid(i, j) Is Nothing Then grid(i, j) = New List(Of Integer)
                        grid(i, j).Add(t.id)
                    Next
                Next
            Next
        End Sub

        Private Function CellX(x As Double) As Integer
            Return Math.Max(0, Math.Min(gridNx - 1, CInt(Math.Floor((x - gridX0) / gridCell))))
        End Function

        Private Function CellY(y As Double) As Integer
            Return Math.Max(0, Math.Min(gridNy - 1, CInt(Math.Floor((y - gridY0) / gridCell))))
        End Function

        Private Function PlanDistance(a As Integer, b As Integer) As Double
            Return Math.Sqrt((vertexList(a).x - vertexList(b).x) ^ 2 + (vertexList(a).y - vertexList(b).y) ^ 2)
        End Function

        ''' <summary>
        ''' The triangles that hold the point in plan (edges included) and have a vertex within
        ''' range of it. With stopAtFirst only the first one found is returned. The list is empty
        ''' when the point lies outside the model.
        ''' </summary>
        Public Function FindTriangleContainingPointInRange(ByRef p As sDtmVertexL, ByVal stopAtFirst As Boolean, ByVal range As Double) As List(Of sDtmTriangleL)
            Dim found As New List(Of sDtmTriangleL)
            If grid Is Nothing Then InitializeSearches()
            If grid Is Nothing Then Return found
            If p.x < gridX0 - range OrElse p.y < gridY0 - range Then Return found
            Dim ix As Integer = CInt(Math.Floor((p.x - gridX0) / gridCell))
            Dim iy As Integer = CInt(Math.Floor((p.y - gridY0) / gridCell))
            If ix < 0 Or iy < 0 Or ix >= gridNx Or iy >= gridNy Then
                ' on the far edge of the grid the point still belongs to the last cell
                If ix > gridNx Or iy > gridNy Then Return found
                ix = Math.Max(0, Math.Min(gridNx - 1, ix)) : iy = Math.Max(0, Math.Min(gridNy - 1, iy))
            End If
            Dim cell = grid(ix, iy)
            If cell Is Nothing Then Return found
            Dim r2 As Double = range * range
            For Each id In cell
                Dim t = triangleList(id)
                Dim l0 As Double, l1 As Double, l2 As Double
                If Not Barycentric(t, p.x, p.y, l0, l1, l2) Then Continue For
                Dim tol As Double = -0.000000001
                If l0 < tol Or l1 < tol Or l2 < tol Then Continue For
                Dim inRange As Boolean = False
                For Each iv In {t.v0, t.v1, t.v2}
                    If (vertexList(iv).x - p.x) ^ 2 + (vertexList(iv).y - p.y) ^ 2 <= r2 Then inRange = True
                Next
                If Not inRange Then Continue For
                found.Add(t)
                If stopAtFirst Then Exit For
            Next
            Return found
        End Function

        Private Function Barycentric(t As sDtmTriangleL, x As Double, y As Double, ByRef l0 As Double, ByRef l1 As Double, ByRef l2 As Double) As Boolean
            Dim a = vertexList(t.v0), b = vertexList(t.v1), c = vertexList(t.v2)
            Dim det As Double = (b.y - c.y) * (a.x - c.x) + (c.x - b.x) * (a.y - c.y)
            If det = 0 Then Return False
            l0 = ((b.y - c.y) * (x - c.x) + (c.x - b.x) * (y - c.y)) / det
            l1 = ((c.y - a.y) * (x - c.x) + (a.x - c.x) * (y - c.y)) / det
            l2 = 1 - l0 - l1
            Return True
        End Function

        ''' <summary>
        ''' Elevation at (x, y) on the plane of the triangle with the given id.
        ''' </summary>
        Public Function InterpolatePointElevationInTriangle(ByVal x As Double, ByVal y As Double, ByVal triangleId As Integer) As Double
            Dim t = triangleList(triangleId)
            Dim l0 As Double, l1 As Double, l2 As Double
            If Not Barycentric(t, x, y, l0, l1, l2) Then
                Return (vertexList(t.v0).z + vertexList(t.v1).z + vertexList(t.v2).z) / 3
            End If
            Return l0 * vertexList(t.v0).z + l1 * vertexList(t.v1).z + l2 * vertexList(t.v2).z
        End Function

        ''' <summary>
        ''' The points where the line from P1 to P2 crosses triangle edges, with the elevation
        ''' interpolated along the edge. sortFromStart orders them by distance from P1,
        ''' removeDuplicates keeps one point where neighbouring triangles share the crossing, and
        ''' includeEndPoints adds P1 and P2 with their terrain elevation when they lie on the model.
        ''' </summary>
        Public Function SplitByLine(ByRef P1 As sDtmVertexL, ByRef P2 As sDtmVertexL, ByVal sortFromStart As Boolean, ByVal removeDuplicates As Boolean, ByVal includeEndPoints As Boolean) As List(Of sDtmVertexL)
            Dim pts As New List(Of sDtmVertexL)
            Dim dx As Double = P2.x - P1.x, dy As Double = P2.y - P1.y
            Dim len As Double = Math.Sqrt(dx * dx + dy * dy)
            If len = 0 Then Return pts
            Dim done As New HashSet(Of Long)
            For Each t In triangleList
                For Each e In {New Integer() {t.v0, t.v1}, New Integer() {t.v1, t.v2}, New Integer() {t.v2, t.v0}}
                    If Not done.Add(EdgeKey(e(0), e(1))) Then Continue For
                    Dim a = vertexList(e(0)), b = vertexList(e(1))
                    Dim ex As Double = b.x - a.x, ey As Double = b.y - a.y
                    Dim den As Double = dx * ey - dy * ex
                    If den = 0 Then Continue For
                    ' P1 + s*(P2-P1) = a + u*(b-a)
                    Dim s As Double = ((a.x - P1.x) * ey - (a.y - P1.y) * ex) / den
                    Dim u As Double = ((a.x - P1.x) * dy - (a.y - P1.y) * dx) / den
                    If s < 0 Or s > 1 Or u < 0 Or u > 1 Then Continue For
                    pts.Add(New sDtmVertexL With {.x = a.x + u * ex, .y = a.y + u * ey, .z = a.z + u * (b.z - a.z)})
                Next
            Next
            If includeEndPoints Then
                For Each p In {P1, P2}
                    Dim tr = FindTriangleContainingPointInRange(p, True, VertexSearchRange)
                    If tr.Count > 0 Then pts.Add(New sDtmVertexL With {.x = p.x, .y = p.y, .z = InterpolatePointElevationInTriangle(p.x, p.y, tr(0).id)})
                Next
            End If
            Dim p1x As Double = P1.x, p1y As Double = P1.y
            If sortFromStart Then pts = pts.OrderBy(Function(v) (v.x - p1x) ^ 2 + (v.y - p1y) ^ 2).ToList()
            If removeDuplicates Then
                Dim tol As Double = len * 0.000000001
                Dim kept As New List(Of sDtmVertexL)
                For Each v In pts
                    If Not kept.Any(Function(k) Math.Abs(k.x - v.x) <= tol AndAlso Math.Abs(k.y - v.y) <= tol) Then kept.Add(v)
                Next
                pts = kept
            End If
            Return pts
        End Function

    End Class

    ''' <summary>
    ''' Triangulations of point sets laid out in a known pattern.
    ''' </summary>
    Public Class sExternalTriangulators

        ''' <summary>
        ''' Points given row by row, gridRowPoints to a row: each grid cell is split into two
        ''' triangles along its diagonal.
        ''' </summary>
        Public Shared Function TriangulatePointGrid(ByRef points As List(Of sVector3), ByVal gridRowPoints As Integer) As sDtmLite
            Dim dtm As New sDtm
            dtm.importFromTopoPoints(points)
            If gridRowPoints < 2 Then Return dtm.generateDTMlite
            Dim rows As Integer = points.Count \ gridRowPoints
            For r = 0 To rows - 2
                For c = 0 To gridRowPoints - 2
                    Dim a As Integer = r * gridRowPoints + c
                    Dim b As Integer = a + 1
                    Dim d As Integer = a + gridRowPoints
                    Dim e As Integer = d + 1
                    AddCounterClockwise(dtm, a, b, e)
                    AddCounterClockwise(dtm, a, e, d)
                Next
            Next
            Return dtm.generateDTMlite
        End Function

        Private Shared Sub AddCounterClockwise(dtm As sDtm, a As Integer, b As Integer, c As Integer)
            Dim va = dtm.vertexList(a), vb = dtm.vertexList(b), vc = dtm.vertexList(c)
            Dim area2 As Double = (vb.x - va.x) * (vc.y - va.y) - (vc.x - va.x) * (vb.y - va.y)
            If area2 = 0 Then Exit Sub
            Dim t As New sDtmTriangleL With {.id = dtm.triangleList.Count, .v0 = a}
            If area2 > 0 Then
                t.v1 = b : t.v2 = c
            Else
                t.v1 = c : t.v2 = b
            End If
            dtm.triangleList.Add(t)
        End Sub

    End Class

End Namespace
