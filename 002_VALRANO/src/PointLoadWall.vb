' The concentrated loads of the finite-element model (systematicInteractor, trains): a line load
' on a wall or on the ground, and a moment on a wall, each written per stage as an engine
' "pointload node Fx Fy [Mz]" command on the model node nearest to the load point.

''' <summary>Shared search for the node nearest to a point.</summary>
Module FEPointLoadNodes
    Friend Function NearestNode(ByVal Nodes As IEnumerable(Of FENode), ByVal X As Double, ByVal Z As Double) As FENode
        Dim Best As FENode = Nothing, dBest As Double = Double.MaxValue
        If Nodes Is Nothing Then Return Nothing
        For Each N As FENode In Nodes
            If N Is Nothing Then Continue For
            Dim d As Double = (N.x - X) ^ 2 + (N.y - Z) ^ 2
            If d < dBest Then dBest = d : Best = N
        Next
        Return Best
    End Function

    ''' <summary>The nodes of a beam wall (its base wall nodes too) or of a gravity wall.</summary>
    Friend Function WallNodesOf(ByVal walls As Object, ByVal gravitywalls As Object, ByVal gwid As Integer, ByVal fewid As Integer) As List(Of FENode)
        Dim L As New List(Of FENode)
        If gwid >= 0 Then
            L.AddRange(CType(gravitywalls(gwid), FEgravityWall).wallNodes)
        ElseIf fewid >= 0 Then
            Dim W As FEwall = walls(fewid)
            L.AddRange(W.wallNodes)
            If W.HasWallElements Then L.AddRange(W.BaseWallNodes)
        End If
        Return L
    End Function
End Module

