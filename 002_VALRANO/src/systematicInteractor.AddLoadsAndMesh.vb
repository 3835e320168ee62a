' Part of the finite-element interactor that turns project data into a 2D model. It fills the
' shared Loads list from the surcharges, line loads, moments, buildings, footings, trains,
' extruded structures and wave loads held in DS and Project3D. It refines stage surfaces, runs
' gmsh and reads its mesh back. It also derives top elevations from StageSurfaces and
' gravitywalls. Several methods read or write the class fields top, bottom, walls, gravitywalls
' and heelblocks, so their results depend on what the rest of the class has already filled in.
Imports Geolib.arrays
Imports Geolib.Generic_calculations
Imports VALRANO.GwInteraction3D
Imports GeoLib.DateTime
Imports DEEPEXdll.MOD_TrainLoads
Imports DEEPEXdll.MOD_PARATIE
Imports DEEPEXdll.MOD_FEA_Results
Imports DEEPEXdll.MOD_LineLoads
Imports DEEPEXdll.MOD_ExtrudedStructure
Partial Friend Class systematicInteractor
    '********************************************************************************************************************
    Sub addLoads()
        Dim surf As FEsurfaces, S As MOD_SoilCodes.General_SoilCode
        ' The envelope of all stage surfaces is computed once here. Every wall load that gets an
        ' above-soil check below is tested against this same surface.
        surf = CalculateTopSurface()
        '-------------------------------------------------------------------------------
        '
        '   surface surcharges, point loads, distributed loads 
        '
        '-------------------------------------------------------------------------------
        For i = 0 To DS.Surcharges.Count - 1
            ' A surcharge becomes a wall load only when it is flagged on a wall and points to a
            ' real staging index. Any other surcharge, including one flagged on a wall with index
            ' -1, is applied to the soil.
            If DS.Surcharges(i).IsOnWall And DS.Surcharges(i).WallIndex > -1 Then
                With DS.Staging(DS.Surcharges(i).WallIndex)
                    ' Retaining walls of GeneralType 0 or 3 take the load at MyWall.X, with no
                    ' mesh density and no above-soil check. All other walls take it at the wall
                    ' centre X + W/2. For example, X=10 and W=0.8 give 10.4.
                    If .MyWall.UseRT_Wall And (.RT_Wal.GeneralType = 0 Or .RT_Wal.GeneralType = 3) Then
                        Loads.Add(New DistributedLoadWall(DS.Surcharges(i), .MyWall.X))
                    Else
                        Loads.Add(New DistributedLoadWall(DS.Surcharges(i), .MyWall.X + .MyWall.W / 2))
                        Loads(Loads.Count - 1).meshDensityWall = getWall(DS.Surcharges(i).WallIndex).meshdensity
                        Loads(Loads.Count - 1).CheckForNodesAboveSoil(walls, surf)
                    End If
                End With
            Else
                Loads.Add(New DistributedLoadSoil(DS.Surcharges(i)))
            End If
        Next
        '-------------------------------------------------------------------------------
        '
        '   wall point loads
        '
        '-------------------------------------------------------------------------------
        If DS.LineLoads.Count > 0 Then
            For i = 0 To DS.LineLoads.Count - 1
                ' Line loads follow the same wall/soil split as surcharges. The final flag passed
                ' to PointLoadWall records which wall branch was taken.
                If DS.LineLoads(i).IsOnWall And DS.LineLoads(i).WallIndex > -1 Then
                    With DS.Staging(DS.LineLoads(i).WallIndex)
                        If .MyWall.UseRT_Wall And (.RT_Wal.GeneralType = 0 Or .RT_Wal.GeneralType = 3) Then
                            Loads.Add(New PointLoadWall(DS.LineLoads(i), DS.LineLoads(i).X, True))

                        Else
                            Loads.Add(New PointLoadWall(DS.LineLoads(i), .MyWall.X + .MyWall.W / 2, False))
                            Loads(Loads.Count - 1).meshDensityWall = getWall(DS.LineLoads(i).WallIndex).meshdensity
                            Loads(Loads.Count - 1).CheckForNodesAboveSoil(walls, surf)

                        End If
                    End With
                Else
                    Loads.Add(New PointLoadSoil(DS.LineLoads(i)))
                End If
            Next
        End If

        '-----------------------------------------------------------------------------
        '
        ' buildings loads
        '
        '-------------------------------------------------------------------------------
        If Not IsNothing(Project3D.Buildings) Then
            For i = 0 To Project3D.Buildings.Count - 1
                Loads.Add(New buildingLoad(Project3D.Buildings(i), 0, 1))
            Next
        End If

        '-----------------------------------------------------------------------------
        '
        ' buildings footings loads
        '
        '-------------------------------------------------------------------------------

        If Not IsNothing(Project3D.Footings) Then
            ' Only footings whose y lies within a band around the first staging wall are kept. The
            ' band's half-width is l/2, but never less than 1.5. For example, l=2 gives Y±1.5 and
            ' l=6 gives Y±3.
            Dim ymin As Double = DS.Staging(0).MyWall.Y - Math.Max(DS.Staging(0).MyWall.l / 2, 1.5)
            Dim ymax As Double = DS.Staging(0).MyWall.Y + Math.Max(DS.Staging(0).MyWall.l / 2, 1.5)

            For i = 0 To Project3D.Footings.Count - 1
                If Project3D.Footings(i).y <= ymax And Project3D.Footings(i).y >= ymin Then
                    Dim footingLoad As Double
                    ' This is a unit load per footing area. For example, Bx=2 and By=0.5 give
                    ' 1/2/0.5 = 1.
                    footingLoad = 1 / Project3D.Footings(i).Bx / Project3D.Footings(i).By
                    Loads.Add(New FootingLoad(Project3D.Footings(i), footingLoad))
                End If
            Next


        End If


        '-------------------------------------------------------------------------------
        '
        '   moment loads
        '
        '-------------------------------------------------------------------------------
        If DS.MomentLoads.Count > 0 Then
            For i = 0 To DS.MomentLoads.Count - 1
                ' Moments with WallIndex -1 are dropped silently. On walls of GeneralType 0 or 3
                ' they are dropped with a message, so only other walls receive a MomentonWall.
                If DS.MomentLoads(i).WallIndex > -1 Then
                    With DS.Staging(DS.MomentLoads(i).WallIndex)
                        If .MyWall.UseRT_Wall And (.RT_Wal.GeneralType = 0 Or .RT_Wal.GeneralType = 3) Then
                            MsgBox("FEM analysis:Moment imposed loads are not applicable to gravity walls. The moment load is ignored in the current analysis run.", MsgBoxStyle.Critical)
                        Else
                            Loads.Add(New MomentonWall(DS.MomentLoads(i), .MyWall.X + .MyWall.W / 2))
                            Loads(Loads.Count - 1).meshDensityWall = getWall(DS.MomentLoads(i).WallIndex).meshdensity
                        End If
                    End With
                End If
            Next
        End If
        '-------------------------------------------------------------------------------
        '
        '   Train Loads via surface surcharges
        '
        '-------------------------------------------------------------------------------
        If Not IsNothing(DS.Trains) Then
            For i = 0 To DS.Trains.Count - 1
                ' Train loads are appended to Loads directly by the calculator, not returned as
                ' objects.
                TrainLoadCalculator.CalculateTrainTrackLoadFEM(Loads, DS.Trains(i), DS, Project3D)
            Next

        End If
        If Project3D.ExtrudedStructures.Count > 0 Then
            ' All extruded structures are placed into one shared ExtrudedBuildingLoad, which is
            ' then added as a single entry.
            Dim ExtrudedBuildingLoad = New ExtrudedBuildingLoad()
            ExtrudedStructure.FEM_Place_AllStructures(DS, Project3D.ExtrudedStructures, ExtrudedBuildingLoad)
            Loads.Add(ExtrudedBuildingLoad)
        End If
        '-------------------------------------------------------------------------------
        '
        '   generate load surcharges for the waves
        '
        '-------------------------------------------------------------------------------
        MOD_SoilCodes.Reset_SoilCode(S)
        Dim WaveLoads As List(Of Surcharge) = DeepCalculator.GenerateListOfLoadsForWaveAnalysisFEM(DS, S, Project3D)
        If Not WaveLoads Is Nothing Then
            If WaveLoads.Count >= 0 Then
                For Each wLoad In WaveLoads
                    ' Wave surcharges are routed exactly like ordinary surcharges, including the
                    ' gravity-wall position rule and the above-soil check.
                    If wLoad.IsOnWall And wLoad.WallIndex > -1 Then
                        With DS.Staging(wLoad.WallIndex)
                            If .MyWall.UseRT_Wall And (.RT_Wal.GeneralType = 0 Or .RT_Wal.GeneralType = 3) Then
                                Loads.Add(New DistributedLoadWall(wLoad, .MyWall.X))
                            Else
                                Loads.Add(New DistributedLoadWall(wLoad, .MyWall.X + .MyWall.W / 2))
                                Loads(Loads.Count - 1).meshDensityWall = getWall(wLoad.WallIndex).meshdensity
                                Loads(Loads.Count - 1).CheckForNodesAboveSoil(walls, surf)
                            End If
                        End With

                    Else
                        Loads.Add(New DistributedLoadSoil(wLoad))
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each segment of S longer than 1.8·DX is refined in place by inserting evenly spaced points.
    ''' A segment that contains any XnoCross value is left whole.
    ''' </summary>
    Sub SplitStageSurfaceX(ByRef S As FEsurfaces, ByRef DX As Double, ByRef XnoCross As List(Of Double))
        Dim i As Integer, j As Integer
        i = 0
        Dim iNext As Double, ynext As Double
        Dim iAdd As Integer
        While i <= S.x.Count - 2
            If Not XnoCross Is Nothing Then
                For j = 0 To XnoCross.Count - 1
                    ' A segment that holds a protected x is skipped without splitting. Control
                    ' then jumps past the refinement code to the next segment.
                    If XnoCross(j) >= S.x(i) And XnoCross(j) <= S.x(i + 1) Then
                        i = i + 1
                        GoTo Nextstep
                    End If
                Next
            End If
            If S.x(i + 1) > S.x(i) + DX * 1.8 Then
                ' The assignment converts the Double ratio to an Integer by rounding. For example,
                ' x from 0 to 10 with DX=3 gives 10 > 5.4 and iAdd = 3, so points are inserted at
                ' 3.333 and 6.667.
                iAdd = (S.x(i + 1) - S.x(i)) / DX
                iNext = S.x(i + 1)
                ynext = S.yL(i + 1)
                If iAdd > 0 Then
                    For j = 1 To iAdd - 1
                        ' S.x(i) is the fixed segment start, so each inserted x keeps the spacing
                        ' exact. yL is interpolated linearly in the same way.
                        S.x.Insert(i + j, S.x(i) + j * (iNext - S.x(i)) / iAdd)
                        S.yL.Insert(i + j, S.yL(i) + j * (ynext - S.yL(i)) / iAdd)
                        ' Inserted points copy yL into yR, so any left/right step is not
                        ' interpolated inside the segment.
                        S.yR.Insert(i + j, S.yL(i + j))
                    Next
                    ' Skipping iAdd points lands on the segment's original end point, which then
                    ' starts the next segment.
                    i = i + iAdd
                End If
            Else
                i = i + 1
            End If
