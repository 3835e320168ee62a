' Reads the finite element results of each construction stage into the design section's result
' structures. Wall pressures and slab-base stresses are sampled from result triangles returned by
' CreatePostProcessTriangles: the first active triangle that contains a sample point supplies the
' interpolated values. Surface settlements are sampled the same way along each stage surface.
' Displacements and structural stresses are read from per-stage OUTdisp and OUTstress text files
' through one shared StreamReader, which each element type's import call advances in turn, so the
' order of those calls decides which lines each element reads. A final routine flattens triangle
' vertex values into a string table.
Imports DeepEx
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.MapProviders
Imports DeepEx.MOD_NodeLoad
Imports DeepEx.MOD_PhaseLinkSoilLoad
Imports Templates.MOD_WallTemplate
Imports System.IO

Partial Friend Class systematicInteractor


    'fem wall
#Region "model elements"



#End Region
    ''' <summary>
    ''' Stages run from 0 up to and including the value of GetNumberOfStages. For each wall, soil
    ''' stress is sampled just left and right of xwF at every wall node elevation and stored as
    ''' negated earth and water pressures. The rigid-interface setting and the surface elevation
    ''' then adjust those values. Slab supports flagged FEsimulateAsbase get vertical stress sampled
    ''' below the slab.
    ''' </summary>
    Public Sub ImportSuperStructureStressFromMesh(ByVal url As String, ByRef DSindex As Integer, ByVal triangleNodeNum As Integer, ByRef DS As DesignSection)

        For stg As Integer = 0 To DS.GetNumberOfStages()

            ' Stages without FEM results are skipped entirely, so their result slots keep whatever
            ' values they held before this call.
            If DS.Stages(stg).FEM_IsCalculated Then

                ' Plug flags are indexed by position in walls, not by WallIndex. A right-side plug
                ' marks the right face of the first wall and, when there are two or more walls,
                ' the left face of the second wall. A left plug marks only the left face of the
                ' first wall.
                Dim LeftWaterPlugs(0 To walls.Count() - 1) As Boolean
                Dim RightWaterPlugs(0 To walls.Count() - 1) As Boolean

                If DS.Stages(stg).WaterIsPluggedRight Then
                    RightWaterPlugs(0) = True
                    If walls.Count > 1 Then
                        LeftWaterPlugs(1) = True
                    End If
                End If
                If DS.Stages(stg).WaterIsPluggedLeft Then
                    LeftWaterPlugs(0) = True

                End If

                For w As Integer = 0 To walls.Count() - 1


                    Dim wallLoad As Double

                    ' iw maps the wall's position in walls to its entry in DS.Staging. Every
                    ' result write below uses iw, while the plug arrays use w.
                    Dim iw As Integer = walls(w).WallIndex

                    ' The value from W() is used only as a horizontal offset: samples are taken at
                    ' xwF minus and plus a quarter of it. For example, 0.8 puts the samples at xwF
                    ' - 0.2 and xwF + 0.2.
                    wallLoad = DS.Staging(iw).MyWall.W()

                    ' yl holds node elevations in reverse node order, so yl(j) belongs to
                    ' wallNodes(Count - 1 - j). The write loop below reads xint and yint with the
                    ' same reversed index, which keeps j aligned.
                    Dim yl As New List(Of Double)

                    For j As Integer = 0 To walls(w).wallNodes.Count - 1
                        yl.Add(walls(w).wallNodes(walls(w).wallNodes.Count - 1 - j).y)
                    Next


                    Dim postProcessTriangles As New List(Of ResultTriangle)
                    ' The triangle list is rebuilt for every wall of the stage, not once per
                    ' stage.
                    postProcessTriangles = CreatePostProcessTriangles(url, DSindex, stg, DS)


                    ' Arrays start at zero. A sample point that no active triangle contains keeps
                    ' 0 in all three outputs. Water outputs are also left at 0 when the containing
                    ' triangle is not activeWater.
                    Dim wtoutput1(0 To yl.Count - 1) As Double
                    Dim wtoutput2(0 To yl.Count - 1) As Double
                    Dim wtoutput3(0 To yl.Count - 1) As Double

                    Dim wtoutput4(0 To yl.Count - 1) As Double
                    Dim wtoutput5(0 To yl.Count - 1) As Double
                    Dim wtoutput6(0 To yl.Count - 1) As Double

                    Dim leftEff, leftTot, leftWater As Double
                    Dim rightEff, rightTot, rightWater As Double


                    For j As Integer = 0 To yl.Count - 1

                        For k As Integer = 0 To postProcessTriangles.Count() - 1
                            If postProcessTriangles(k).active Then


                                ' Only the first active triangle containing the point is used.
                                ' Exit For ends the search, so a point on a shared edge takes the
                                ' values of the lower-indexed triangle.
                                If postProcessTriangles(k).PointInTriangle(walls(w).xwF - wallLoad / 4, yl(j)) Then
                                    postProcessTriangles(k).GetValuesAtPoint(walls(w).xwF - wallLoad / 4, yl(j), leftEff, leftTot, leftWater)
                                    wtoutput1(j) = leftEff
                                    wtoutput2(j) = leftTot
                                    If postProcessTriangles(k).activeWater Then
                                        wtoutput3(j) = leftWater
                                    End If
                                    Exit For
                                End If
                            End If
                        Next

                    Next

                    For j As Integer = 0 To yl.Count - 1

                        For k As Integer = 0 To postProcessTriangles.Count() - 1
                            If postProcessTriangles(k).active Then
                                ' Only the containment test uses the elevation rounded to six
                                ' decimals. GetValuesAtPoint below interpolates at the unrounded
                                ' yl(j).
                                If postProcessTriangles(k).PointInTriangle(walls(w).xwF + wallLoad / 4, Math.Round(yl(j), 6)) Then


                                    postProcessTriangles(k).GetValuesAtPoint(walls(w).xwF + wallLoad / 4, yl(j), rightEff, rightTot, rightWater)
                                    wtoutput4(j) = rightEff
                                    wtoutput5(j) = rightTot
                                    If postProcessTriangles(k).activeWater Then
                                        wtoutput6(j) = rightWater
                                    End If
                                    Exit For
                                End If
                            End If
                        Next

                    Next

                    For j As Integer = 0 To walls(w).wallNodes.Count() - 1


                        DS.Staging(iw).Wres.SpLI(j).R(stg) = -wtoutput1(j)
                        DS.Staging(iw).Wres.SpLJ(j).R(stg) = -wtoutput1(j)
                        DS.Staging(iw).Wres.SvL(j, stg) = -wtoutput2(j)


                        DS.Staging(iw).Wres.SpRI(j).R(stg) = -wtoutput4(j)
                        DS.Staging(iw).Wres.SpRJ(j).R(stg) = -wtoutput4(j)

                        DS.Staging(iw).Wres.SvR(j, stg) = -wtoutput5(j)
                        Dim xint As Double = walls(w).wallNodes(walls(w).wallNodes.Count() - 1 - j).x
                        Dim yint As Double = walls(w).wallNodes(walls(w).wallNodes.Count() - 1 - j).y
                        ' Left side (side argument 0). When the water-table point at xint tests
                        ' above the stage surface and the node is above or on it, pressure is
                        ' hydrostatic from the water table rather than taken from the mesh.
                        ' Otherwise total vertical stress is minus the mesh total plus water, and
                        ' water pressure is minus the mesh water value.
                        If StageSurfaces(stg).isabove(xint, StageWaterTable(stg).getY(xint, 0), 0) Then
                            If StageSurfaces(stg).isaboveOrOnSurface(xint, yint, 0) Then 'top point in soil
                                Dim waterHead As Double
                                waterHead = yint - StageWaterTable(stg).getY(xint, 0)
                                ' waterHead is negative when the node is below the water table. A
                                ' plugged left face, or a node above the table, leaves SvTL and
                                ' WpresL for this node and stage unwritten.
                                If waterHead < 0 And Not (LeftWaterPlugs(w)) Then
                                    ' Example: node at y = -3 with the water table at y = -1 gives
                                    ' head -2, so the stored value is 2 times g times ConvG, a
                                    ' positive pressure. SvTL and WpresL get the same value here.
                                    DS.Staging(iw).Wres.SvTL(j, stg) = -waterHead * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG


                                    DS.Staging(iw).Wres.WpresL(j, stg) = -waterHead * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG


                                End If
                            Else
                                DS.Staging(iw).Wres.SvTL(j, stg) = -wtoutput2(j) - wtoutput3(j)
                                DS.Staging(iw).Wres.WpresL(j, stg) = -wtoutput3(j)
                            End If
                        Else
                            DS.Staging(iw).Wres.SvTL(j, stg) = -wtoutput2(j) - wtoutput3(j)
                            DS.Staging(iw).Wres.WpresL(j, stg) = -wtoutput3(j)
                        End If

                        ' Right side (side argument 1). The logic mirrors the left side but uses
                        ' the right-side outputs and RightWaterPlugs.
                        If StageSurfaces(stg).isabove(xint, StageWaterTable(stg).getY(xint, 1), 1) Then
                            If StageSurfaces(stg).isaboveOrOnSurface(xint, yint, 1) Then 'top point in soil
                                Dim waterHead As Double
                                waterHead = yint - StageWaterTable(stg).getY(xint, 1)
                                If waterHead < 0 And Not (RightWaterPlugs(w)) Then
                                    DS.Staging(iw).Wres.SvTR(j, stg) = -waterHead * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                                    DS.Staging(iw).Wres.WpresR(j, stg) = -waterHead * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                                End If
                            Else
                                DS.Staging(iw).Wres.SvTR(j, stg) = -wtoutput5(j) - wtoutput6(j)
                                DS.Staging(iw).Wres.WpresR(j, stg) = -wtoutput6(j)
                            End If
                        Else
                            DS.Staging(iw).Wres.SvTR(j, stg) = -wtoutput5(j) - wtoutput6(j)
                            DS.Staging(iw).Wres.WpresR(j, stg) = -wtoutput6(j)
                        End If

                    Next

                    ' Without a rigid interface, horizontal effective pressures on both faces are
                    ' clipped to zero or more, so no tension is kept. A rigid interface keeps
                    ' negative values.
                    If Not walls(w).RigidInterface Then

                        For j As Integer = 0 To walls(w).wallNodes.Count() - 1
                            DS.Staging(iw).Wres.SpLI(j).R(stg) = Math.Max(0, DS.Staging(iw).Wres.SpLI(j).R(stg))
                            DS.Staging(iw).Wres.SpLJ(j).R(stg) = Math.Max(0, DS.Staging(iw).Wres.SpLJ(j).R(stg))
                            DS.Staging(iw).Wres.SpRI(j).R(stg) = Math.Max(0, DS.Staging(iw).Wres.SpRI(j).R(stg))
                            DS.Staging(iw).Wres.SpRJ(j).R(stg) = Math.Max(0, DS.Staging(iw).Wres.SpRJ(j).R(stg))

                        Next


                    End If

                    'end wres buildup
                    'endwall results buildup

                    'find nodes with highest and lower EL left and right and consequently set Wsp =0
                    Dim ElLeft, ElRight As Double
                    Dim MaxL, maxR As Integer

                    ' Each face's surface elevation is used to find the wall node at the ground
                    ' line.
                    ElLeft = DS.Staging(iw).S(stg).GetSurfaceELleft()
                    ElRight = DS.Staging(iw).S(stg).GetSurfaceELright()


                    MaxL = MOD_Walls.Find_iAtEL(DS.Staging(iw).Wres.EL, ElLeft)


                    If Not MaxL < 0 Then
                        DS.Staging(iw).Wres.SpLI(MaxL).R(stg) = 0
                        DS.Staging(iw).Wres.SvL(MaxL, stg) = 0

                        DS.Staging(iw).Wres.SpLI(MaxL).IsActive(stg) = False

                    End If
                    ' Unlike the left side, this call is given the whole Wres object rather than
                    ' Wres.EL.
                    maxR = MOD_Walls.Find_iAtEL(DS.Staging(iw).Wres, ElRight)

                    If Not maxR < 0 Then
                        DS.Staging(iw).Wres.SpRI(maxR).R(stg) = 0
                        DS.Staging(iw).Wres.SvR(maxR, stg) = 0
                        DS.Staging(iw).Wres.SpRI(maxR).IsActive(stg) = False

                    End If

                Next

                ' Only slab supports flagged FEsimulateAsbase are sampled. Triangles are rebuilt
                ' for each such support.
                For j As Integer = 0 To DS.Supports.Count - 1

                    If DS.Supports(j).Type = MOD_Supports.SupportType.Slab Then
                        If DS.Supports(j).FEsimulateAsbase Then
                            Dim postProcessTriangles As New List(Of ResultTriangle)

                            postProcessTriangles = CreatePostProcessTriangles(url, DSindex, stg, DS)

                            For i As Integer = 0 To DS.Supports(j).FEMres(stg).z.GetUpperBound(0)

                                Dim coordX As Double = DS.Supports(j).FEMres(stg).x(i)
                                ' The sample point lies below the support's z by 1.05 times half
                                ' the slab thickness, scaled by ConvDX. For example, H = 0.6 with
                                ' ConvDX = 1 samples 0.315 below z.
                                Dim coordY As Double = DS.Supports(j).FEMres(stg).z(i) - 1.05 * Project3D.Slabs(DS.Supports(j).Index).H / 2 * DS.ProjectInfo.ConvDX
                                Dim wtoutput1 As Double
                                Dim wtoutput2 As Double
                                Dim wtoutput3 As Double

                                For k As Integer = 0 To postProcessTriangles.Count - 1
                                    If postProcessTriangles(k).active Then
                                        If postProcessTriangles(k).PointInTriangle(coordX, coordY) Then
                                            postProcessTriangles(k).GetValuesAtPoint(coordX, coordY, wtoutput1, wtoutput2, wtoutput3)
                                            ' Min with 0 keeps only non-positive total stress, and
                                            ' Ryb and Ryt get the same value. Points found in no
                                            ' active triangle keep their earlier Ryb and Ryt.
                                            DS.Supports(j).FEMres(stg).Ryb(i) = Math.Min(wtoutput2, 0)
                                            DS.Supports(j).FEMres(stg).Ryt(i) = Math.Min(wtoutput2, 0)
                                            Exit For

                                        End If

                                    End If
                                Next
                            Next

                            ' Both bounds start at a large sentinel and end as the first index
                            ' farther than 7% and 93% of the end-to-end distance from the first
                            ' point. Example: 11 evenly spaced points over 10 m give dist 10, so
                            ' boundTop = 1 (first beyond 0.7) and boundbot = 10 (first beyond
                            ' 9.3).
                            Dim boundTop As Double = 10000000.0
                            Dim boundbot As Double = 10000000.0
                            Dim boundTopX As Double = DS.Supports(j).FEMres(stg).x(0)
                            Dim boundTopY As Double = DS.Supports(j).FEMres(stg).z(0)
                            Dim boundBotX As Double = DS.Supports(j).FEMres(stg).x(DS.Supports(j).FEMres(stg).z.GetUpperBound(0))
                            Dim boundBotY As Double = DS.Supports(j).FEMres(stg).z(DS.Supports(j).FEMres(stg).z.GetUpperBound(0))
                            Dim dist As Double = Math.Sqrt((boundBotX - boundTopX) ^ 2 + (boundBotY - boundTopY) ^ 2)

                            For i As Integer = 0 To DS.Supports(j).FEMres(stg).z.GetUpperBound(0)
                                Dim boundX As Double = DS.Supports(j).FEMres(stg).x(i)
                                Dim boundY As Double = DS.Supports(j).FEMres(stg).z(i)

                                If Math.Sqrt((boundX - boundTopX) ^ 2 + (boundY - boundTopY) ^ 2) > dist * 0.07 Then
                                    boundTop = Math.Min(i, boundTop)


                                End If
                                If Math.Sqrt((boundX - boundTopX) ^ 2 + (boundY - boundTopY) ^ 2) > dist * 0.93 Then
                                    boundbot = Math.Min(i, boundbot)
                                End If
                            Next


                            ' Values in the end zones are replaced by the value at the nearest
                            ' bound, which flattens both ends of the slab. In the example above
                            ' only index 0 is overwritten, with the value from index 1.
                            For i As Integer = 0 To DS.Supports(j).FEMres(stg).z.GetUpperBound(0)

                                If i < boundTop Then
                                    DS.Supports(j).FEMres(stg).Ryb(i) = DS.Supports(j).FEMres(stg).Ryb(boundTop)
                                    DS.Supports(j).FEMres(stg).Ryt(i) = DS.Supports(j).FEMres(stg).Ryt(boundTop)


                                ElseIf i > boundbot Then
                                    DS.Supports(j).FEMres(stg).Ryb(i) = DS.Supports(j).FEMres(stg).Ryb(boundbot)
                                    DS.Supports(j).FEMres(stg).Ryt(i) = DS.Supports(j).FEMres(stg).Ryt(boundbot)
                                End If

                            Next
                        End If
                    End If
                Next

            End If
        Next stg
    End Sub

    ''' <summary>
    ''' Runs for every stage without checking FEM_IsCalculated. Each surface segment is divided into
    ''' 9 points (fractions 0/8 to 8/8), so a segment's last point repeats the next segment's first.
    ''' Each point stores the settlement (sixth output) as Y and the fifth output as DXPT.
    ''' </summary>
    Public Sub ImportSurfaceDisps(ByVal url As String, ByRef DSindex As Integer, ByVal triangleNodeNum As Integer, ByRef DS As DesignSection)
        Dim numofstages As Integer 'number of stages
        numofstages = DS.GetNumberOfStages

        Dim postProcessTriangles As List(Of ResultTriangle)
        Dim wtoutput1, wtoutput2, wtoutput3, wtoutput4, wtoutput5, wtoutput6 As Double

        For stg As Integer = 0 To numofstages


            postProcessTriangles = New List(Of ResultTriangle)

            postProcessTriangles = CreatePostProcessTriangles(url, DSindex, stg, DS)

            Dim surfaceX As New List(Of Double)
            Dim surfaceZ As New List(Of Double)
            ' Elevation runs from the start vertex's yR to the end vertex's yL, following the
            ' right and left elevations at each vertex. Example: a segment from x = 0 to x = 8
            ' yields x = 0, 1, ..., 8.
            For i As Integer = 0 To StageSurfaces(stg).x.Count() - 2
                For k As Integer = 0 To 8

                    surfaceX.Add(StageSurfaces(stg).x(i) + k / 8 * (StageSurfaces(stg).x(i + 1) - StageSurfaces(stg).x(i)))
                    surfaceZ.Add(StageSurfaces(stg).yR(i) + k / 8 * (StageSurfaces(stg).yL(i + 1) - StageSurfaces(stg).yR(i)))

                    ' Placeholders are appended in step with surfaceX, so index k below addresses
                    ' the entry created for point k. A point found in no active triangle keeps an
                    ' empty NODE and 0.
                    DS.FemSurfaceSettlementResults(stg).P.Add(New NODE)
                    DS.FemSurfaceSettlementResults(stg).ELw.Add(0)
                    DS.FemSurfaceSettlementResults(stg).DXPT.Add(0)

                Next

            Next


            For k As Integer = 0 To surfaceX.Count() - 1
                'search the actual surface point inside of any resulting triangle
                For l As Integer = 0 To postProcessTriangles.Count() - 1
                    If postProcessTriangles(l).active Then
                        If postProcessTriangles(l).PointInTriangle(surfaceX(k), surfaceZ(k)) Then
                            'then add value on the surface point results
                            postProcessTriangles(l).GetValuesAtPoint(surfaceX(k), surfaceZ(k), wtoutput1, wtoutput2, wtoutput3, wtoutput4, wtoutput5, wtoutput6)

                            Dim newp As New NODE
                            newp.X = surfaceX(k)
                            newp.Z = surfaceZ(k)
                            newp.Y = wtoutput6
                            ' The settlement point stores surface coordinates in X and Z, and the
                            ' sampled value goes into Y.
                            DS.FemSurfaceSettlementResults(stg).P(k) = newp
                            DS.FemSurfaceSettlementResults(stg).DXPT(k) = wtoutput5
                            Exit For
                        End If
                    End If

                Next
            Next

        Next stg


    End Sub

    ''' <summary>
    ''' Insertion sort by y in descending order, highest first, moving F, G and H in step with y.
    ''' Elements shift only while y(j) &lt; temp, so equal heights keep their original order.
    ''' Example: y = [1, 3, 2] becomes [3, 2, 1]. F, G and H must have at least as many items as y.
    ''' Lists of zero or one items are left unchanged.
    ''' </summary>
    Public Sub SortByHeightData(ByRef y As List(Of Double), ByRef F As List(Of Double), ByRef G As List(Of Double), ByRef H As List(Of Double))
        Dim i, j As Integer
        Dim temp, temp1, temp2, temp3 As Double

        For i = 1 To y.Count - 1
            temp = y(i)
            temp1 = F(i)
            temp2 = G(i)
            temp3 = H(i)
            j = i - 1

            While j >= 0
                ' Comparing the negated values turns the usual ascending test into a descending
                ' one.
                If -y(j) <= -temp Then
                    Exit While
                End If
                F(j + 1) = F(j)
                G(j + 1) = G(j)
                H(j + 1) = H(j)
                y(j + 1) = y(j)
                j = j - 1
            End While

            y(j + 1) = temp
            F(j + 1) = temp1
            H(j + 1) = temp3
            G(j + 1) = temp2
        Next

    End Sub


    ''' <summary>
    ''' For each calculated stage, opens OUTdisp(stage + 1).txt, so stage 0 reads OUTdisp1.txt. It
    ''' skips one line per soil node and then lets each structural element read its own lines. The
    ''' call order must match the file layout: walls, gravity walls, tunnels, heel blocks, supports
    ''' and support elements.
    ''' </summary>
    Public Sub ImportSuperStructureDisplacements(ByVal url As String, ByRef DSindex As Integer, ByRef DS As DesignSection)

        Dim urlOUTdisp As String
        Dim numofstages As Integer 'number of stages
        numofstages = DS.GetNumberOfStages
        For i As Integer = 0 To numofstages
            If DS.Stages(i).FEM_IsCalculated Then

                urlOUTdisp = url & "/OUTdisp" & (i + 1) & ".txt"
                ' The reader is created before Try, so a file that cannot be opened throws before
                ' the Finally block is entered.
                Dim readOUTdisp As New StreamReader(urlOUTdisp)
                Try
                Dim numberOfNodes As Integer = SoilNodeNum

                For k As Integer = 1 To numberOfNodes
                    readOUTdisp.ReadLine()
                Next

                For j As Integer = 0 To walls.Count() - 1
                    walls(j).importDisp(i, DS.Staging(walls(j).WallIndex).Wres.dx, DS.Staging(walls(j).WallIndex).Wres.EL, readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)
                Next

                For j As Integer = 0 To gravitywalls.Count - 1
                    gravitywalls(j).importDisp(i, DS.Staging(gravitywalls(j).wallindex).Wres.dx, DS.Staging(gravitywalls(j).wallindex).Wres.EL, readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)
                Next

                For j As Integer = 0 To tunnels.Count - 1
                    tunnels(j).importDisp(i, DS.TunnelInstances(j).TunnelResults, readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)
                Next

                For j As Integer = 0 To heelblocks.Count - 1
                    ' Heel blocks read into local arrays that are discarded after the call. The
                    ' call still advances the reader past their lines, which keeps later elements
                    ' aligned.
                    Dim arr(0, DS.Nstages) As Double
                    Dim elarr(0) As Double
                    heelblocks(j).importDisp(i, arr, elarr, readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)

                Next

                For j As Integer = 0 To Supports.Count - 1
                    Supports(j).importDisp(i, DS.Supports(j), readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)
                Next

                For j As Integer = 0 To SupportElements.Count - 1
                    SupportElements(j).importDisp(i, DS.SupportElements(j), readOUTdisp, DS.ProjectInfo.ConvLD, DS.Staging(0).S(i).FE_resetdisps)
                Next

                For j As Integer = 0 To SoilNails.Count - 1

                Next


                Finally
                ' Closing in Finally releases the file even when an import call throws.
                readOUTdisp.Close()
                End Try

            End If

        Next


    End Sub


    ''' <summary>
    ''' For each calculated stage, reads OUTstress(stage + 1).txt. It skips one line per soil
    ''' element and then passes the reader through walls, gravity walls, tunnels, heel blocks,
    ''' supports, support elements and soil nails in that order. Each call consumes its own lines.
    ''' </summary>
    Public Sub ImportSuperStructureStress(ByVal url As String, ByRef DSindex As Integer, ByRef DS As DesignSection)
        Dim outstressUrl As String
        Dim outstressRead As StreamReader
        Dim numofstages As Integer 'number of stages
        numofstages = DS.GetNumberOfStages

        Dim wtemp As WallResults
        For i As Integer = 0 To numofstages
            If DS.Stages(i).FEM_IsCalculated Then

                outstressUrl = url & "/OUTstress" & (i + 1) & ".txt"
                outstressRead = New StreamReader(outstressUrl)
                Try
                Dim numberOfTriangleNodes As Integer = SoilElements.Count

                For k As Integer = 1 To numberOfTriangleNodes
                    outstressRead.ReadLine()
                Next

                For j As Integer = 0 To walls.Count() - 1 '' Put DS styructure results into wres
                    ' Walls and gravity walls receive their position in the list as the first
                    ' argument, whereas tunnels, supports and soil nails receive the stage index.
                    walls(j).importStress(j, DS, i, DS.Staging(walls(j).WallIndex).Wres, outstressRead)
                Next

                For j As Integer = 0 To gravitywalls.Count() - 1
                    gravitywalls(j).importStress(j, DS, i, DS.Staging(gravitywalls(j).wallindex).Wres, outstressRead)
                Next

                For j As Integer = 0 To tunnels.Count - 1
                    tunnels(j).importStress(i, DS.TunnelInstances(j).TunnelResults, outstressRead)
                Next

                For j As Integer = 0 To heelblocks.Count - 1
                    ' Heel blocks are given the local wtemp instead of an entry from DS.Staging.
                    heelblocks(j).importStress(j, DS, i, wtemp, outstressRead)
                Next

                For j As Integer = 0 To Supports.Count - 1
                    Supports(j).import(i, DS.Supports(j), outstressRead)
                Next

                For j As Integer = 0 To SupportElements.Count - 1
                    SupportElements(j).import(i, DS.SupportElements(j), outstressRead)
                Next

                For j As Integer = 0 To SoilNails.Count - 1
                    SoilNails(j).import(i, DS.SoilNails(j), outstressRead)
                Next

                Finally
                outstressRead.Close()
                End Try
            End If


        Next

    End Sub


    ''' <summary>
    ''' Fills S with one row per triangle vertex, three rows per triangle, in the first dimension's
    ''' 12 fields. The fields are index, element id, node id, X, Z, effective stresses, total
    ''' vertical stress, head, pressure and excess pore pressure. S is passed ByRef because ReDim
    ''' replaces the array.
    ''' </summary>
    Public Sub PostProcessStressContourresults(ByRef S(,) As String, ByRef url As String, ByRef dsindex As Integer, ByRef stg As Integer, ByRef DS As DesignSection, ByVal OptIncludeHeaders As Boolean)
        Dim postProcessTriangles As List(Of ResultTriangle)
        postProcessTriangles = CreatePostProcessTriangles(url, dsindex, stg, DS)
        Dim b As Integer
        ' step1 is the last triangle index, so rows run to 3 * step1 + 2 and one more with a
        ' header row. Example: 2 triangles with headers give S(11, 6): row 0 headers, rows 1-3 the
        ' first triangle and rows 4-6 the second.
        Dim step1 As Integer = postProcessTriangles.Count - 1 ' the array rows
        If OptIncludeHeaders Then
            ReDim S(11, 3 * step1 + 3) ' the allocation of array (including headers row)
            S(0, 0) = "" : S(1, 0) = "element id" : S(2, 0) = "node id" : S(3, 0) = "X (" & DS.ProjectInfo.UnitL & ")" : S(4, 0) = "Z (" & DS.ProjectInfo.UnitL & ")" : S(5, 0) = "sxx,eff (" & DS.ProjectInfo.UnitS & ")"
            S(6, 0) = "szz,eff (" & DS.ProjectInfo.UnitS & ")" : S(7, 0) = "sxz (" & DS.ProjectInfo.UnitS & ")" : S(8, 0) = "szz,tot (" & DS.ProjectInfo.UnitS & ")" : S(9, 0) = "Head (" & DS.ProjectInfo.UnitL & ")"
            S(10, 0) = "Steady State Pressure (" & DS.ProjectInfo.UnitS & ")" : S(11, 0) = "Excess Pore Pressure (" & DS.ProjectInfo.UnitS & ")"
            ' b shifts data rows down by one to leave row 0 for the headers. Without headers b
            ' stays 0.
            b = 1
        Else
            ReDim S(11, 3 * step1 + 2)
        End If

        For i As Integer = 0 To step1
            For j As Integer = 0 To 2 ' node 1, 2 or 3
                ' Column 0 holds the zero-based triangle index and column 1 the one-based element
                ' id. Both are written for active and deactivated triangles.
                S(0, 3 * i + j + b) = CStr(i) : S(1, 3 * i + j + b) = CStr(i + 1)
                If postProcessTriangles(i).active Then
                    If j = 0 Then
                        ' Vertex geometry comes from casting the node to a TriangleNet point. Its
                        ' Y value is written into the Z column.
                        S(2, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).Nodei, TriangleNet.Geometry.Point).ID)
                        S(3, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).Nodei, TriangleNet.Geometry.Point).X)
                        S(4, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).Nodei, TriangleNet.Geometry.Point).Y)
                    ElseIf j = 1 Then
                        S(2, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodej, TriangleNet.Geometry.Point).ID)
                        S(3, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodej, TriangleNet.Geometry.Point).X)
                        S(4, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodej, TriangleNet.Geometry.Point).Y)
                    ElseIf j = 2 Then
                        S(2, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodek, TriangleNet.Geometry.Point).ID)
                        S(3, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodek, TriangleNet.Geometry.Point).X)
                        S(4, 3 * i + j + b) = CStr(CType(postProcessTriangles(i).nodek, TriangleNet.Geometry.Point).Y)
                    End If

                    ' Per-vertex values are indexed by j, the same vertex order used for the node
                    ' columns, and rounded to three decimals.
                    S(5, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Sxx(j), 3)) ' xx stress
                    S(6, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Szz(j), 3)) ' zz stress
                    S(7, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Sxz(j), 3)) ' xz stress

                    S(8, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Szztot(j), 3)) ' zz total stress

                    S(9, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Head(j), 3))
                    S(10, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Pressure(j), 3))
                    S(11, 3 * i + j + b) = CStr(Math.Round(postProcessTriangles(i).Pexces(j), 3))

                Else

                    ' Deactivated triangles get the text "deactivated Elem." in every field from
                    ' node id to excess pore pressure.
                    For k As Integer = 2 To 11
                        S(k, 3 * i + j + b) = "deactivated Elem."
                    Next k

                End If

            Next j
        Next i
    End Sub
End Class