''' <summary>A line load on a wall: at the wall line (wallxcoord), or at its own X on a gravity wall.</summary>
Class PointLoadWall
    Public ld As MOD_LineLoads.LineLoad
    Public PointLoad As Boolean = True
    Public Onwall As Boolean = True
    Public OnGravityWall As Boolean
    Public wallxcoord As Double
    Public active As Boolean = False
    Public meshDensityWall As Double
    ''' <summary>Per stage: the load point is above the ground (a wall node, not a mesh node).</summary>
    Public pointabove() As Boolean

    Public Sub New(ByRef ld As MOD_LineLoads.LineLoad, ByVal wallxcoord As Double, ByVal OnGravityWall As Boolean)
        Me.ld = ld
        Me.wallxcoord = wallxcoord
        Me.OnGravityWall = OnGravityWall
        ReDim pointabove(ld.Z.GetUpperBound(0))
    End Sub

    Public Function getwallindex() As Integer
        Return ld.WallIndex
    End Function

    ''' <summary>Load points above the surface go to the wall as extra nodes.</summary>
    Public Sub CheckForNodesAboveSoil(ByVal walls As Object, ByVal surface As Object)
        For i As Integer = 0 To ld.Z.GetUpperBound(0)
            If surface.isabove(wallxcoord, ld.Z(i), 0) Then
                pointabove(i) = True
                walls(ld.WallIndex).AddComplementaryNodes(wallxcoord, ld.Z(i))
            End If
        Next
    End Sub

    ''' <summary>A mesh point at the load point of every stage where it is in the ground.</summary>
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        For i As Integer = 0 To ld.Z.GetUpperBound(0)
            If pointabove(i) Then Continue For
            Dim n As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, ld.Z(i), If(meshDensityWall > 0, meshDensityWall, meshdensitysOIL), True)
            mesh.AdjustSegmentsDuetoSoleNode(n)
        Next
    End Sub

    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
    End Sub

    ''' <summary>"pointload node Fx Fy 0" on the wall node nearest to the load point, when active in stage stg.</summary>
    Public Sub recordStage(factor As Object, walls As Object, gravitywalls As Object, gwid As Object, fewid As Object, outputFile As Object, stg As Object)
        If Not active OrElse stg > ld.IsActive.GetUpperBound(0) OrElse Not ld.IsActive(stg) Then Exit Sub
        Dim k As Integer = Math.Min(stg, ld.Z.GetUpperBound(0))
        Dim N As FENode = NearestNode(WallNodesOf(walls, gravitywalls, gwid, fewid), wallxcoord, ld.Z(k))
        If N Is Nothing Then Exit Sub
        Dim Fx As Double = factor * ld.Px(Math.Min(k, ld.Px.GetUpperBound(0)))
        Dim Fy As Double = -factor * ld.Pz(Math.Min(k, ld.Pz.GetUpperBound(0)))
        If gwid >= 0 Then
            outputFile.WriteLine("pointload " & N.id & " " & Fx & " " & Fy)
        Else
            outputFile.WriteLine("pointload " & N.id & " " & Fx & " " & Fy & " 0")
        End If
    End Sub
End Class

''' <summary>A line load on the ground (or in it) at its own X.</summary>
Class PointLoadSoil
    Public ld As MOD_LineLoads.LineLoad
    Public PointLoad As Boolean = True
    Public Onwall As Boolean = False
    Public active As Boolean = False
    Public meshDensitySoil As Double

    Public Sub New(ByRef ld As MOD_LineLoads.LineLoad)
        Me.ld = ld
    End Sub

    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        meshDensitySoil = meshdensitysOIL
        For i As Integer = 0 To ld.Z.GetUpperBound(0)
            mesh.CheckIfExistingElseNewPoint(ld.X, ld.Z(i), meshdensitysOIL, True)
        Next
    End Sub

    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
    End Sub

    ''' <summary>"pointload node Fx Fy" on the node of an active soil element nearest to the load point.</summary>
    Public Sub recordStage(ByVal factor As Object, ByRef trianglelist As Object, ByVal outputFile As Object, ByVal stg As Object)
        If Not active OrElse stg > ld.IsActive.GetUpperBound(0) OrElse Not ld.IsActive(stg) Then Exit Sub
        Dim k As Integer = Math.Min(stg, ld.Z.GetUpperBound(0))
        Dim Nodes As New List(Of FENode)
        For Each T In trianglelist
            If Not T.active Then Continue For
            For j As Integer = 0 To 2
                Nodes.Add(T.getNode(j))
            Next
        Next
        Dim N As FENode = NearestNode(Nodes, ld.X, ld.Z(k))
        If N Is Nothing Then Exit Sub
        Dim Fx As Double = factor * ld.Px(Math.Min(k, ld.Px.GetUpperBound(0)))
        Dim Fy As Double = -factor * ld.Pz(Math.Min(k, ld.Pz.GetUpperBound(0)))
        outputFile.WriteLine("pointload " & N.id & " " & Fx & " " & Fy)
    End Sub
End Class

''' <summary>A concentrated moment on a beam wall at elevation Z.</summary>
Class MomentonWall
    Public ml As MOD_PARATIE.MomentLoad
    Public PointLoad As Boolean = True
    Public Onwall As Boolean = True
    Public wallxcoord As Double
    Public active As Boolean = False
    Public meshDensityWall As Double

    Public Sub New(ByRef ml As MOD_PARATIE.MomentLoad, ByVal wallxcoord As Double)
        Me.ml = ml
        Me.wallxcoord = wallxcoord
    End Sub

    Public Function getwallindex() As Integer
        Return ml.WallIndex
    End Function

    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        Dim n As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, ml.Z, If(meshDensityWall > 0, meshDensityWall, meshdensitysOIL), True)
        mesh.AdjustSegmentsDuetoSoleNode(n)
    End Sub

    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
    End Sub

    ''' <summary>"pointload node 0 0 M" on the beam wall node nearest to (wall line, Z), when active in stage stg.</summary>
    Public Sub recordStage(factor As Object, walls As Object, gravitywalls As Object, gwid As Object, fewid As Object, outputFile As Object, stg As Object)
        If Not active OrElse ml.IsActive Is Nothing OrElse stg > ml.IsActive.GetUpperBound(0) OrElse Not ml.IsActive(stg) Then Exit Sub
        If fewid < 0 OrElse ml.M Is Nothing Then Exit Sub
        Dim N As FENode = NearestNode(WallNodesOf(walls, gravitywalls, -1, fewid), wallxcoord, ml.Z)
        If N Is Nothing Then Exit Sub
        outputFile.WriteLine("pointload " & N.id & " 0 0 " & factor * ml.M(Math.Min(stg, ml.M.GetUpperBound(0))))
    End Sub
End Class
