' Converts the design section's support definitions and heel blocks into finite-element objects
' held by systematicInteractor. addSupports walks DS.Supports once. For each support it resolves
' the start and end x from the walls in DS.Staging that the support attaches to, and picks an FE
' element class by support type. It appends that element to Supports, refines its mesh against
' walls and gravitywalls, and for most types checks it against a top soil surface computed once up
' front. addheelblocks builds a closed polygonal gravity-wall element for each DS.HeelBlocks
' entry, then refines the mesh of every heelblocks entry. Both methods only append to the existing
' lists and never clear them.
Imports GMap.NET
Imports GmapProviders.GoogleMap
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.WindowsForms.ToolTips
Imports ZedGraph
Imports dx2dSectionTriangulator
Imports TriangleNet.Geometry
Imports VALRANO.MOD_3D_Project
Imports System.Math
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Lsection
Imports DotSpatial.Projections
Imports TopoMarkMapProjections

Partial Class systematicInteractor


#Region "ADD"
    ''' <summary>
    ''' Reads material tables from the Project3D member and slabs and wale data from P3. It passes
    ''' walls, gravitywalls and TolGeo into every element it builds, so these must already be
    ''' populated when it is called.
    ''' </summary>
    Sub addSupports(ByRef P3 As Project3D_Deep) 'INTERACT FROM EXTERNAL

        ' When DS.Supports is Nothing, nothing is added.
        If Not IsNothing(DS.Supports) Then
            ' Computed once and shared by every support's CheckForNodesAboveSoil call in the loop
            ' below.
            Dim topsurface As FEsurfaces = CalculateTopSurface()
            For Each Sup As MOD_Supports.Support In DS.Supports

                ' These locals have no initializer inside the loop, so VB keeps their values from
                ' the previous iteration. Each branch below reads X1 only when WallIndex > -1, and
                ' X2 only when WallIndexEnd > -1 or after the heel-block path assigns it.
                Dim X1, X2, EA, Z2, groutD, groutEA, EI As Double
                ' A WallIndex of -1 means the start is not on a wall, and branches then use Sup.X
                ' instead of X1.
                If Sup.WallIndex > -1 Then

                    ' RT contiguous or single-anchored pile walls start at the support's own X.
                    ' Any other wall starts at its centre line X + W/2, so X = 2 and W = 0.6 give
                    ' X1 = 2.3.
                    If DS.Staging(Sup.WallIndex).MyWall.UseRT_Wall And (DS.Staging(Sup.WallIndex).RT_Wal.GeneralType = ZwType.ContiguousPileWall Or DS.Staging(Sup.WallIndex).RT_Wal.GeneralType = ZwType.SingleAnchoredPileWall) Then
                        X1 = Sup.X ' Do not apply Stage Deltas Here.
                    Else
                        X1 = DS.Staging(Sup.WallIndex).MyWall.X + DS.Staging(Sup.WallIndex).MyWall.W / 2
                    End If
                End If


                If Sup.WallIndexEnd > -1 Then

                    ' On an RT pile wall the end takes the wall's X itself, not the support's X.
                    ' Other walls use the centre line, as for the start.
                    If DS.Staging(Sup.WallIndexEnd).MyWall.UseRT_Wall And (DS.Staging(Sup.WallIndexEnd).RT_Wal.GeneralType = ZwType.ContiguousPileWall Or DS.Staging(Sup.WallIndexEnd).RT_Wal.GeneralType = ZwType.SingleAnchoredPileWall) Then
                        X2 = DS.Staging(Sup.WallIndexEnd).MyWall.X
                    Else
                        X2 = DS.Staging(Sup.WallIndexEnd).MyWall.X + DS.Staging(Sup.WallIndexEnd).MyWall.W / 2
                    End If
                End If



                If Sup.Type = stiType.tieBack Then

                    If Sup.WallIndex > -1 Then

                        EA = DS.GetTiebackEA(Sup, True, Project3D.Tiebacks, Project3D.RebarSteel)
                        ' This only warns. The element is still built with the zero stiffness.
                        If EA = 0 Then
                            MsgBox("structural properties of support " & Sup.Tag & " are equal to 0.", MsgBoxStyle.Exclamation)
                        End If
                        DS.GetTiebackEAgrout(Sup, groutD, groutEA, True, Project3D.Tiebacks, Project3D.Concrete)

                        ' With both ends on walls, the tie rod is horizontal at Sup.Z between the
                        ' two walls.
                        If Sup.WallIndexEnd > -1 Then
                            Supports.Add(New FETieRod(X1, Sup.Z, X2, Sup.Z, EA, 1, Sup.WallIndex, Sup.WallIndexEnd, Sup.IsPrestressed, Sup.Prestress, Sup.S, TolGeo, False, -1))
                            Supports(Supports.Count - 1).createMeshRefinement(5, walls, gravitywalls)

                            Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                        Else

                            If Sup.IsConnectedToHeelBlock Then ' HEELBLOCK

                                ' Angle is in degrees, and Angle / 360 * 2 * PI converts it to
                                ' radians. With Angle 30, Lfree 10, Z = -2 and X = 5, this gives
                                ' Z2 = -7 and X2 = 5 - 8.66 = -3.66. X2 here is measured from
                                ' Sup.X, not X1.
                                Z2 = Sup.Z - Sup.Lfree * Sin(Sup.Angle / 360 * 2 * PI)
                                X2 = Sup.X - Sup.Lfree * Cos(Sup.Angle / 360 * 2 * PI)

                                Supports.Add(New FETieRod(X1, Sup.Z, X2, Z2, EA, 1, Sup.WallIndex, Sup.WallIndexEnd, Sup.IsPrestressed, Sup.Prestress, Sup.S, TolGeo, Sup.IsConnectedToHeelBlock, Sup.HeelBlockConnectionIndex))
                                Supports(Supports.Count - 1).createMeshRefinement(5, walls, gravitywalls)

                                Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                            Else
                                ' Xa, Z2 is the end of the free length measured from X1, along the
                                ' same downward direction as above.
                                Dim Xa As Double
                                Z2 = Sup.Z - Sup.Lfree * Sin(Sup.Angle / 360 * 2 * PI)
                                Xa = X1 - Sup.Lfree * Cos(Sup.Angle / 360 * 2 * PI)

                                Dim Zb, Xb As Double ' juste para mostrar anchor point
                                ' Xb, Zb lies at Lfree + Lfix along the angle. With Lfree 10, Lfix
                                ' 5 and Angle 30, Zb = Z - 7.5 and Xb = X1 - 12.99.
                                Zb = Sup.Z - (Sup.Lfree + Sup.Lfix) * Sin(Sup.Angle / 360 * 2 * PI)
                                Xb = X1 - (Sup.Lfree + Sup.Lfix) * Cos(Sup.Angle / 360 * 2 * PI)
                                ' If groutD is 0, EA / groutD gives Infinity (NaN if EA is also 0) in
                                ' Double arithmetic rather than throwing.
                                Supports.Add(New FEtieback(X1, Sup.Z, Xa, Z2, Xb, Zb, EA, 1, groutD, groutEA + EA / groutD, Sup.WallIndex, TolGeo, Sup.IsPrestressed, Sup.Prestress, Sup.S))
                                Supports(Supports.Count - 1).createMeshRefinement(5, walls, gravitywalls)

                                Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                            End If
                        End If
                    Else

                        ' A support whose start is not on a wall gets an empty FE_Support, so it
                        ' still occupies an entry and receives its tag below.
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.strut Then

                    ' A strut with moment needs both EA and EI, and a zero in either triggers the
                    ' warning.
                    EA = DS.GetStrutRakerEA(Sup, True, Project3D.Struts, Project3D.Steel)
                    EI = DS.GetStrutRakerEI(Sup, True, Project3D.Struts, Project3D.Steel)

                    If EA = 0 Or EI = 0 Then
                        MsgBox("structural properties of support " & Sup.Tag & " are equal to 0.", MsgBoxStyle.Exclamation)
                    End If


                    ' ReDim yields a zero-filled array with the same upper bound as Sup.wL, which
                    ' is passed as Asup.
                    Dim Asup() As Double
                    ReDim Asup(Sup.wL.GetUpperBound(0))


                    ' There are three geometry cases. With both ends on walls, the strut is
                    ' horizontal at Sup.Z. With only the start on a wall, the end is inclined at
                    ' Lfree along the angle. With only the end on a wall, the start is Sup.X.
                    If Sup.WallIndex > -1 And Sup.WallIndexEnd > -1 Then
                        Supports.Add(New FEstrutMoment(X1, Sup.Z, X2, Sup.Z, 1, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Asup, 0, 0, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)

                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                    ElseIf Sup.WallIndex > -1 And Sup.WallIndexEnd = -1 Then
                        Dim Xa, Za As Double
                        Za = Sup.Z - Sup.Lfree * Sin(Sup.Angle / 360 * 2 * PI)
                        ' Xa is measured from Sup.X while the element starts at X1, so the two
                        ' agree only when X1 itself came from Sup.X.
                        Xa = Sup.X - Sup.Lfree * Cos(Sup.Angle / 360 * 2 * PI)

                        Supports.Add(New FEstrutMoment(X1, Sup.Z, Xa, Za, 1, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Asup, 0, 0, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    ElseIf Sup.WallIndex = -1 And Sup.WallIndexEnd > -1 Then
                        Supports.Add(New FEstrutMoment(Sup.X, Sup.Z, X2, Sup.Z, 1, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Asup, 0, 0, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                    Else
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.strutOnlyAxial Then

                    ' An axial-only strut needs only EA, and EI is not computed here.
                    EA = DS.GetStrutRakerEA(Sup, True, Project3D.Struts, Project3D.Steel)

                    If EA = 0 Then
                        MsgBox("structural properties of support " & Sup.Tag & " are equal to 0.", MsgBoxStyle.Exclamation)
                    End If

                    If Sup.WallIndex > -1 And Sup.WallIndexEnd > -1 Then
                        ' Unlike FEstrutMoment, FEstrut also carries the heel-block connection
                        ' flag and index.
                        Supports.Add(New FEstrut(X1, Sup.Z, X2, Sup.Z, EA, 1, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension, Sup.IsConnectedToHeelBlock, Sup.HeelBlockConnectionIndex))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                    ElseIf Sup.WallIndex > -1 And Sup.WallIndexEnd = -1 Then
                        Dim Xa, Za As Double
                        Za = Sup.Z - Sup.Lfree * Sin(Sup.Angle / 360 * 2 * PI)
                        Xa = Sup.X - Sup.Lfree * Cos(Sup.Angle / 360 * 2 * PI)

                        Supports.Add(New FEstrut(X1, Sup.Z, Xa, Za, EA, 1, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension, Sup.IsConnectedToHeelBlock, Sup.HeelBlockConnectionIndex))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    ElseIf Sup.WallIndex = -1 And Sup.WallIndexEnd > -1 Then
                        Supports.Add(New FEstrut(Sup.X, Sup.Z, X2, Sup.Z, EA, 1, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.IsPrestressed, Sup.Prestress, Sup.S, Sup.AllowTension, Sup.IsConnectedToHeelBlock, Sup.HeelBlockConnectionIndex))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    Else
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.RakerTypeBase Then

                    ' Slab stiffness is taken from the P3.Slabs entry at Sup.Index.
                    EI = MOD_PARATIE.SLAB_SUPPORT_EI(Sup, P3.Slabs(Sup.Index), DS.MyInfo, True)
                    EA = MOD_PARATIE.SLAB_SUPPORT_EA(Sup, P3.Slabs(Sup.Index), DS.MyInfo)
                    ' spaci is slab width over S, so W = 6 and S = 2 give 3. S = 0 gives Infinity
                    ' in Double arithmetic.
                    Dim spaci As Double = P3.Slabs(Sup.Index).W / Sup.S


                    If EA = 0 Or EI = 0 Then
                        MsgBox("structural properties of support " & Sup.Tag & " are equal to 0.", MsgBoxStyle.Exclamation)
                    End If


                    If Sup.WallIndex > -1 And Sup.WallIndexEnd > -1 Then
                        ' FEsimulateAsbase selects FEbaseslab, which additionally takes the slab
                        ' thickness H scaled by ConvDX.
                        If Sup.FEsimulateAsbase Then
                            Supports.Add(New FEbaseslab(X1, Sup.Z, X2, Sup.Z, P3.Slabs(Sup.Index).H * DS.ProjectInfo.ConvDX, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))
                        Else
                            Supports.Add(New FEslab(X1, Sup.Z, X2, Sup.Z, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))

                        End If
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                    ElseIf Sup.WallIndex > -1 And Sup.WallIndexEnd = -1 Then
                        Dim Xa, Za As Double
                        Za = Sup.Z - Sup.Lfree * Sin(Sup.Angle / 360 * 2 * PI)
                        Xa = Sup.X - Sup.Lfree * Cos(Sup.Angle / 360 * 2 * PI)

                        ' For a one-ended slab, the end x comes from Lfree along the angle, while
                        ' the end z stays at Sup.Z.
                        If Sup.FEsimulateAsbase Then
                            Supports.Add(New FEbaseslab(X1, Sup.Z, Xa, Sup.Z, P3.Slabs(Sup.Index).H * DS.ProjectInfo.ConvDX, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))
                        Else
                            Supports.Add(New FEslab(X1, Sup.Z, Xa, Sup.Z, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))

                        End If
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    ElseIf Sup.WallIndex = -1 And Sup.WallIndexEnd > -1 Then
                        If Sup.FEsimulateAsbase Then
                            Supports.Add(New FEbaseslab(Sup.X, Sup.Z, X2, Sup.Z, P3.Slabs(Sup.Index).H * DS.ProjectInfo.ConvDX, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))
                        Else
                            Supports.Add(New FEslab(Sup.X, Sup.Z, X2, Sup.Z, 1.0, EA, EI, Sup.WallIndex, Sup.WallIndexEnd, TolGeo, Sup.wL, spaci, Sup.MomentEffective, Sup.ReleaseSlabVerticalEnds, Sup.ReleaseEndReaction))

                        End If
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)

                    Else
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.ElasticSupport Then
                    If Sup.WallIndex > -1 Then
                        ' Uses a fixed first stiffness of 10000000 with zero for the other two.
                        ' Coordinates are rounded to TolGeo decimal places.
                        Supports.Add(New FEspring(Math.Round(X1, TolGeo), Math.Round(Sup.Z, TolGeo), Sup.WallIndex, 10000000, 0, 0, Sup.Angle))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    Else
                        Supports.Add(New FE_Support())
                    End If
                ElseIf Sup.Type = stiType.springSection Then ' AGGIUNTA

                    If Sup.WallIndex > -1 Then


                        ' kT is scaled by ConvLD and split into components by |cos| and |sin| of
                        ' the angle. Angle 0 puts all of it in the first stiffness. Angle 60 gives
                        ' 0.5k and 0.866k. kROT is passed without scaling.
                        Dim konversion As Double = Sup.kT * DS.ProjectInfo.ConvLD
                        Supports.Add(New FEspring(Math.Round(X1, TolGeo), Math.Round(Sup.Z, TolGeo), Sup.WallIndex, konversion * Math.Abs(Cos(RAD(Sup.Angle))), Sup.kROT, konversion * Math.Abs(Sin(RAD(Sup.Angle))), Sup.Angle))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    Else
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.elasticIncremental Then ' AGGIUNTA PER ELASTIC INCREMENTAL!!!
                    If Sup.WallIndex > -1 Then
                        Dim key As String
                        ' The stiffness comes from the MOD_WaleBeams.WaleSupports entry at
                        ' Sup.Index, computed from the wale sections and hydraulic walers of P3.
                        Dim konversion As Double = MOD_WaleBeams.WaleSupports(Sup.Index).ReturnEquivalentLateralSpringStiffness(DS.ProjectInfo, P3.WaleSections, P3.HydraulicWalers, key, P3)

                        Supports.Add(New FEspring(Math.Round(X1, TolGeo), Math.Round(Sup.Z, TolGeo), Sup.WallIndex, konversion, 0, 0, Sup.Angle))
                        Supports(Supports.Count - 1).createMeshRefinement(0, walls, gravitywalls)
                        Supports(Supports.Count - 1).CheckForNodesAboveSoil(walls, gravitywalls, topsurface)
                    Else
                        Supports.Add(New FE_Support())
                    End If

                ElseIf Sup.Type = stiType.pileRow Then
                    If Sup.WallIndex > -1 Then


                        Dim pileEI(), pileEA(), pileDepth(), pileWc() As Double
                        Dim pileSegments As List(Of Lsection)
                        ' Fills the pile EI, EA, depth and Wc arrays plus the segment list used to
                        ' build the pile element.
                        Sup.MyPile.Pile.getembededpilerow_Properties(pileEI, pileEA, pileDepth, pileWc, pileSegments, Project3D.HelicalAnchors, Project3D.NonHelicalSections, Project3D.GeneralInfo, Project3D)

                        Dim Xa, Za As Double
                        ' The pile runs the full Lfree + Lfix along the angle from X1, Sup.Z.
                        Za = Sup.Z - (Sup.Lfree + Sup.Lfix) * Sin(Sup.Angle / 360 * 2 * PI)
                        Xa = X1 - (Sup.Lfree + Sup.Lfix) * Cos(Sup.Angle / 360 * 2 * PI)

                        Supports.Add(New FEPile(X1, Sup.Z, Xa, Za, Sup.S, TolGeo, pileEI, pileEA, pileDepth, pileWc, pileSegments, Sup.MyPile.PileIsFixed, Sup.WallIndex))
                        ' This branch uses refinement level 6 and runs no CheckForNodesAboveSoil
                        ' call.
                        Supports(Supports.Count - 1).createMeshRefinement(6, walls, gravitywalls)
                    Else
                        Supports.Add(New FE_Support())
                    End If

                End If

                ' Tags whichever entry was appended last, which is the one just added for this
                ' support whenever its type matched a branch above.
                If Supports.Count > 0 Then
                    Supports(Supports.Count - 1).addTAG(Sup.Tag)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Must run before anything that reads heelblocks. The refinement pass at its end covers every
    ''' entry in the list, including entries added earlier.
    ''' </summary>
    Sub addheelblocks()
        For i = 0 To DS.HeelBlocks.Count - 1
            ' Concrete materials are numbered after the soil layers, giving layer count +
            ' ConcIndex. With 3 layers and ConcIndex 1, this gives 4.
            Dim IndYm As Double = boring.MyLayers.Count - 1 + DS.HeelBlocks(i).ConcIndex + 1
            ' G is the unit weight of the block's concrete entry.
            Dim G As Double = Project3D.Concrete(DS.HeelBlocks(i).ConcIndex).g

            ' Five slots hold four corners plus the closing vertex at index 4.
            Dim X_coord(4) As Double
            Dim Y_coord(4) As Double
            For j = 0 To DS.HeelBlocks(i).Points.GetUpperBound(0)
                X_coord(j) = DS.HeelBlocks(i).Points(j).X
                Y_coord(j) = DS.HeelBlocks(i).Points(j).Y
            Next
            ' Repeating vertex 0 closes the polygon for a four-corner block.
            X_coord(4) = X_coord(0)
            Y_coord(4) = Y_coord(0)

            heelblocks.Add(New FEgravityWall(X_coord, Y_coord, IndYm, G, 0, TolGeo, False, 0.9))

        Next

        ' Refinement runs only after all blocks exist, using meshComp / 4 as the mesh size.
        For i = 0 To heelblocks.Count - 1
            heelblocks(i).createMeshRefinement(meshComp / 4)
        Next

    End Sub

#End Region

End Class
