' Builds a staged finite-element model of a cross-section from a design section, its soils and a
' boring. The constructor fixes the extents, the soil copies, the layer source and the mesh
' density. GenerateFEMSystemPlastic then clears every list and fills them in a fixed order: stage
' ground surfaces, top elevation, soil layer lines, water tables, walls, tunnels, supports, soil
' nails, zones and loads. The filled lists are handed to the mesher, and soil and structural
' elements are created from its result. Later steps read lists filled by earlier ones, so that
' order must be kept.
Imports VALRANO.ModMain

Partial Class systematicInteractor

    ''' <summary>
    ''' Geometric tolerance passed unchanged to each FEwall and FEgravityWall built here.
    ''' </summary>
    Public TolGeo As Integer = 8
    ''' <summary>
    ''' left, right and bottom are set by the constructor; top is only assigned in
    ''' GenerateFEMSystemPlastic, from getTopSurface.
    ''' </summary>
    Public left, right, bottom, top As Double
    Dim DS As MOD_DesignSectionClass.DesignSection
    Dim Mysoils() As MODsoils.Soil
    Dim boring As MOD_BoringClass.Boring
    ''' <summary>
    ''' Set to DS.Nstages + 1 in GenerateFEMSystemPlastic, so it counts stages 0 through DS.Nstages;
    ''' addSoilNails sizes its per-stage arrays from it and gets empty arrays if it is still 0.
    ''' </summary>
    Dim Nstages As Integer
    Public oldwater As Boolean = False
    Public HasHardeningModel As Boolean
    Public PreAnalysisFail As Boolean = False

    '------------------------------soil data---------------------------------------------
    Dim MeshType As Integer = 2
    ''' <summary>
    ''' The two values MeshType can take; MeshType, declared just above, starts at GMSH.
    ''' </summary>
    Const triangleNET As Integer = 1
    Const GMSH As Integer = 2


    ''' <summary>
    ''' Each FEsurfaces point holds an x with a left and a right elevation, so a vertical step, as
    ''' across a wall, is one point whose yL and yR differ.
    ''' </summary>
    Public soillayers As New List(Of FEsurfaces) 'list of points that holds the soil layers surface
    Public StageSurfaces As New List(Of FEsurfaces) 'list of points that holds the surface
    Public StageWaterTable As New List(Of FEsurfaces)


    Public Nodes As New List(Of FENode)

    Public SoilElements As New List(Of FEquadTriangle) ' list of soil elements
    Public SoilNodeNum As Integer

    Public Supports As New List(Of FE_Support)
    Public SupportElements As New List(Of FE_support_element)
    Public walls As New List(Of FEwall)
    Public gravitywalls As New List(Of FEgravityWall)
    Public tunnels As New List(Of tunnel)
    Public SoilNails As New List(Of FEsoilnail)
    Public soilzones As New List(Of FEsoilzone)
    Public heelblocks As New List(Of FEgravityWall)
    Public footings As New List(Of FE_footing)
    Private Loads As New List(Of Object)


    Dim lsoil As Integer
    Dim meshComp, meshSoil As Integer
    ''' <summary>
    ''' Divisors for element size: lsoil is a model length divided by the chosen Soil value, so
    ''' larger numbers give finer meshes; the Comp values go to createMeshRefinement of walls and
    ''' tunnels.
    ''' </summary>
    Const VeryCoarseSoil As Integer = 7
    Const CoarseSoil As Integer = 12
    Const mediumSoil As Integer = 16
    Const fineSoil As Integer = 20
    Const VeryfineSoil As Integer = 34
    Const VeryCoarseComp As Integer = 7
    Const CoarseComp As Integer = 12
    Const mediumComp As Integer = 16
    Const fineComp As Integer = 20
    Const VeryfineComp As Integer = 28

    Public EleType As Integer = QuadTriangles
    Public Const LinearTriangles As Integer = 0
    Public Const QuadTriangles As Integer = 1


    '------------------------------water load---------------------------------------------
    Public WaterLeftBound, WaterRightBound As Integer, WaterBottomBound As Integer = 1
    ''' <summary>
    ''' WaterTopBound, like WaterLeftBound and WaterRightBound, starts at 0; only WaterBottomBound
    ''' is initialised, to 1, the same value as boundarytype_closed.
    ''' </summary>
    Public WaterTopBound As Integer
    Public Const boundarytype_seepage = 0
    Public Const boundarytype_closed = 1


    ''' <summary>
    ''' Keeps the extents, works on a per-section copy of the soils and picks the layer source. It
    ''' also turns meshrefinement 0 to 4 into soil and component densities and derives lsoil from
    ''' them. The top argument only feeds lsoil here.
    ''' </summary>
    Public Sub New(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MySoilsInitial() As MODsoils.Soil, elementType As Integer, ByRef left As Double, ByRef right As Double, ByRef bottom As Double, ByRef top As Double, Optional ByRef meshrefinement As Double = 1)

        EleType = elementType
        Me.left = left
        Me.right = right
        Me.bottom = bottom

        Me.DS = DS
        ' AdjustSoilsForDesignApproach is given Mysoils, the array filled by CopyTo, not
        ' MySoilsInitial.
        Dim ubound As Integer = MySoilsInitial.GetUpperBound(0)
        ReDim Mysoils(0 To ubound)

        For i As Integer = 0 To ubound
            MySoilsInitial(i).CopyTo(Mysoils(i), False)
        Next

        DS.AdjustSoilsForDesignApproach(Mysoils)


        ' With a boring, layers come from the project boring; in custom-line mode a boring is
        ' assembled from DS.LayerLines instead.
        If DS.UseCustomLineMode = False Then
            boring = Project3D.Borings(DS.BoringIndex)

        Else
            ' Layer 0 is a blank placeholder so that layer i+1 matches LayerLines(i); Ko and OCR
            ' come from the soil that line indexes, using KoNC for Ko.
            boring = New MOD_BoringClass.Boring(True)
            boring.MyLayers.Add(New MOD_BoringClass.SoilLayer)
            For i As Integer = 0 To DS.LayerLines.Count - 1
                boring.MyLayers.Add(New MOD_BoringClass.SoilLayer)
                boring.MyLayers(i + 1).LayerIndx = DS.LayerLines(i).Index

                boring.MyLayers(i + 1).Ko = Mysoils(DS.LayerLines(i).Index).KoNC
                boring.MyLayers(i + 1).OCR = Mysoils(DS.LayerLines(i).Index).OCR
            Next

        End If


        '------------------------------adjusting mesh size------------------------------------
        If meshrefinement = 0 Then
            meshComp = VeryCoarseComp
            meshSoil = VeryCoarseSoil
        ElseIf meshrefinement = 1 Then
            meshComp = CoarseComp
            meshSoil = CoarseSoil
        ElseIf meshrefinement = 2 Then
            meshComp = mediumComp
            meshSoil = mediumSoil
        ElseIf meshrefinement = 3 Then
            meshComp = fineComp
            meshSoil = fineSoil
        ElseIf meshrefinement = 4 Then
            meshComp = VeryfineComp
            meshSoil = VeryfineSoil
        End If

        ' Mesh length is the model diagonal over meshSoil, truncated to an integer by the Integer
        ' field. Example: height 20, width 60, refinement 1 (divisor 12) gives
        ' sqrt(400+3600)=63.25, /12 = 5.27, stored as 5.
        lsoil = Math.Sqrt((top - bottom) ^ 2 + (left - right) ^ 2) / meshSoil
        ' For models wider than four times their height, the diagonal is replaced by 4.1 times the
        ' height. Example: height 20, width 100, divisor 12 gives 4.1*20/12 = 6.83, stored as 7.
        If Math.Abs(left - right) > 4 * Math.Abs(top - bottom) Then lsoil = 4.1 * Math.Abs(top - bottom) / meshSoil

    End Sub




    ''' <summary>
    ''' Empties every model list so a repeated GenerateFEMSystemPlastic call does not add to the
    ''' previous model.
    ''' </summary>
    Sub clearSystem()
        Nodes.Clear()
        SoilElements.Clear()
        SoilNodeNum = 0
        soillayers.Clear()
        StageSurfaces.Clear()
        StageWaterTable.Clear()

        Supports.Clear()
        SupportElements.Clear()
        SoilNails.Clear()
        soilzones.Clear()
        heelblocks.Clear()
        footings.Clear()
        walls.Clear()
        gravitywalls.Clear()
        tunnels.Clear()
        Loads.Clear()

    End Sub

    ''' <summary>
    ''' Searches ordinary walls first, then gravity walls, by their stored wall index and returns
    ''' the first match. If neither list has it, a message box is shown and 0 is returned, so
    ''' callers receive an Object.
    ''' </summary>
    Function getWall(ByRef wallindex As Integer)
        For i As Integer = 0 To walls.Count - 1
            If walls(i).WallIndex = wallindex Then
                Return walls(i)
            End If
        Next
        For i As Integer = 0 To gravitywalls.Count - 1
            If gravitywalls(i).wallindex = wallindex Then
                Return gravitywalls(i)
            End If
        Next
        MsgBox("error on wall/gravity wall selection.")
        Return 0

    End Function


    ''' <summary>
    ''' Uses the same 0 to 4 mapping as the constructor but leaves lsoil unchanged.
    ''' </summary>
    Sub ChangeMeshRefinement(ByVal meshrefinement)
        If meshrefinement = 0 Then
            meshComp = VeryCoarseComp
            meshSoil = VeryCoarseSoil
        ElseIf meshrefinement = 1 Then
            meshComp = CoarseComp
            meshSoil = CoarseSoil
        ElseIf meshrefinement = 2 Then
            meshComp = mediumComp
            meshSoil = mediumSoil
        ElseIf meshrefinement = 3 Then
            meshComp = fineComp
            meshSoil = fineSoil
        ElseIf meshrefinement = 4 Then
            meshComp = VeryfineComp
            meshSoil = VeryfineSoil
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the whole model. Stage count is fixed first, then geometry lists are filled in
    ''' dependency order, meshed, and turned into elements.
    ''' </summary>
    Sub GenerateFEMSystemPlastic(ByVal meshdir)

        clearSystem()
        Nstages = DS.Nstages + 1

        ' Must run before getTopSurface and addSoilLayers, which read StageSurfaces;
        ' StageSurfaces(0) supplies the x positions of refined layer lines.
        addSurfaces()
        '--------------------------obtaining the top surface------------------------------------------
        top = getTopSurface()

        addSoilLayers()
        addwatertable()
        addWalls()
        addtunnels()
        addheelblocks()

        ' Supports are added before their elements, and all geometry is in place before
        ' adjustTopmesh and meshing.
        addSupports(Project3D)
        addSupportsElements()

        addSoilNails()

        addSoilzones()
        addLoads()
        adjustTopmesh()

        Dim mesh As meshGMSH
        '---------------------------------------------creating GMESH input file -------------------------------------------------
        mesh = createMesh(meshdir)

        '--------------------------------------------creating soil elements and nodes ------------------------------------------
        CreateSoilElementsAndNodes(mesh)
        ' Structural elements are created after the soil mesh, using counters taken from the
        ' filled soil lists.
        Dim NodeCounting As Integer = SoilElements.Count + 1
        Dim ElementCounting As Integer = Nodes.Count + 1

        '-------------------------------------------Creating structural -------------------------------------------
        CreateStructuralElementsAndNodes(NodeCounting, ElementCounting)

    End Sub

    ''' <summary>
    ''' Builds horizontal or polyline layer boundaries, each point with the same left and right
    ''' elevation.
    ''' </summary>
    Sub addSoilLayers()
        soillayers.Clear()
        If DS.UseCustomLineMode Then
            ' Starts at the second layer line, so LayerLines(0) gives no boundary.
            For i As Integer = 1 To DS.LayerLines.Count - 1
                Dim FES As New FEsurfaces()
                For Each pt As Dpoint In DS.LayerLines(i).PT
                    FES.addPoint(pt.X, pt.Y, pt.Y)
                Next
                soillayers.Add(FES)
            Next

        Else
            ' From the boring, boundaries start at MyLayers(2), skipping layers 0 and 1; each sits
            ' at that layer's EL.
            If DS.FE_RefineMeshSurfaces Then
                Dim node As Integer
                For i As Integer = 2 To boring.MyLayers.Count - 1
                    Dim FES As New FEsurfaces()
                    For node = 0 To StageSurfaces(0).x.Count - 1
                        FES.addPoint(StageSurfaces(0).x(node), boring.MyLayers(i).EL, boring.MyLayers(i).EL)
                    Next
                    ' a spacing given in the mesh settings puts a point every DX instead
                    If DS.FE_MeshRefineDX > 0 Then
                        FES = New FEsurfaces()
                        ' With spacing DX, points go every DX from left and the last is clamped to
                        ' right. Example: left 0, right 25, DX 10 gives Ceiling(2.5)=3, so x = 0,
                        ' 10, 20, 25.
                        For node = 0 To CInt(Math.Ceiling((right - left) / DS.FE_MeshRefineDX))
                            FES.addPoint(Math.Min(left + node * DS.FE_MeshRefineDX, right), boring.MyLayers(i).EL, boring.MyLayers(i).EL)
                        Next
                    End If
                    soillayers.Add(FES)
                Next
            Else
                ' Unrefined boundaries are single segments from left to right.
                For i As Integer = 2 To boring.MyLayers.Count - 1
                    Dim FES As New FEsurfaces()
                    FES.addPoint(left, boring.MyLayers(i).EL, boring.MyLayers(i).EL)
                    FES.addPoint(right, boring.MyLayers(i).EL, boring.MyLayers(i).EL)
                    soillayers.Add(FES)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one ground surface per stage. Each surface takes the first wall's left-side points,
    ''' then for each wall a step point (or the gravity-wall hook) and that wall's right-side
    ''' points, in Staging order.
    ''' </summary>
    Sub addSurfaces()
        Dim point As Dpoint
        Dim iNF As Integer

        StageSurfaces.Clear()
        ' Stage loop includes GetNumberOfStages itself, giving one more surface than that count.
        For i As Integer = 0 To DS.GetNumberOfStages()
            Dim FES As New FEsurfaces()
            For j As Integer = 0 To DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)
                point = DS.Staging(0).S(i).SurfaceL(j)
                FES.addPoint(point.X, point.Y, point.Y)
            Next
            For d As Integer = 0 To DS.Staging.Count - 1
                iNF = DS.Staging(d).S(i).SurfaceL.GetUpperBound(0)
                ' VB And/Or evaluate both sides, so RT_Wal must be readable even when UseRT_Wall
                ' is False; RT walls of GeneralType 0 or 3 are handled as gravity walls throughout
                ' this class.
                If DS.Staging(d).MyWall.UseRT_Wall = True And (DS.Staging(d).RT_Wal.GeneralType = 0 Or DS.Staging(d).RT_Wal.GeneralType = 3) Then
                    AddComplexGravitywallSurface(FES, iNF, d, i)
                Else
                    ' Step at the wall centreline: x is the last left point plus half the wall
                    ' width, yL the left surface and yR the first right-surface elevation.
                    ' Example: last left point (10, 0), W 0.6, right start Y -5 gives point (10.3,
                    ' 0, -5).
                    Dim dimtemp = DS.Staging(d).S(i).SurfaceL(iNF).X + DS.Staging(d).MyWall.W / 2
                    FES.addPoint(dimtemp, DS.Staging(d).S(i).SurfaceL(iNF).Y, DS.Staging(d).S(i).SurfaceR(0).Y)
                End If

                For j As Integer = 0 To DS.Staging(d).S(i).SurfaceR.GetUpperBound(0)
                    point = DS.Staging(d).S(i).SurfaceR(j)
                    FES.addPoint(point.X, point.Y, point.Y)
                Next
            Next
            StageSurfaces.Add(FES)

        Next


    End Sub

    ''' <summary>
    ''' fid is the upper bound of the left surface, so xi0/Yi0 are its last point and xif/Yif the
    ''' first right-surface point of wall wid at stage i; nothing is added to newSurface.
    ''' </summary>
    Sub AddComplexGravitywallSurface(ByRef newSurface As FEsurfaces, ByRef fid As Integer, ByRef wid As Integer, ByRef i As Integer)


        Dim xi0 = DS.Staging(wid).S(i).SurfaceL(fid).X
        Dim Yi0 = DS.Staging(wid).S(i).SurfaceL(fid).Y
        Dim xif = DS.Staging(wid).S(i).SurfaceR(0).X
        Dim Yif = DS.Staging(wid).S(i).SurfaceR(0).Y
    End Sub
    ''' <summary>
    ''' Builds one water table per stage, either from a custom polyline or from the flat levels on
    ''' each side of each wall.
    ''' </summary>
    Sub addwatertable()
        StageWaterTable.Clear()
        For i As Integer = 0 To DS.GetNumberOfStages()
            Dim FES As New FEsurfaces()
            If DS.Staging(0).S(i).Water.UseCustomSurface Then
                For j As Integer = 0 To DS.Staging(0).S(i).Water.CustomSurface.PT.GetUpperBound(0)
                    Dim pt As ModMain.Dpoint = DS.Staging(0).S(i).Water.CustomSurface.PT(j)
                    FES.addPoint(pt.X, pt.Y, pt.Y)
                Next

                For d As Integer = 0 To DS.Staging.Count - 1
                    If DS.Staging(d).MyWall.UseRT_Wall = True And (DS.Staging(d).RT_Wal.GeneralType = 0 Or DS.Staging(d).RT_Wal.GeneralType = 3) Then

                    Else

                        ' Xi to Xf is the footprint of a non-gravity wall.
                        Dim Xi = DS.Staging(d).MyWall.X
                        Dim Xf = DS.Staging(d).MyWall.X + DS.Staging(d).MyWall.W

                        Dim i_ = 0

                        ' The end bound is evaluated once, so i_ counts removals and shifts the
                        ' index back. Each removal shortens the list by one, so j - i_ stays
                        ' within range.
                        For j As Integer = 0 To FES.x.Count - 1
                            If FES.x(j - i_) >= Xi And FES.x(j - i_) <= Xf Then
                                FES.x.RemoveAt(j - i_)
                                FES.yL.RemoveAt(j - i_)
                                FES.yR.RemoveAt(j - i_)

                                i_ = i_ + 1

                            End If
                        Next

                        ' The wall is bridged by three points: Xi at Water_EL, a centreline step
                        ' from Zeci to Zecf, and Xf.
                        Dim Zeci As Double = Water_EL(i, Xi, DS, 0)
                        Dim Zecf As Double = Water_EL(i, Xf, DS, 0)
                        FES.addPoint(Xi, Zeci, Zeci)
                        FES.addPoint(DS.Staging(d).MyWall.X + DS.Staging(d).MyWall.W / 2, Zeci, Zecf)
                        FES.addPoint(Xf, Zecf, Zecf)
                    End If

                Next
                ' These points were appended after the custom points, so the surface is sorted by
                ' x.
                FES.SortX()
            Else
                ' Flat case: water level Z from the left end up to each wall, then Zexc behind it;
                ' gravity walls add no point.
                FES.addPoint(left, DS.Staging(0).S(i).Water.Z, DS.Staging(0).S(i).Water.Z)

                For d As Integer = 0 To DS.Staging.Count - 1
                    If DS.Staging(d).MyWall.UseRT_Wall = True And (DS.Staging(d).RT_Wal.GeneralType = 0 Or DS.Staging(d).RT_Wal.GeneralType = 3) Then

                    Else
                        FES.addPoint(DS.Staging(d).MyWall.X + DS.Staging(d).MyWall.W / 2, DS.Staging(d).S(i).Water.Z, DS.Staging(d).S(i).Water.Zexc)

                    End If

                Next

                ' The right end takes the last wall's Zexc.
                FES.addPoint(right, DS.Staging(DS.Staging.Count - 1).S(i).Water.Zexc, DS.Staging(DS.Staging.Count - 1).S(i).Water.Zexc)
            End If
            StageWaterTable.Add(FES)

        Next


    End Sub

    ''' <summary>
    ''' Creates a tunnel per instance with its analysis section and per-stage water boundaries, then
    ''' refines the mesh around all tunnels.
    ''' </summary>
    Sub addtunnels()
        For i As Integer = 0 To DS.TunnelInstances.Count - 1
            Dim tuns As MOD_Tunnels.TunnelSection = MOD_Tunnels.TunnelSection.ReturnBasedOnTag(DS.TunnelInstances(i).SectionTag, Project3D.TunnelSections)
            Dim sectunn As genericTunnelSection = DS.TunnelInstances(i).getAnalysisSection(DS.Nstages + 1, Project3D.TunnelSections)
            tunnels.Add(New GenericTunnel(DS.TunnelInstances(i).x, DS.TunnelInstances(i).z, sectunn, False, DS.TunnelInstances(i).Rinter))
            ' One flag per stage 0..DS.Nstages, default 0. WaterBoundaries 1 sets every stage to
            ' 1; 2 sets only the stages named by MyN in consolidation entries marked
            ' TreatAsPermeable.
            Dim fixed(0 To DS.Nstages) As Integer
            Select Case DS.TunnelInstances(i).WaterBoundaries
                Case 1
                    For n As Integer = 0 To fixed.GetUpperBound(0)
                        fixed(n) = 1
                    Next
                Case 2
                    For n As Integer = 0 To DS.TunnelInstances(i).ConsolidationParam.Count - 1
                        If DS.TunnelInstances(i).ConsolidationParam(n).TreatAsPermeable Then
                            fixed(DS.TunnelInstances(i).ConsolidationParam(n).MyN) = 1
                        End If
                    Next
            End Select
            ' The section permeability is multiplied by 3600 before being passed with the flags.
            tunnels(tunnels.Count - 1).addFlowBoundaries(fixed, tuns.Permeability * 3600)
        Next
        For i As Integer = 0 To tunnels.Count - 1
            tunnels(i).createMeshRefinement(meshComp)
        Next

    End Sub


    ''' <summary>
    ''' Adds one ordinary or gravity wall per staging entry in Staging order, attaches extra wall
    ''' elements, refines meshes around them, then coarsens walls never active.
    ''' </summary>
    Sub addWalls()
        For i As Integer = 0 To DS.Staging.Count - 1

            If DS.Staging(i).MyWall.UseRT_Wall = True And (DS.Staging(i).RT_Wal.GeneralType = 0 Or DS.Staging(i).RT_Wal.GeneralType = 3) Then

                ' Material ids continue after the boring layers. Example: 5 layers and
                ' ConcMatIndex 0 give 5 - 1 + 0 + 1 = 5.
                Dim matid As Double = boring.MyLayers.Count - 1 + DS.Staging(i).RT_Wal.ConcMatIndex + 1
                Dim rho As Double = Project3D.Concrete(DS.Staging(i).RT_Wal.ConcMatIndex).g
                addgravityWall(DS.Staging(i).RT_Wal.x, DS.Staging(i).RT_Wal.y, DS.Staging(i).MyWall, matid, rho, i)

            Else
                Dim EI As Double = MOD_Walls.GetWallEI(Project3D, Project3D.WallSections(DS.Staging(i).MyWall.MyWallIndex), 0, Project3D.Concrete, Project3D.Steel, DS, False)
                addWall(DS.Staging(i).MyWall, EI, 10, 1, i)
            End If


        Next

        ' WallIndex is used as a position in walls, which holds only non-gravity walls; entries
        ' with -1 are ignored.
        If Not IsNothing(DS.WallElements) Then
            For j As Integer = 0 To DS.WallElements.Count - 1
                If DS.WallElements(j).WallIndex > -1 Then
                    Dim EI As Double = MOD_Walls.GetWallEI(Project3D, Project3D.WallSections(DS.WallElements(j).WallProperty(0)), 0, Project3D.Concrete, Project3D.Steel, DS, False)
                    walls(DS.WallElements(j).WallIndex).addWallElement(DS.WallElements(j), EI)
                End If
            Next
        End If

        For j As Integer = 0 To walls.Count - 1
            walls(j).createMeshRefinement(meshComp)
        Next

        For j As Integer = 0 To gravitywalls.Count - 1
            gravitywalls(j).createMeshRefinement(meshComp)

        Next
        readjustMeshIfDeactivated()


    End Sub
    ''' <summary>
    ''' Walks Staging in the same order as addWalls, with separate counters g and wid, so each
    ''' counter matches list positions in gravitywalls and walls.
    ''' </summary>
    Sub readjustMeshIfDeactivated()
        Dim g As Integer
        Dim wid As Integer
        For i As Integer = 0 To DS.Staging.Count - 1
            If DS.Staging(i).MyWall.UseRT_Wall = True And (DS.Staging(i).RT_Wal.GeneralType = 0 Or DS.Staging(i).RT_Wal.GeneralType = 3) Then
                Dim deactivate As Boolean = True
                For stage As Integer = 0 To DS.Nstages
                    If DS.Staging(i).S(stage).AnyWallIsActive = True Then
                        deactivate = False
                        Exit For
                    End If
                Next
                ' A wall not active in any stage 0..DS.Nstages gets the soil density instead of
                ' its component density.
                If deactivate = True Then
                    gravitywalls(g).meshdensity = meshSoil
                End If
                g = g + 1
            Else
                Dim deactivate As Boolean = True
                For stage As Integer = 0 To DS.Nstages
                    If DS.Staging(i).S(stage).AnyWallIsActive = True Then
                        deactivate = False
                        Exit For
                    End If
                Next
                If deactivate = True Then
                    walls(wid).meshdensity = meshSoil
                End If
                wid = wid + 1
            End If
        Next


    End Sub
    ''' <summary>
    ''' Places a vertical wall on the centreline x = X + W/2 from Top down to Top - L. Friction
    ''' types 0 and 2 pass 0.9; others pass DFRP/100 with a floor of 0.05, so DFRP 2 gives 0.02,
    ''' raised to 0.05.
    ''' </summary>
    Sub addWall(ByRef lwall As MOD_WallTemplate.WallInstance, ByRef E As Double, ByRef A As Double, ByRef I As Double, ByRef wallindex As Integer)
        If lwall.DFrictionType = 0 Or lwall.DFrictionType = 2 Then
            walls.Add(New FEwall(lwall.X + lwall.W / 2, lwall.X + lwall.W / 2, lwall.Top, lwall.Top - lwall.L, E, A, I, wallindex, TolGeo, False, 0.9))
        Else
            walls.Add(New FEwall(lwall.X + lwall.W / 2, lwall.X + lwall.W / 2, lwall.Top, lwall.Top - lwall.L, E, A, I, wallindex, TolGeo, False, Math.Max(0.05, lwall.DFRP / 100)))
        End If


    End Sub


    ''' <summary>
    ''' Same friction choice as addWall, except that DFRP/100 has no lower floor.
    ''' </summary>
    Sub addgravityWall(ByRef x() As Double, ByRef y() As Double, ByRef lwall As MOD_WallTemplate.WallInstance, ByRef matid As Integer, ByRef rho As Double, ByRef wallindex As Integer)


        If lwall.DFrictionType = 0 Or lwall.DFrictionType = 2 Then
            gravitywalls.Add(New FEgravityWall(x, y, matid, rho, wallindex, TolGeo, False, 0.9))
        Else
            gravitywalls.Add(New FEgravityWall(x, y, matid, rho, wallindex, TolGeo, False, lwall.DFRP / 100))
        End If

    End Sub
    Sub addSoilzones()
        For Each zone As MOD_SoilZone.SoilZone In DS.SoilZones
            soilzones.Add(New FEsoilzone(zone))
        Next

    End Sub
    ''' <summary>
    ''' Picks project footings whose y lies within a window around the first wall's Y. The window is
    ''' half the wall length each side, at least 1.5. Example: L 10 gives ±5; L 2 gives ±1.5.
    ''' </summary>
    Sub addFootings()
        If Not IsNothing(Project3D.Footings) Then
            Dim CZi As Object = DS.Staging(0).MyWall.Y - Math.Max(DS.Staging(0).MyWall.L / 2, 1.5)
            Dim CZf As Object = DS.Staging(0).MyWall.Y + Math.Max(DS.Staging(0).MyWall.L / 2, 1.5)
            For i As Integer = 0 To Project3D.Footings.Count - 1
                If Project3D.Footings(i).y <= CZf And Project3D.Footings(i).y >= CZi Then
                    ' Factor passed to FootingLoad: 1 / Bx / window length. Example: Bx 2, window
                    ' 10 gives 0.05.
                    Dim height As Double = 1 / Project3D.Footings(i).Bx / (CZf - CZi)
                    Loads.Add(New FootingLoad(Project3D.Footings(i), height))
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Adds one FEsoilnail per design nail with steel EA, grout diameter and grout EA from DS, then
    ''' refines the mesh around each nail with density 6.
    ''' </summary>
    Sub addSoilNails()
        Dim soilnailEA As Double
        For Each soilnail As MOD_SlopeStabl.SoilNail In DS.SoilNails
            soilnailEA = DS.GetSoilNailEA(soilnail, True, Project3D.Tiebacks, Project3D.RebarSteel)
            Dim groutD, groutEA As Double
            DS.GetsoilnailEAgrout(soilnail, groutD, groutEA, True, Project3D.Tiebacks, Project3D.Concrete)
            Dim cx As Double = soilnail.X
            Dim cz As Double = soilnail.Z
            ' One entry per stage, left at False and 0 when passed to FEsoilnail.
            Dim ax(0 To Nstages - 1) As Boolean
            Dim ae(0 To Nstages - 1) As Double
            ' The grout stiffness argument is groutEA + soilnailEA / groutD; EA and 1 are passed
            ' as the nail's own stiffness pair.
            SoilNails.Add(New FEsoilnail(cx, cz, soilnail.X1, soilnail.Z1, soilnail.X2, soilnail.Z2, soilnailEA, 1, groutD, groutEA + soilnailEA / groutD, ax, ae, soilnail.S, soilnail.ConnectToFacing, soilnail.FacingIndex))
            SoilNails(SoilNails.Count - 1).createMeshRefinement(6)
        Next

    End Sub

End Class
