''' <summary>
''' The mesher geometry of a design section for gmsh: the rectangle left..right, bottom..top and the
''' points and lines inside it (surfaces, layers, walls, supports, loads) that the mesh must follow.
''' WriteGeo writes MeshInput.geo; ReadMesh reads the linear triangles of MeshOutput.msh back.
''' </summary>
Public Class meshGMSH
    Public Const TolPoint As Double = 0.0000001
    Public left, right, bottom, top As Double
    Public lsoil As Double
    Public points As New List(Of MeshNode)
    Public segments As New List(Of MeshSegment)
    Public arcsegments As New List(Of meshArcSegment)
    Public meshEdgeFields As New List(Of MeshFieldedge)
    Public meshpoints As New List(Of MeshNode)
    Public meshtriangles As New List(Of meshTriangle)

    Public Sub New(ByVal left As Double, ByVal right As Double, ByVal bottom As Double, ByVal top As Double, ByVal lsoil As Double)
        Me.left = left
        Me.right = right
        Me.bottom = bottom
        Me.top = top
        Me.lsoil = lsoil
    End Sub

    ''' <summary>
    ''' Index in points of the point at (x, y), added when new. A point met again keeps the finer
    ''' of the two sizes when keepFinest is set.
    ''' </summary>
    Public Function CheckIfExistingElseNewPoint(ByVal x As Double, ByVal y As Double, ByVal meshD As Double, Optional ByVal keepFinest As Boolean = True) As Integer
        For i = 0 To points.Count - 1
            If Math.Abs(points(i).x - x) <= TolPoint And Math.Abs(points(i).y - y) <= TolPoint Then
                If keepFinest And meshD > 0 Then
                    If points(i).meshD <= 0 Then points(i).meshD = meshD Else points(i).meshD = Math.Min(points(i).meshD, meshD)
                End If
                Return i
            End If
        Next
        points.Add(New MeshNode(points.Count + 1, x, y, meshD))
        Return points.Count - 1
    End Function

    ''' <summary>
    ''' Adds a line unless it has no length or is already there.
    ''' </summary>
    Public Sub addsegment(ByVal seg As MeshSegment)
        If seg.n1 Is seg.n2 Then Exit Sub
        If Math.Abs(seg.n1.x - seg.n2.x) <= TolPoint And Math.Abs(seg.n1.y - seg.n2.y) <= TolPoint Then Exit Sub
        For Each s In segments
            If s.Active AndAlso ((s.n1 Is seg.n1 And s.n2 Is seg.n2) Or (s.n1 Is seg.n2 And s.n2 Is seg.n1)) Then Exit Sub
        Next
        seg.id = segments.Count + 1
        segments.Add(seg)
    End Sub

    ''' <summary>
    ''' True when (x, y) lies on the line from (x0, y0) to (x1, y1), ends included.
    ''' </summary>
    Public Function NodeInSegment(ByVal x As Double, ByVal y As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Boolean
        Dim L As Double = Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2)
        If L <= TolPoint Then Return Math.Abs(x - x0) <= TolPoint And Math.Abs(y - y0) <= TolPoint
        Dim t As Double = ((x - x0) * (x1 - x0) + (y - y0) * (y1 - y0)) / L ^ 2
        If t < -TolPoint / L Or t > 1 + TolPoint / L Then Return False
        Dim d As Double = Math.Abs((x - x0) * (y1 - y0) - (y - y0) * (x1 - x0)) / L
        Return d <= 0.000001
    End Function

    ''' <summary>
    ''' Splits every line that passes through point idx, so the point becomes a node of the mesh.
    ''' </summary>
    Public Sub AdjustSegmentsDuetoSoleNode(ByVal idx As Integer)
        Dim p As MeshNode = points(idx)
        For i = 0 To segments.Count - 1
            Dim s As MeshSegment = segments(i)
            If Not s.Active Then Continue For
            If s.n1 Is p Or s.n2 Is p Then Continue For
            If NodeInSegment(p.x, p.y, s.n1.x, s.n1.y, s.n2.x, s.n2.y) Then
                s.Active = False
                addsegment(New MeshSegment(s.n1, p))
                addsegment(New MeshSegment(p, s.n2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the polyline (x, y) clipped to the rectangle, with points of size meshD.
    ''' </summary>
    Public Sub AddPolyline(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal meshD As Double)
        For i = 0 To x.Count - 2
            Dim x0 As Double = x(i), y0 As Double = y(i), x1 As Double = x(i + 1), y1 As Double = y(i + 1)
            If Not ClipToBox(x0, y0, x1, y1) Then Continue For
            Dim a As Integer = CheckIfExistingElseNewPoint(x0, y0, meshD)
            Dim b As Integer = CheckIfExistingElseNewPoint(x1, y1, meshD)
            addsegment(New MeshSegment(points(a), points(b)))
        Next
    End Sub

    ''' <summary>
    ''' Clips a line to the rectangle (Liang-Barsky); False when nothing is left.
    ''' </summary>
    Private Function ClipToBox(ByRef x0 As Double, ByRef y0 As Double, ByRef x1 As Double, ByRef y1 As Double) As Boolean
        Dim t0 As Double = 0, t1 As Double = 1
        Dim dx As Double = x1 - x0, dy As Double = y1 - y0
        Dim p() As Double = {-dx, dx, -dy, dy}
        Dim q() As Double = {x0 - left, right - x0, y0 - bottom, top - y0}
        For k = 0 To 3
            If Math.Abs(p(k)) < 1.0E-12 Then
                If q(k) < -TolPoint Then Return False
            Else
                Dim r As Double = q(k) / p(k)
                If p(k) < 0 Then t0 = Math.Max(t0, r) Else t1 = Math.Min(t1, r)
            End If
        Next
        If t0 > t1 Then Return False
        Dim nx0 As Double = x0 + t0 * dx, ny0 As Double = y0 + t0 * dy
        Dim nx1 As Double = x0 + t1 * dx, ny1 As Double = y0 + t1 * dy
        x0 = nx0 : y0 = ny0 : x1 = nx1 : y1 = ny1
        Return True
    End Function

    ''' <summary>
    ''' Makes the lines a valid planar graph for the mesher: each line is cut where another crosses
    ''' it and where a point lies on it; the active lines are then numbered 1..n.
    ''' </summary>
    Public Sub PrepareGeometry()
        Dim changed As Boolean = True
        Dim guard As Integer = 0
        While changed And guard < 50
            changed = False
            guard += 1
            Dim act = segments.Where(Function(s) s.Active).ToList()
            For i = 0 To act.Count - 1
                For j = i + 1 To act.Count - 1
                    Dim a = act(i), b = act(j)
                    If Not a.Active Or Not b.Active Then Continue For
                    Dim xi, yi As Double
                    If SegmentsCross(a, b, xi, yi) Then
                        Dim k As Integer = CheckIfExistingElseNewPoint(xi, yi, Math.Min(Size(a), Size(b)))
                        AdjustSegmentsDuetoSoleNode(k)
                        changed = True
                    End If
                Next
            Next
            For k = 0 To points.Count - 1
                Dim p = points(k)
                For Each s In segments.Where(Function(q) q.Active).ToList()
                    If s.n1 Is p Or s.n2 Is p Then Continue For
                    If NodeInSegment(p.x, p.y, s.n1.x, s.n1.y, s.n2.x, s.n2.y) Then
                        AdjustSegmentsDuetoSoleNode(k)
                        changed = True
                        Exit For
                    End If
                Next
            Next
        End While
        Dim kept = segments.Where(Function(s) s.Active).ToList()
        segments.Clear()
        For Each s In kept
            s.id = segments.Count + 1
            segments.Add(s)
        Next
    End Sub

    Private Function Size(ByVal s As MeshSegment) As Double
        Dim a As Double = If(s.n1.meshD > 0, s.n1.meshD, lsoil)
        Dim b As Double = If(s.n2.meshD > 0, s.n2.meshD, lsoil)
        Return Math.Min(a, b)
    End Function

    ''' <summary>
    ''' True when the two lines cross at a point inside both of them (not at an end of either).
    ''' </summary>
    Private Function SegmentsCross(ByVal a As MeshSegment, ByVal b As MeshSegment, ByRef xi As Double, ByRef yi As Double) As Boolean
        Dim d1x As Double = a.n2.x - a.n1.x, d1y As Double = a.n2.y - a.n1.y
        Dim d2x As Double = b.n2.x - b.n1.x, d2y As Double = b.n2.y - b.n1.y
        Dim den As Double = d1x * d2y - d1y * d2x
        If Math.Abs(den) < 1.0E-12 Then Return False
        Dim t As Double = ((b.n1.x - a.n1.x) * d2y - (b.n1.y - a.n1.y) * d2x) / den
        Dim u As Double = ((b.n1.x - a.n1.x) * d1y - (b.n1.y - a.n1.y) * d1x) / den
        Dim La As Double = Math.Sqrt(d1x ^ 2 + d1y ^ 2), Lb As Double = Math.Sqrt(d2x ^ 2 + d2y ^ 2)
        Dim ea As Double = TolPoint * 10 / La, eb As Double = TolPoint * 10 / Lb
        If t <= ea Or t >= 1 - ea Or u <= eb Or u >= 1 - eb Then Return False
        xi = a.n1.x + t * d1x
        yi = a.n1.y + t * d1y
        Return True
    End Function

    Private Function OnBoundary(ByVal p As MeshNode) As Boolean
        Return Math.Abs(p.x - left) <= TolPoint Or Math.Abs(p.x - right) <= TolPoint Or Math.Abs(p.y - bottom) <= TolPoint Or Math.Abs(p.y - top) <= TolPoint
    End Function

    ''' <summary>
    ''' Position of a boundary point along the rectangle, anticlockwise from the bottom left corner.
    ''' </summary>
    Private Function Perimeter(ByVal p As MeshNode) As Double
        Dim W As Double = right - left, H As Double = top - bottom
        If Math.Abs(p.y - bottom) <= TolPoint And p.x < right - TolPoint Then Return p.x - left
        If Math.Abs(p.x - right) <= TolPoint And p.y < top - TolPoint Then Return W + p.y - bottom
        If Math.Abs(p.y - top) <= TolPoint And p.x > left + TolPoint Then Return W + H + right - p.x
        Return 2 * W + H + top - p.y
    End Function

    ''' <summary>
    ''' Writes MeshInput.geo: points with their sizes, the boundary loop, the plane surface and the
    ''' inner lines and points embedded in it, and the refinement fields. The output is asked in
    ''' the version 2.2 format that ReadMesh reads.
    ''' </summary>
    Public Sub WriteGeo(ByVal meshDir As String)
        For Each c In {New Double() {left, bottom}, New Double() {right, bottom}, New Double() {right, top}, New Double() {left, top}}
            CheckIfExistingElseNewPoint(c(0), c(1), lsoil)
        Next
        PrepareGeometry()
        Dim ci = Globalization.CultureInfo.InvariantCulture
        Dim f As Func(Of Double, String) = Function(v) v.ToString("R", ci)
        Using w As New IO.StreamWriter(meshDir & "\MeshInput.geo")
            w.WriteLine("Mesh.MshFileVersion = 2.2;")
            w.WriteLine("Mesh.CharacteristicLengthMax = " & f(lsoil) & ";")
            For Each p In points
                w.WriteLine("Point(" & p.id & ") = {" & f(p.x) & ", " & f(p.y) & ", 0, " & f(If(p.meshD > 0, p.meshD, lsoil)) & "};")
            Next
            ' inner lines: those not lying along the boundary
            Dim inner As New List(Of MeshSegment)
            For Each s In segments
                Dim alongBoundary As Boolean = False
                If OnBoundary(s.n1) And OnBoundary(s.n2) Then
                    Dim mx As New MeshNode(0, (s.n1.x + s.n2.x) / 2, (s.n1.y + s.n2.y) / 2, 0)
                    alongBoundary = OnBoundary(mx)
                End If
                If Not alongBoundary Then inner.Add(s)
            Next
            For Each s In inner
                w.WriteLine("Line(" & s.id & ") = {" & s.n1.id & ", " & s.n2.id & "};")
            Next
            Dim bnd = points.Where(Function(p) OnBoundary(p)).OrderBy(Function(p) Perimeter(p)).ToList()
            Dim firstB As Integer = segments.Count + 1
            Dim loopIds As New List(Of String)
            For k = 0 To bnd.Count - 1
                Dim id As Integer = firstB + k
                w.WriteLine("Line(" & id & ") = {" & bnd(k).id & ", " & bnd((k + 1) Mod bnd.Count).id & "};")
                loopIds.Add(id.ToString)
            Next
            w.WriteLine("Line Loop(1) = {" & String.Join(", ", loopIds) & "};")
            w.WriteLine("Plane Surface(1) = {1};")
            If inner.Count > 0 Then w.WriteLine("Line{" & String.Join(", ", inner.Select(Function(s) s.id.ToString)) & "} In Surface{1};")
            Dim used As New HashSet(Of MeshNode)
            For Each s In segments
                used.Add(s.n1) : used.Add(s.n2)
            Next
            Dim loose = points.Where(Function(p) Not used.Contains(p) And Not OnBoundary(p) And p.x > left And p.x < right And p.y > bottom And p.y < top).ToList()
            If loose.Count > 0 Then w.WriteLine("Point{" & String.Join(", ", loose.Select(Function(p) p.id.ToString)) & "} In Surface{1};")
            If meshEdgeFields.Count > 0 Then
                Dim fieldIds As New List(Of String)
                Dim fid As Integer = 1
                Dim innerIds As New HashSet(Of Integer)(inner.Select(Function(s) s.id))
                For Each fe In meshEdgeFields
                    Dim edges = fe.edges.Where(Function(e) innerIds.Contains(e)).ToList()
                    If edges.Count = 0 Then Continue For
                    w.WriteLine("Field[" & fid & "] = Distance;")
                    w.WriteLine("Field[" & fid & "].EdgesList = {" & String.Join(", ", edges) & "};")
                    w.WriteLine("Field[" & fid + 1 & "] = Threshold;")
                    w.WriteLine("Field[" & fid + 1 & "].IField = " & fid & ";")
                    w.WriteLine("Field[" & fid + 1 & "].LcMin = " & f(fe.sizeMin) & ";")
                    w.WriteLine("Field[" & fid + 1 & "].LcMax = " & f(fe.sizeMax) & ";")
                    w.WriteLine("Field[" & fid + 1 & "].DistMin = " & f(fe.distMin) & ";")
                    w.WriteLine("Field[" & fid + 1 & "].DistMax = " & f(fe.distMax) & ";")
                    fieldIds.Add((fid + 1).ToString)
                    fid += 2
                Next
                If fieldIds.Count > 0 Then
                    w.WriteLine("Field[" & fid & "] = Min;")
                    w.WriteLine("Field[" & fid & "].FieldsList = {" & String.Join(", ", fieldIds) & "};")
                    w.WriteLine("Background Field = " & fid & ";")
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads the nodes and 3-node triangles of MeshOutput.msh (format 2.2) into nodes and triangles
    ''' (triangle corners as 1-based positions in nodes), which also become meshpoints and
    ''' meshtriangles.
    ''' </summary>
    Public Sub ReadMesh(ByVal meshDir As String, ByRef nodes As List(Of MeshNode), ByRef triangles As List(Of meshTriangle))
        Dim ci = Globalization.CultureInfo.InvariantCulture
        Dim tagToIndex As New Dictionary(Of Integer, Integer)
        nodes.Clear()
        triangles.Clear()
        Using r As New IO.StreamReader(meshDir & "\MeshOutput.msh")
            Dim line As String = r.ReadLine()
            While line IsNot Nothing
                If line.Trim = "$Nodes" Then
                    Dim n As Integer = CInt(r.ReadLine().Trim)
                    For k = 1 To n
                        Dim t() As String = r.ReadLine().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                        tagToIndex(CInt(t(0))) = nodes.Count
                        nodes.Add(New MeshNode(nodes.Count + 1, Double.Parse(t(1), ci), Double.Parse(t(2), ci), 0))
                    Next
                ElseIf line.Trim = "$Elements" Then
                    Dim n As Integer = CInt(r.ReadLine().Trim)
                    For k = 1 To n
                        Dim t() As String = r.ReadLine().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                        If CInt(t(1)) = 2 Then
                            Dim nt As Integer = CInt(t(2))
                            triangles.Add(New meshTriangle(triangles.Count + 1, tagToIndex(CInt(t(3 + nt))) + 1, tagToIndex(CInt(t(4 + nt))) + 1, tagToIndex(CInt(t(5 + nt))) + 1))
                        End If
                    Next
                End If
                line = r.ReadLine()
            End While
        End Using
        meshpoints = nodes
        meshtriangles = triangles
    End Sub

    ''' <summary>
    ''' Keeps only the nodes that triangles use (renumbered 1..n in order) and turns every triangle
    ''' anticlockwise. Gravity walls and heel blocks take their own triangles afterwards.
    ''' </summary>
    Public Sub AdjustMesh(ByRef nodes As List(Of MeshNode), ByRef triangles As List(Of meshTriangle), ByRef gravitywalls As List(Of FEgravityWall), ByRef heelblocks As List(Of FEgravityWall))
        Dim newIndex(nodes.Count) As Integer
        For Each t In triangles
            newIndex(t.node1) = 1 : newIndex(t.node2) = 1 : newIndex(t.node3) = 1
        Next
        Dim kept As New List(Of MeshNode)
        For i = 1 To nodes.Count
            If newIndex(i) = 1 Then
                kept.Add(New MeshNode(kept.Count + 1, nodes(i - 1).x, nodes(i - 1).y, nodes(i - 1).meshD))
                newIndex(i) = kept.Count
            End If
        Next
        For Each t In triangles
            t.node1 = newIndex(t.node1) : t.node2 = newIndex(t.node2) : t.node3 = newIndex(t.node3)
            Dim a = kept(t.node1 - 1), b = kept(t.node2 - 1), c = kept(t.node3 - 1)
            If (b.x - a.x) * (c.y - a.y) - (c.x - a.x) * (b.y - a.y) < 0 Then
                Dim tmp As Integer = t.node2 : t.node2 = t.node3 : t.node3 = tmp
            End If
        Next
        nodes.Clear()
        nodes.AddRange(kept)
        meshpoints = nodes
        meshtriangles = triangles
    End Sub
End Class

''' <summary>
''' A wall element (a part added to a wall between Top and Bottom): beams on the wall's own nodes in
''' its range, so its stiffness adds to the wall's there.
''' </summary>
Public Class FEWallElement
    Public xwI As Double
    Public xwF As Double
    Public ywI As Double
    Public ywF As Double
    Public E As Double
    Public A As Double
    Public I As Double
    Public FixRotBot, FixRotTop, FixTrBot, FixTrTop As Boolean
    Public IsActive As Boolean = True
    Public wallNodes As New List(Of FENode)
    Public Elements As New List(Of FEbeam)

    Public Sub New(ByVal xwI As Double, ByVal xwF As Double, ByVal ywI As Double, ByVal ywF As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal FixRotBot As Boolean, ByVal FixRotTop As Boolean, ByVal FixTrBot As Boolean, ByVal FixTrTop As Boolean)
        Me.xwI = xwI : Me.xwF = xwF
        Me.ywI = ywI : Me.ywF = ywF
        Me.E = E : Me.A = A : Me.I = I
        Me.FixRotBot = FixRotBot : Me.FixRotTop = FixRotTop
        Me.FixTrBot = FixTrBot : Me.FixTrTop = FixTrTop
    End Sub

    ''' <summary>
    ''' Takes the wall nodes that lie within Top..Bottom (levels to 5 decimals).
    ''' </summary>
    Public Sub CreateNodes(ByRef nodeid As Object, ByRef Nodes As Object, ByRef parentWallNodes As List(Of FENode), ByVal yFbase As Double, ByVal yIbase As Double)
        wallNodes.Clear()
        For Each n In parentWallNodes.OrderBy(Function(q) q.y)
            If Math.Round(n.y, 5) >= Math.Round(ywF, 5) And Math.Round(n.y, 5) <= Math.Round(ywI, 5) Then wallNodes.Add(n)
        Next
    End Sub

    Public Sub CreateElements(ByRef eleid As Object)
        Elements.Clear()
        For k = 0 To wallNodes.Count - 2
            Elements.Add(New FEbeam(CInt(eleid), wallNodes(k).id, wallNodes(k + 1).id, E, A, I))
            eleid = eleid + 1
        Next
    End Sub

    Public Sub record(ByVal outputFile As Object)
        For Each b In Elements
            b.record(outputFile)
        Next
    End Sub

    Public Sub deactivate(ByVal outputFile As Object)
        For Each b In Elements
            outputFile.WriteLine("EleDeactivate " & b.eleid)
        Next
    End Sub

    ''' <summary>
    ''' The element has no nodes of its own, so the displacement file holds no lines for it.
    ''' </summary>
    Public Sub importdisp(ByRef sr As IO.StreamReader)
    End Sub

    ''' <summary>
    ''' One stress line per beam (as for the wall: fields 2, 3, 5 and 6 are VJ, -MJ... of the beam),
    ''' stored into the design wall element's VI, VJ, MI, MJ at (point, stage), scaled by S. The
    ''' points are counted from the top, as the wall results.
    ''' </summary>
    Public Sub importstress(ByRef DSwallElement As Object, ByRef sr As IO.StreamReader, ByVal stg As Integer, ByVal S As Double)
        Dim n As Integer = wallNodes.Count - 1
        For k = 1 To Elements.Count
            Dim str() As String = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If str.Length > 6 AndAlso IsNumeric(str(1)) Then
                Try
                    DSwallElement.VI(n - k + 1, stg) = S * CDbl(str(5))
                    DSwallElement.VJ(n - k, stg) = -S * CDbl(str(2))
                    DSwallElement.MI(n - k, stg) = S * CDbl(str(6))
                    DSwallElement.MJ(n - k + 1, stg) = -S * CDbl(str(3))
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
End Class