Nextstep:
        End While
    End Sub
    ''' <summary>
    ''' Warnings are shown first, then the model parts are written to Dir in this fixed order.
    ''' </summary>
    Sub RecordModel(Dir)
        Runwarnings()
        recordNodes(Dir)
        recordElements(Dir)
        exportConstraints(Dir)
        recordMaterials(Dir)
        recordStages(Dir)
        recordFlowStages(Dir)
        recordLoads(Dir)
    End Sub
    Sub Runwarnings()
        For i = 0 To Nstages - 1
            ' At most one notice is shown, even if several stages are plugged on either side.
            If DS.Stages(i).WaterIsPluggedRight Then MsgBox("seal conditions are applied In excavation with or without the presence Of a plug.", MsgBoxStyle.Information) : Exit For
            If DS.Stages(i).WaterIsPluggedLeft Then MsgBox("seal conditions are applied In excavation with or without the presence Of a plug.", MsgBoxStyle.Information) : Exit For
        Next
    End Sub
    Public Sub adjustTopmesh()
        Dim i As Integer, j As Integer
        ' The field top is only ever raised here, to at least the highest vertex of any gravity
        ' wall.
        For i = 0 To gravitywalls.Count - 1
            For j = 0 To gravitywalls(i).y.Count - 1
                top = Math.Max(top, gravitywalls(i).y(j))
            Next
        Next
    End Sub
    ''' <summary>
    ''' The steps must run in this order: the gmsh input is written to meshDir, gmsh is run,
    ''' MeshOutput is read back, and then nodes and triangles are adjusted for gravity walls and
    ''' heel blocks. The adjusted lists stay local to this method, and only the meshGMSH object is
    ''' returned.
    ''' </summary>
    Public Function createMesh(ByRef meshDir As String)
        Dim mymeshGMSH As meshGMSH
        mymeshGMSH = GMSHextractMeshInput(meshDir, lsoil)
        GMSHgenerateMesh(meshDir)
        Dim meshNodes As New List(Of MeshNode)
        Dim meshtriangles As New List(Of meshTriangle)

        mymeshGMSH.ReadMesh(meshDir, meshNodes, meshtriangles)

        mymeshGMSH.AdjustMesh(meshNodes, meshtriangles, gravitywalls, heelblocks)
        Dim i As Integer
        For i = 0 To gravitywalls.Count - 1
            gravitywalls(i).AdjustMesh(meshNodes, meshtriangles)
        Next
        For i = 0 To heelblocks.Count - 1
            heelblocks(i).AdjustMesh(meshNodes, meshtriangles)
        Next

        Return mymeshGMSH
    End Function
    Public Sub GMSHgenerateMesh(ByRef meshDir As String)
        Dim startGMSh As New System.Diagnostics.ProcessStartInfo
        ' A gmsh.exe placed in meshDir is preferred. Otherwise the bare name gmsh is left to the
        ' system to locate.
        startGMSh.FileName = If(IO.File.Exists(meshDir & "\gmsh.exe"), meshDir & "\gmsh.exe", "gmsh")
        ' The -2 option requests a two-dimensional mesh. The file names are relative, so they
        ' resolve against WorkingDirectory.
        startGMSh.Arguments = "MeshInput.geo -2 -o MeshOutput.msh -2"
        startGMSh.WorkingDirectory = meshDir
        startGMSh.WindowStyle = ProcessWindowStyle.Normal
        Dim pROC As Process = Process.Start(startGMSh)
        ' The call blocks until gmsh finishes, so the output file is complete before ReadMesh
        ' runs.
        pROC.WaitForExit()
        Dim exitCode As Integer = pROC.ExitCode
        pROC.Dispose()
        Select Case exitCode
            Case 0

            Case Else
                ' Any nonzero exit code aborts the analysis with an exception instead of letting a
                ' missing or partial mesh be read.
                Throw New Exception("FEM analysis: mesh generation failed (gmsh exit code " & exitCode & ").")
        End Select


    End Sub
    ''' <summary>
    ''' Builds the upper envelope of all stage surfaces. Points are taken at every distinct x used
    ''' by any surface, sorted ascending.
    ''' </summary>
    Function CalculateTopSurface() As FEsurfaces
        Dim xSurrounding As New List(Of Double)
        For i = 0 To StageSurfaces.Count - 1
            For j = 0 To StageSurfaces(i).x.Count - 1
                Dim vall As Double = StageSurfaces(i).x(j)
                Dim newxvalue = True
                ' Exact equality is used here, so x values that differ only by rounding stay as
                ' separate points.
                For k = 0 To xSurrounding.Count - 1
                    If vall = xSurrounding(k) Then newxvalue = False : Exit For
                Next
                If newxvalue Then
                    xSurrounding.Add(vall)
                End If
            Next
        Next
        xSurrounding.Sort()
        Dim yleft As Double, yright As Double
        Dim result As New FEsurfaces()
        For k = 0 To xSurrounding.Count - 1
            Dim xval = xSurrounding(k)
            ' The value -10000 acts as a floor: if no surface lies higher at this x, it becomes
            ' the result.
            yleft = -10000
            yright = -10000
            For i = 0 To StageSurfaces.Count - 1
                ' Side index 0 gives the left elevation and 1 the right one. Each side takes the
                ' highest value over all stages.
                yleft = Math.Max(yleft, StageSurfaces(i).getY(xSurrounding(k), 0))
                yright = Math.Max(yright, StageSurfaces(i).getY(xSurrounding(k), 1))
            Next
            result.addPoint(xval, yleft, yright)
        Next
        Return result
    End Function
    Function getgravitywallsurfaces()
        Dim xSurrounding As New List(Of FEsurfaces)
        For i = 0 To gravitywalls.Count - 1
            Dim newGravityWallSurface As New FEsurfaces
            For j = 0 To gravitywalls(i).x.Count - 2
                If gravitywalls(i).x(j + 1) > gravitywalls(i).x(j) Then Continue For
                If gravitywalls(i).x(j + 1) > gravitywalls(i).x(j) Then Continue For
            Next
        Next
        Return xSurrounding
    End Function
    Function getTopSurface()

        Dim i As Integer, j As Integer
        ' The top is the highest left or right surface point or gravity wall vertex. The loop
        ' expects each surface's yR to have at least as many entries as its yL.
        Dim ymax As Double = -10000000.0#
        For i = 0 To StageSurfaces.Count - 1
            For j = 0 To StageSurfaces(i).yL.Count - 1
                ymax = Math.Max(StageSurfaces(i).yL(j), ymax)
                ymax = Math.Max(StageSurfaces(i).yR(j), ymax)
            Next
        Next
        For i = 0 To gravitywalls.Count - 1
            For j = 0 To gravitywalls(i).y.Count - 1
                ymax = Math.Max(gravitywalls(i).y(j), ymax)
            Next
        Next
        ' A margin of 10% of the model height is added above that top. For example, ymax=5 and
        ' bottom=-45 give 5 + 0.1·50 = 10.
        ymax = ymax + 0.1 * Math.Abs(bottom - ymax)
        Return ymax
    End Function


End Class
