''' <summary>
''' A footing of the project as a load of the finite-element model: at every stage a horizontal
''' traction over the footing width at the footing level, the footing load of the stage times
''' qScale (the pressure of a unit load: 1 / (width x length of the strip the model represents)).
''' </summary>
Class FootingLoad
    Public PointLoad As Boolean = False
    Public Onwall As Boolean = False
    Public active As Boolean = False
    Public meshDensitySoil As Double

    Public F As MOD_Footings.Footing
    Public qScale As Double

    ' the traction writer of the building footings
    Private Shared ReadOnly Traction As New buildingLoad(Nothing, 0.0#, 0.0#)

    Public Sub New(ByRef F As MOD_Footings.Footing, ByVal qScale As Double)
        Me.F = F
        Me.qScale = qScale
    End Sub

    ''' <summary>The two edge points of the footing at its level of every stage, joined by a mesh segment.</summary>
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        meshDensitySoil = meshdensitysOIL
        Dim xi As Double = F.X - F.Bx / 2
        Dim xf As Double = F.X + F.Bx / 2
        For k As Integer = 0 To F.Z.GetUpperBound(0)
            Dim p1 As Integer = mesh.CheckIfExistingElseNewPoint(xi, F.Z(k), meshdensitysOIL, True)
            Dim p2 As Integer = mesh.CheckIfExistingElseNewPoint(xf, F.Z(k), meshdensitysOIL, True)
            mesh.addsegment(New MeshSegment(mesh.points(p1), mesh.points(p2)))
        Next
    End Sub

    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
    End Sub

    ''' <summary>The traction of stage stg on the soil edges under the footing, when the footing is active then.</summary>
    Public Sub recordStage(ByVal factor As Object, ByRef trianglelist As Object, ByVal outputFile As Object, ByVal stg As Object)
        If Not active OrElse F.IsActive Is Nothing OrElse stg > F.IsActive.GetUpperBound(0) OrElse Not F.IsActive(stg) Then Exit Sub
        Dim k As Integer = Math.Min(CInt(stg), F.Z.GetUpperBound(0))
        Dim P As Double = F.P(Math.Min(CInt(stg), F.P.GetUpperBound(0)))
        Traction.activateLoadFooting(factor, trianglelist, outputFile, stg, F.X - F.Bx / 2, F.X + F.Bx / 2, F.Z(k), F.Z(k), P * qScale)
    End Sub
End Class
