''' <summary>
''' A gravity wall (or heel block) of the model: the concrete polygon (x, y) meshed with the soil;
''' the triangles inside it become concrete elements on nodes of its own, tied to the soil nodes on
''' its outline while it is active.
''' </summary>
Public Class FEgravityWall
    Inherits VALRANO.FE_Wall

    Public x As New List(Of Double)
    Public y As New List(Of Double)
    Public matid As Integer
    Public rho As Double
    Public wallindex As Integer
    Public RigidInterface As Boolean
    Public percentageinterface As Double
    Public active As Boolean = False
    Public meshdensity As Double
    Public wallNodes As New List(Of FENode)
    Public wallElements As New List(Of FEquadTriangle)
    ''' <summary>
    ''' Triangles taken from the mesh (three corners each) and the ties (soil node id, wall node id)
    ''' on the outline, with whether the soil node is in the ground at the stage.
    ''' </summary>
    Private meshTris As New List(Of Double())
    Public ties As New List(Of Integer())
    Public tieActive As New List(Of Boolean)

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal matid As Integer, ByVal rho As Double, ByVal wallindex As Integer, ByVal tolgeo As Integer, ByVal rigidinterface As Boolean, ByVal percentageinterface As Double)
        type = 1
        For k = 0 To x.GetUpperBound(0)
            Me.x.Add(Math.Round(x(k), tolgeo))
            Me.y.Add(Math.Round(y(k), tolgeo))
        Next
        Me.matid = matid
        Me.rho = rho
        Me.wallindex = wallindex
        Me.RigidInterface = rigidinterface
        Me.percentageinterface = percentageinterface
    End Sub

    ''' <summary>
    ''' True on the outline.
    ''' </summary>
    Friend Overrides Function inperimeteR(xo, yo)
        For k = 0 To x.Count - 1
            Dim k2 As Integer = (k + 1) Mod x.Count
            Dim dx As Double = x(k2) - x(k), dy As Double = y(k2) - y(k)
            Dim L As Double = Math.Sqrt(dx * dx + dy * dy)
            If L = 0 Then Continue For
            Dim t As Double = ((xo - x(k)) * dx + (yo - y(k)) * dy) / L ^ 2
            Dim d As Double = Math.Abs((xo - x(k)) * dy - (yo - y(k)) * dx) / L
            If t >= -0.000001 And t <= 1.000001 And d <= 0.00001 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True inside or on the outline.
    ''' </summary>
    Friend Overrides Function withinperimeteR(xo As Double, yo As Double) As Boolean
        If inperimeteR(xo, yo) Then Return True
        Dim c As Boolean = False
        Dim n As Integer = x.Count
        For i = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            If ((y(i) > yo) <> (y(j) > yo)) AndAlso (xo < (x(j) - x(i)) * (yo - y(i)) / (y(j) - y(i)) + x(i)) Then c = Not c
        Next
        Return c
    End Function

    Friend Overrides Function InWall(xo, yo)
        Return withinperimeteR(xo, yo)
    End Function

    Friend Overrides Sub createMeshRefinement(Nsegments)
        Dim per As Double = 0
        For k = 0 To x.Count - 2
            per += Math.Sqrt((x(k + 1) - x(k)) ^ 2 + (y(k + 1) - y(k)) ^ 2)
        Next
        If Nsegments > 0 Then meshdensity = per / Nsegments / 4
    End Sub

    ''' <summary>
    ''' Puts the outline into the mesher geometry.
    ''' </summary>
    Friend Overrides Sub AddinMesh(ByRef mesh As meshGMSH)
        Dim xs As New List(Of Double)(x), ys As New List(Of Double)(y)
        If xs.Count > 0 AndAlso (xs(0) <> xs(xs.Count - 1) Or ys(0) <> ys(ys.Count - 1)) Then xs.Add(xs(0)) : ys.Add(ys(0))
        mesh.AddPolyline(xs, ys, meshdensity)
    End Sub

    ''' <summary>
    ''' Takes the mesh triangles whose centre lies inside.
    ''' </summary>
    Friend Overrides Sub AdjustMesh(ByRef meshpointsTemp As List(Of MeshNode), ByRef meshTrianglesTemp As List(Of meshTriangle))
        meshTris.Clear()
        For Each t In meshTrianglesTemp
            Dim a = meshpointsTemp(t.node1 - 1), b = meshpointsTemp(t.node2 - 1), c = meshpointsTemp(t.node3 - 1)
            If withinperimeteR((a.x + b.x + c.x) / 3, (a.y + b.y + c.y) / 3) Then
                meshTris.Add(New Double() {a.x, a.y, b.x, b.y, c.x, c.y})
            End If
        Next
    End Sub

    Private Function WallNode(ByRef nodeid As Object, ByRef Nodes As Object, ByVal xp As Double, ByVal yp As Double) As FENode
        For Each n In wallNodes
            If Math.Abs(n.x - xp) < 0.0000001 And Math.Abs(n.y - yp) < 0.0000001 Then Return n
        Next
        Dim nn As New FENode(CInt(nodeid), xp, yp, 2)
        nn.SuperStructure = True
        wallNodes.Add(nn)
        Nodes.Add(nn)
        nodeid = nodeid + 1
        Return nn
    End Function

    Friend Overrides Sub CreateNodes(ByRef nodeid, ByRef Nodes)
        wallNodes.Clear()
        For Each t In meshTris
            For k = 0 To 2
                WallNode(nodeid, Nodes, t(2 * k), t(2 * k + 1))
            Next
            For k = 0 To 2
                Dim k2 As Integer = (k + 1) Mod 3
                WallNode(nodeid, Nodes, (t(2 * k) + t(2 * k2)) / 2, (t(2 * k + 1) + t(2 * k2 + 1)) / 2)
            Next
        Next
    End Sub

    Friend Overrides Sub CreateElements(ByRef eleid As Integer)
        wallElements.Clear()
        For Each t In meshTris
            Dim c(5) As FENode
            For k = 0 To 2
                c(k) = WallNode(0, New List(Of FENode), t(2 * k), t(2 * k + 1))
                Dim k2 As Integer = (k + 1) Mod 3
                c(3 + k) = WallNode(0, New List(Of FENode), (t(2 * k) + t(2 * k2)) / 2, (t(2 * k + 1) + t(2 * k2 + 1)) / 2)
            Next
            wallElements.Add(New FEquadTriangle(eleid, c(0), c(1), c(2), c(3), c(4), c(5), (t(0) + t(2) + t(4)) / 3, (t(1) + t(3) + t(5)) / 3, matid, 0, -rho, 0, 0))
            eleid = eleid + 1
        Next
    End Sub

    ''' <summary>
    ''' Pairs each wall node on the outline with the soil node at the same place.
    ''' </summary>
    Public Sub locateInterface(ByRef Nodes As List(Of FENode))
        ties.Clear()
        tieActive.Clear()
        For Each w In wallNodes
            If Not inperimeteR(w.x, w.y) Then Continue For
            For Each n In Nodes
                If n.ndofs = 2 And Not n.SuperStructure And Math.Abs(n.x - w.x) < 0.0000001 And Math.Abs(n.y - w.y) < 0.0000001 Then
                    ties.Add(New Integer() {n.id, w.id})
                    tieActive.Add(True)
                    Exit For
                End If
            Next
        Next
    End Sub

    Friend Overrides Sub CreateInterfaceElements(ByRef eleid, ByRef DS, ByRef Boring, ByRef mysoils)
    End Sub

    ''' <summary>
    ''' A tie holds where the soil node is in the ground at the stage.
    ''' </summary>
    Public Sub AreActiveInterfaces(ByVal surface As FEsurfaces)
        For k = 0 To ties.Count - 1
            Dim n = wallNodes.First(Function(q) q.id = ties(k)(1))
            tieActive(k) = surface.isbelowOrOnSurface(n.x, n.y, 0) Or surface.isbelowOrOnSurface(n.x, n.y, 1)
        Next
    End Sub

    Friend Overrides Sub record(ByVal outputFile)
        For Each e In wallElements
            e.record(outputFile)
        Next
    End Sub

    ''' <summary>
    ''' Stage commands: active, its weight and the ties; inactive, its elements and nodes out.
    ''' </summary>
    Friend Overrides Sub recordStage(outputFile)
        If active Then
            For Each e In wallElements
                outputFile.WriteLine("BodyLoad " & e.eleId & " 0 " & e.gr)
            Next
            For k = 0 To ties.Count - 1
                If tieActive(k) Then outputFile.WriteLine("equalDof " & ties(k)(0) & " " & ties(k)(1) & " 2")
            Next
        Else
            For Each e In wallElements
                outputFile.WriteLine("EleDeactivate " & e.eleId)
            Next
            For Each n In wallNodes
                outputFile.WriteLine("NodeDeactivate " & n.id)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Water pressure on the outline where it is out of the ground and under the water table: a
    ''' traction on the concrete element edge, normal to it.
    ''' </summary>
    Public Sub recordHydrostaticSurfaceAbove(ByVal rho_go As Double, ByVal stg As Integer, ByVal StageWaterTable As FEsurfaces, ByVal Stagesurface As FEsurfaces, ByVal outputfile As Object)
        If Not active Then Exit Sub
        For Each e In wallElements
            Dim c() As FENode = {e.N1, e.N2, e.N3}
            ' sides 1-2, 3-1, 2-3 fill pairs 1, 2, 3 of the traction line
            Dim sides(,) As Integer = {{0, 1}, {2, 0}, {1, 2}}
            For s = 0 To 2
                Dim a = c(sides(s, 0)), b = c(sides(s, 1))
                If Not (inperimeteR(a.x, a.y) And inperimeteR(b.x, b.y) And inperimeteR((a.x + b.x) / 2, (a.y + b.y) / 2)) Then Continue For
                If Stagesurface.isbelowOrOnSurface((a.x + b.x) / 2, (a.y + b.y) / 2 - 0.000001, 0) And Stagesurface.isbelowOrOnSurface((a.x + b.x) / 2, (a.y + b.y) / 2 - 0.000001, 1) Then Continue For
                Dim wa As Double = StageWaterTable.getY(a.x), wb As Double = StageWaterTable.getY(b.x)
                If a.y >= wa And b.y >= wb Then Continue For
                Dim pa As Double = Math.Max(0, wa - a.y) * rho_go, pb As Double = Math.Max(0, wb - b.y) * rho_go
                ' outward normal of the side (the element is anticlockwise)
                Dim L As Double = Math.Sqrt((b.x - a.x) ^ 2 + (b.y - a.y) ^ 2)
                Dim nx As Double = (b.y - a.y) / L, ny As Double = -(b.x - a.x) / L
                Dim v(11) As Double
                v(2 * s) = -pa * ny : v(2 * s + 1) = -pb * ny
                v(6 + 2 * s) = -pa * nx : v(6 + 2 * s + 1) = -pb * nx
                outputfile.WriteLine("Traction " & e.eleId & " " & String.Join(" ", v))
            Next
        Next
    End Sub

    ''' <summary>
    ''' One displacement line per wall node; the horizontal displacement at 91 levels from the top
    ''' of the wall down (node nearest each level), added to the previous stage unless reset.
    ''' </summary>
    Friend Overrides Sub importDisp(ByRef stg As Integer, ByRef dx(,) As Double, ByRef El() As Double, ByRef sr As IO.StreamReader, ByRef ConvLD As Double, ByRef resetDisp As Boolean)
        Dim ux As New List(Of Double)
        For k = 0 To wallNodes.Count - 1
            Dim str() As String = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ux.Add(ConvLD * CDbl(str(0)))
        Next
        If wallNodes.Count = 0 Then Exit Sub
        Dim ytop As Double = y.Max, ybot As Double = y.Min
        Dim n As Integer = El.GetUpperBound(0)
        For k = 0 To n
            Dim lev As Double = If(n > 0, ytop - k * (ytop - ybot) / n, ytop)
            If El.Length > 1 Then El(k) = lev
            Dim best As Integer = 0
            For j = 1 To wallNodes.Count - 1
                If Math.Abs(wallNodes(j).y - lev) < Math.Abs(wallNodes(best).y - lev) Then best = j
            Next
            If k > dx.GetUpperBound(0) Or stg > dx.GetUpperBound(1) Then Continue For
            If stg = 0 Or resetDisp Then
                dx(k, stg) = If(resetDisp, 0, ux(best))
            Else
                dx(k, stg) = dx(k, stg - 1) + ux(best)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The stress lines of the concrete elements are read past.
    ''' </summary>
    Friend Overrides Sub importStress(ByRef wid As Integer, ByRef DS As DesignSection, ByRef stg As Integer, ByRef wres As MOD_WallTemplate.WallResults, ByRef sr As IO.StreamReader)
        For k = 0 To wallElements.Count - 1
            sr.ReadLine()
        Next
    End Sub

    Public Sub redimresults(ByRef staging As Object)
    End Sub

    ''' <summary>
    ''' Fills r with the concrete triangles (ids and corners) and a zero displacement per node.
    ''' </summary>
    Public Sub exportWallresults(ByRef r As resultGravityWall)
        r.clear()
        For Each n In wallNodes
            r.ux.Add(0)
            r.uy.Add(0)
        Next
        For Each e In wallElements
            r.TriangleList.Add(New ResultTriangle(e.eleId, e.N1.id, e.N1.x, e.N1.y, e.N2.id, e.N2.x, e.N2.y, e.N3.id, e.N3.x, e.N3.y, e.N4.id, e.N5.id, e.N6.id, active, active, False))
            r.cornerIndex.Add(New Integer() {wallNodes.IndexOf(wallNodes.First(Function(q) q.id = e.N1.id)), wallNodes.IndexOf(wallNodes.First(Function(q) q.id = e.N2.id)), wallNodes.IndexOf(wallNodes.First(Function(q) q.id = e.N3.id))})
        Next
    End Sub
End Class
