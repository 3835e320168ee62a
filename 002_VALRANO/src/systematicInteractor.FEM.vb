Partial Class systematicInteractor

    ''' <summary>
    ''' Builds the mesher geometry (stage surfaces, layer interfaces, walls, gravity walls, heel
    ''' blocks, tunnels, supports, support elements, nails and loads) in the rectangle left..right,
    ''' bottom..top with element size lsoil, and writes MeshInput.geo into meshDir.
    ''' </summary>
    Public Function GMSHextractMeshInput(ByRef meshDir As String, ByVal lsoil As Double) As meshGMSH
        Dim mesh As New meshGMSH(left, right, bottom, top, lsoil)
        For Each S In StageSurfaces
            mesh.AddPolyline(SurfaceXs(S), SurfaceYs(S), lsoil)
        Next
        For Each S In soillayers
            mesh.AddPolyline(SurfaceXs(S), SurfaceYs(S), lsoil)
        Next
        For Each w In walls
            w.AddinMesh(mesh)
        Next
        For Each w In gravitywalls
            w.AddinMesh(mesh)
        Next
        For Each w In heelblocks
            w.AddinMesh(mesh)
        Next
        For Each t In tunnels
            t.AddinMesh(mesh)
        Next
        For Each s In Supports
            s.AddinMesh(mesh)
        Next
        For Each s In SupportElements
            s.AddinMesh(mesh)
        Next
        For Each s In SoilNails
            s.AddinMesh(mesh)
        Next
        For Each ld In Loads
            ld.AddinMesh(mesh, CDbl(lsoil), StageSurfaces)
        Next
        mesh.PrepareGeometry()
        For Each ld In Loads
            ld.addMeshField(mesh, CDbl(lsoil))
        Next
        mesh.WriteGeo(meshDir)
        Return mesh
    End Function

    ''' <summary>
    ''' The vertices of a surface as a polyline: a vertex with a step gives two points. A surface
    ''' that ends inside the model runs on to its sides at its end levels (as getY reads it
    ''' there), so the mesh follows it over the whole width.
    ''' </summary>
    Private Function SurfaceXs(ByVal S As FEsurfaces) As List(Of Double)
        Dim xs As New List(Of Double)
        If S.x.Count > 0 AndAlso left < S.x(0) Then xs.Add(left)
        For i = 0 To S.x.Count - 1
            xs.Add(S.x(i))
            If S.yR(i) <> S.yL(i) Then xs.Add(S.x(i))
        Next
        If S.x.Count > 0 AndAlso right > S.x(S.x.Count - 1) Then xs.Add(right)
        Return xs
    End Function

    Private Function SurfaceYs(ByVal S As FEsurfaces) As List(Of Double)
        Dim ys As New List(Of Double)
        If S.x.Count > 0 AndAlso left < S.x(0) Then ys.Add(S.yL(0))
        For i = 0 To S.x.Count - 1
            ys.Add(S.yL(i))
            If S.yR(i) <> S.yL(i) Then ys.Add(S.yR(i))
        Next
        If S.x.Count > 0 AndAlso right > S.x(S.x.Count - 1) Then ys.Add(S.yR(S.x.Count - 1))
        Return ys
    End Function

    ''' <summary>
    ''' Writes the conditions of one stage (after its activation): soil weight or removal, nodes out
    ''' of the ground, walls, gravity walls, heel blocks, tunnels, supports, support elements, nails,
    ''' soil zones, loads and the free water on the walls and the ground.
    ''' </summary>
    Sub recordStage(ByVal stg As Integer, ByVal outputfile As Object)
        For Each e In SoilElements
            If e.active Then
                outputfile.WriteLine("BodyLoad " & e.eleId & " 0 " & e.gr)
            Else
                outputfile.WriteLine("EleDeactivate " & e.eleId)
            End If
        Next
        For i = 0 To SoilNodeNum - 1
            If Nodes(i).ndofs = 2 And Not Nodes(i).active Then outputfile.WriteLine("NodeDeactivate " & Nodes(i).id)
        Next
        For Each w In walls
            w.recordStage(outputfile)
        Next
        For Each w In gravitywalls
            w.recordStage(outputfile)
        Next
        For Each w In heelblocks
            w.recordStage(outputfile)
        Next
        For Each t In tunnels
            t.recordStage(outputfile, stg)
        Next
        For Each s In Supports
            s.recordStage(outputfile, stg, Nodes)
        Next
        For Each s In SupportElements
            s.recordStage(outputfile, stg, Nodes)
        Next
        For Each s In SoilNails
            s.recordStage(outputfile, stg, Nodes)
        Next
        For Each z In soilzones
            If Not z.active Then Continue For
            Dim ocr As Double
            Dim soil As Integer = z.zone.GetSoilIndexAtStage(stg, ocr)
            If soil < 1 Then Continue For
            For Each e In z.elements
                If e.active Then outputfile.WriteLine("changeElementMaterial " & e.eleId & " " & boring.MyLayers.Count + Project3D.Concrete.GetUpperBound(0) + soil)
            Next
        Next
        For Each ld In Loads
            If TypeOf ld Is DistributedLoadWall Then
                Dim gwid, fewid As Integer
                getGwallid(ld.getwallindex(), gwid, fewid, DS)
                ld.recordStage(1.0, walls, gravitywalls, gwid, fewid, outputfile, stg)
            ElseIf TypeOf ld Is DistributedLoadSoil Or TypeOf ld Is buildingLoad Then
                ld.recordStage(1.0, SoilElements, outputfile, stg)
            ElseIf ld.Onwall Then
                Dim gwid, fewid As Integer
                getGwallid(ld.getwallindex(), gwid, fewid, DS)
                ld.recordStage(1.0, walls, gravitywalls, gwid, fewid, outputfile, stg)
            Else
                ld.recordStage(1.0, SoilElements, outputfile, stg)
            End If
        Next
        If stg <= StageWaterTable.Count - 1 And walls.Count > 0 Then
            recordStageHydrostaticSurfaceAbove(DS, stg, outputfile)
        End If
    End Sub

End Class
