' Moves a deep-excavation 3D project onto a topographic ground surface and cuts design and
' geotechnical sections along tunnel and embankment lines. The topo routines triangulate the first
' surface's topo points, interpolate ground elevations at plan positions, and either set
' elevations directly or shift dependent bracing lines, wales and excavation levels by the same
' amount. The section generators walk a line segment at a fixed station interval, build a
' perpendicular cut line at each station, and append each resulting design section to the
' project's DesignSections array. A final helper swaps waler offsets between crossing struts, and
' another asks the user which subway station wizard to run.
Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D

        ''' <summary>
        ''' Raises or lowers a whole design section so the top of its first-stage wall sits on the
        ''' interpolated ground; if the wall's plan point falls outside the triangulation, nothing
        ''' moves.
        ''' </summary>
        Public Shared Sub MoveDesignSectionForTopoGround(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef nDTM As CalnotoCadMark2.Dtm.sDtm, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' Only the plan X and Y of the first stage's wall are used as the query point, so
            ' later stages follow through Move_All rather than being sampled themselves.
            Dim P1 As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = DS.Staging(0).MyWall.X, .y = DS.Staging(0).MyWall.Y}

            ' An empty or Nothing result means the point lies outside the triangulated area, and
            ' both cases skip the move.
            Dim nA = nDTM.FindTriangleContainingPointInRange(P1, True, nDTM.VertexSearchRange)

            If Not nA Is Nothing Then
                If nA.Count > 0 Then

                    Dim ELground = nDTM.InterpolatePointElevationInTriangle(P1.x, P1.y, nA(0).id)
                    ' The shift is ground minus wall top, e.g. ground 102.5 and top 100.0 give d =
                    ' 2.5, which Move_All applies with its fixed set of flags.
                    Dim d = ELground - DS.Staging(0).MyWall.Top
                    Move_All(0, d, DS, True, False, False, True, True, True, True, False, P3)

                End If
            End If


        End Sub

        ''' <summary>
        ''' Drapes the project onto the DTM of the first surface in a fixed order: wall segment
        ''' origins and their dependents, excavation levels, plain nodes, variable nodes, then
        ''' anchors and levels, finishing with a model refresh whose surface part depends on
        ''' UpdateSurfaceB.
        ''' </summary>
        Public Shared Sub MoveProject3DElevationsForTopo(ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                         Optional UpdateSurfaceB As Boolean = True)
            Dim i As Integer

            ' Only Surfaces3D(0) supplies topo points; without them the project is left untouched.
            If (P3.Surfaces3D Is Nothing) Then Exit Sub
            If IsNothing(P3.Surfaces3D(0).TopoPoints) Then Exit Sub
            If (P3.Surfaces3D(0).TopoPoints.Points Is Nothing) Then Exit Sub

            ' The DTM comes from GetDtm here, unlike MoveWallPerimetersForTopo, which triangulates
            ' a fresh one.
            Dim dt = P3.Surfaces3D(0).GetDtm

            Dim PerimeterIndex As Integer = -1

            ' PerimeterIndex and wallIndex count positions in the loops so wales can be matched to
            ' their segment through WP_Index and WS_Index.
            For Each WP In P3.WallPerimeters
                PerimeterIndex += 1
                Dim wallIndex As Integer = -1

                For Each W In WP.SEGS
                    wallIndex += 1
                    ' WSE is the segment's positioned object; its Transform.Position is the origin
                    ' whose z gets draped, and segments where it is Nothing are skipped
                    ' completely.
                    Dim WSE = W.GetSegmentDx(P3)
                    Dim OptDone As Boolean = False
                    Dim ELold As Double
                    Dim d As Double = 0

                    If Not WSE Is Nothing Then
                        ELold = WSE.Transform.Position.z

                        Dim PP As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = WSE.Transform.Position.x, .y = WSE.Transform.Position.y}

                        Dim nA = dt.FindTriangleContainingPointInRange(PP, True, dt.VertexSearchRange)
                        If Not nA Is Nothing Then
                            If nA.Count > 0 Then
                                Dim ELground = dt.InterpolatePointElevationInTriangle(PP.x, PP.y, nA(0).id)
                                If Not OptDone Then
                                    OptDone = True
                                    ' d is the vertical shift of the segment origin, e.g. old z
                                    ' 100.0 and ground 101.2 give d = 1.2; it stays 0 when the
                                    ' origin is off the DTM, so nothing dependent moves.
                                    d = ELground - ELold
                                End If
                                WSE.Transform.Position.z = ELground

                            End If
                        End If
                        ' The segment's items are replaced by a serialization clone of
                        ' WSE.ItemList even when no ground was found for the origin.
                        W.Items.ItemList = DeepExLink.Utilities.XML.CloneThroughSerialization(WSE.ItemList)

                        ' Bracing lines and wales move by the same shift as the origin, keeping
                        ' their height relative to the wall; a wale at z 98.0 with d = 1.2 ends at
                        ' 99.2.
                        If d <> 0 Then
                            ' apply d to all the bracing lines in the segment
                            For Each BL In W.BracingLines
                                BL.MovePointElevations(d)
                            Next BL
                            ' apply d to all the wales in the segment
                            For Each WA In P3.WaleSegments
                                If WA.WS_Index = wallIndex And WA.WP_Index = PerimeterIndex Then
                                    WA.Z += d
                                End If
                            Next WA

                        End If
                    End If


                Next W
            Next WP
            ' Wall perimeters are pushed into the model before the excavation surfaces below are
            ' adjusted.
            P3.UpdateWallPerimetersInModel()

            ' Excavation surfaces that follow a perimeter are shifted by how far that perimeter's
            ' first node must rise or fall to reach the ground.
            For Each SS In P3.Surfaces3D
                If SS.Type = MOD_Surfaces3D.Surface3D.Type_Excavation Then
                    If SS.UsePerimeter Then
                        Dim V1 As Integer = P3.Perimeters3D(SS.iPER).N1(0)
                        ' The shift is taken only when the first entry is not a variable node,
                        ' since NODES is indexed by V1 below.
                        If P3.Perimeters3D(SS.iPER).IsVAR(0) = False Then

                            Dim P1 As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = P3.NODES(V1).X, .y = P3.NODES(V1).Y}

                            Dim nA = dt.FindTriangleContainingPointInRange(P1, True, dt.VertexSearchRange)
                            If Not nA Is Nothing Then
                                If nA.Count > 0 Then

                                    Dim ELground = dt.InterpolatePointElevationInTriangle(P1.x, P1.y, nA(0).id)
                                    ' This must run before the NODES loop below overwrites Z,
                                    ' because d depends on the node's old elevation; node Z 50
                                    ' with ground 52 adds 2 to Zuser through Array_AddVal.
                                    Dim d = ELground - P3.NODES(V1).Z
                                    Mod_Math.Array_AddVal(SS.Zuser, d)

                                End If
                            End If
                        End If
                    End If

                End If

            Next SS

            ' Every plain node inside the triangulation is set to the ground elevation, and nodes
            ' outside it keep their previous Z.
            For i = 0 To P3.NODES.GetUpperBound(0)

                Dim P1 As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = P3.NODES(i).X, .y = P3.NODES(i).Y}

                Dim nA = dt.FindTriangleContainingPointInRange(P1, True, dt.VertexSearchRange)
                If Not nA Is Nothing Then
                    If nA.Count > 0 Then

                        Dim ELground = dt.InterpolatePointElevationInTriangle(P1.x, P1.y, nA(0).id)
                        P3.NODES(i).Z = ELground

                    End If
                End If


            Next i

            ' For variable nodes, each entry of the Z array receives the same single ground value,
            ' so any difference between entries is lost.
            For i = 0 To P3.NODES_VAR.GetUpperBound(0)

                Dim P1 As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = P3.NODES_VAR(i).X, .y = P3.NODES_VAR(i).Y}

                Dim nA = dt.FindTriangleContainingPointInRange(P1, True, dt.VertexSearchRange)
                If Not nA Is Nothing Then
                    If nA.Count > 0 Then

                        Dim ELground = dt.InterpolatePointElevationInTriangle(P1.x, P1.y, nA(0).id)
                        For e = 0 To P3.NODES_VAR(i).Z.GetUpperBound(0)
                            P3.NODES_VAR(i).Z(e) = ELground
                        Next e

                    End If
                End If


            Next i
            ' Anchors are reset after all nodes have new elevations so ResetElevations reads the
            ' draped geometry; level and model refreshes come last for the same reason.
            For Each ANC In P3.Anchors3D
                ANC.ResetElevations(P3)
            Next ANC
            P3.RESET_3D_LEVELS()


            P3.UpdateAllInModel(UpdateSurfaceB)

        End Sub

        ''' <summary>
        ''' Drapes only the wall perimeters on a DTM triangulated from the first surface's topo
        ''' points, setting each segment origin and each item node to the ground, and moving bracing
        ''' lines only when OptMoveBracingLines is set; wales are not moved here.
        ''' </summary>
        Public Shared Sub MoveWallPerimetersForTopo(ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                    ByVal OptMoveBracingLines As Boolean)

            If (P3.Surfaces3D Is Nothing) Then Exit Sub
            If IsNothing(P3.Surfaces3D(0).TopoPoints) Then Exit Sub
            If (P3.Surfaces3D(0).TopoPoints.Points Is Nothing) Then Exit Sub
            ' The DTM must be initialized, filled and triangulated in this order before triangle
            ' searches can succeed.
            Dim dt As New CalnotoCadMark2.Dtm.sDtm

            dt.Initialize()
            dt.importFromTopoPoints(P3.Surfaces3D(0).TopoPoints.Points)
            dt.Triangulate()

            Dim PerimeterIndex As Integer = -1

            For Each WP In P3.WallPerimeters
                Dim NewWallSegsList As New List(Of MOD_WallPerimeters.WallSegment)
                PerimeterIndex += 1
                Dim wallIndex As Integer = -1
                For Each W In WP.SEGS
                    wallIndex += 1
                    Dim WSE = W.GetSegmentDx(P3)
                    Dim OptDone As Boolean = False
                    Dim ELold As Double
                    Dim d As Double = 0

                    If Not WSE Is Nothing Then
                        ELold = WSE.Transform.Position.z

                        Dim PP As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = WSE.Transform.Position.x, .y = WSE.Transform.Position.y}

                        Dim nA = dt.FindTriangleContainingPointInRange(PP, True, dt.VertexSearchRange)
                        If Not nA Is Nothing Then
                            If nA.Count > 0 Then
                                Dim ELground = dt.InterpolatePointElevationInTriangle(PP.x, PP.y, nA(0).id)
                                If Not OptDone Then
                                    OptDone = True
                                    d = ELground - ELold
                                End If
                                ' The origin is updated before the item loop, so the local node
                                ' heights below are measured from the new origin; if the origin
                                ' lies off the DTM it keeps its old z.
                                WSE.Transform.Position.z = ELground


                            End If
                        End If

                        ' Item nodes are stored in the segment's local frame, so their X and Y are
                        ' mapped to world coordinates before the ground is sampled.
                        For Each NODE In WSE.ItemList

                            Dim newPnt = WSE.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = NODE.Transform.Position.x, .y = NODE.Transform.Position.y})
                            Dim P1 As New CalnotoCadMark2.Dtm.sDtmVertexL With {.x = newPnt.x, .y = newPnt.y}

                            Dim nA2 = dt.FindTriangleContainingPointInRange(P1, True, dt.VertexSearchRange)
                            If Not nA2 Is Nothing Then
                                If nA2.Count > 0 Then
                                    ' Nodes that get a ground value are switched to relative
                                    ' elevation, which matches the local z written next; nodes
                                    ' outside the DTM keep their earlier flag and height.
                                    NODE.useAbsoluteElevation = False
                                    Dim ELground = dt.InterpolatePointElevationInTriangle(P1.x, P1.y, nA2(0).id)
                                    ' change elevation in local system but all the calculations should have been done in real coords
                                    ' so, deduct the walltop/walltip from the groundelevation...
                                    NODE.Transform.Position.z = ELground - WSE.Transform.Position.z
                                    ' Example: origin 100 and ground 102.34567 give a local z of
                                    ' 2.34567, which is stored as 2.346.
                                    NODE.Transform.Position.z = Math.Round(NODE.Transform.Position.z, 3)

                                End If
                            End If

                        Next

                        ' After all item nodes are adjusted, the segment's items are replaced by a
                        ' serialization clone of the updated list.
                        W.Items.ItemList = DeepExLink.Utilities.XML.CloneThroughSerialization(WSE.ItemList)
                        NewWallSegsList.Add(W)

                        ' Bracing lines shift by the origin's change, so they keep their offset
                        ' from the wall top; a zero change leaves them alone.
                        If OptMoveBracingLines Then
                            If d <> 0 Then
                                ' apply d to all the bracing lines in the segment
                                For Each BL In W.BracingLines
                                    BL.MovePointElevations(d)
                                Next BL
                            End If
                        End If
                    End If


                Next W
            Next WP
            P3.UpdateWallPerimetersInModel()


        End Sub


        ''' <summary>
        ''' With segIndx = -1 every item of the network is sectioned and the skip test against UU
        ''' applies; any other value sections only that item with a fresh, empty UU.
        ''' </summary>
        Public Shared Sub GenerateSectionsThroughTunnelRegularIntevals(ByRef u As MOD_UtilityLines.UtilityNetwork,
                                 ByRef Interval As Double,
                                 ByRef Width As Double,
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                 ByRef iU_Index As Integer,
                                 ByRef UseWizardTunnel As Boolean,
                                 ByRef TIwiz As MOD_Tunnels.TunnelInstance,
                                 Optional ByRef segIndx As Integer = -1)


            If segIndx = -1 Then
                Dim UU As New List(Of MOD_UtilityLines.UtilityIntersectionTemp)
                Dim k As Integer = -1
                For Each O In u.Items
                    k = k + 1
                    ' UU gathers the intersection records returned for earlier items, and items
                    ' for which ContainsMatch reports a match against iU_Index and the item index
                    ' are not sectioned.
                    If Not MOD_UtilityLines.UtilityIntersectionTemp.ContainsMatch(iU_Index, k, UU) Then GenerateSectionsThroughTunnelItemSegment(O, Interval, Width, P3, u.NAME, UU, UseWizardTunnel, TIwiz)
                Next O
            Else
                Dim UU As New List(Of MOD_UtilityLines.UtilityIntersectionTemp)
                GenerateSectionsThroughTunnelItemSegment(u.Items(segIndx), Interval, Width, P3, u.NAME, UU, UseWizardTunnel, TIwiz)
            End If

        End Sub
        ''' <summary>
        ''' Cuts design sections across one line segment at regular stations, each cut through the
        ''' project with tunnel instances, and appends every section produced to P3.DesignSections.
        ''' </summary>
        Public Shared Sub GenerateSectionsThroughTunnelItemSegment(ByRef o As MOD_UtilityLines.ItemLineSegment,
                                                                   ByRef Interval As Double,
                                                                   ByRef Width As Double,
                                                                   ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                                   ByRef BaseName As String,
                                                                   ByRef UU As List(Of MOD_UtilityLines.UtilityIntersectionTemp),
                                                                   ByRef UseWizardTunnel As Boolean,
                                                                   ByRef TIwiz As MOD_Tunnels.TunnelInstance)

            ' Stations start half an interval in and step by Interval up to the plan length
            ' inclusive, e.g. Interval 10 and length 35 give stations 5, 15, 25 and 35.
            Dim stStart As Double = Interval / 2
            Dim stEND As Double = o.GetPlanLength()
            Dim INTR = Interval
            Dim ForPerp As Integer
            Dim SP1 As MOD_Draw2DPlan.NODE
            Dim SP2 As MOD_Draw2DPlan.NODE

            Dim x1 As Double
            For x1 = stStart To stEND Step INTR
                ForPerp = -1
                ' GetNodeAtStation returns the plan point at the station and sets ForPerp to the
                ' vertex index where the local direction starts; a Nothing point skips the
                ' station.
                Dim PP = o.GetNodeAtStation(x1, ForPerp)
                If PP IsNot Nothing Then
                    ' Any exception at one station is swallowed, so a failed cut leaves no section
                    ' but does not stop the remaining stations.
                    Try

                        ' Adding a quarter turn to the direction from vertex ForPerp to ForPerp +
                        ' 1 gives the perpendicular of the line at that station.
                        Dim Ang0 As Double = Mod_Math.FindAnglefromX(o.Items(ForPerp).N1, o.Items(ForPerp + 1).N1) + (Math.PI / 2)
                        ' SP1 and SP2 lie Width away on either side, so the cut is 2 × Width long;
                        ' for a line along +X through (0,0) with Width 20 they are (0,20) and
                        ' (0,-20).
                        SP1.X = PP.x + (Width * Math.Cos(Ang0))
                        SP1.Y = PP.y + (Width * Math.Sin(Ang0))
                        SP2.X = PP.x - (Width * Math.Cos(Ang0))
                        SP2.Y = PP.y - (Width * Math.Sin(Ang0))
                        Dim StartDesignSection As New MOD_DesignSectionClass.DesignSection
                        Dim u2 As New List(Of MOD_UtilityLines.UtilityIntersectionTemp)
                        StartDesignSection = MOD_DesignSectionClass.DesignSection.GenerateFrom3DPlanAndSectionWithTunnelInstances(P3, SP1, SP2, u2, UseWizardTunnel, TIwiz)

                        If Not StartDesignSection Is Nothing Then
                            ' Intersection records are added to the shared list only when a
                            ' section was produced.
                            UU.AddRange(u2)

                            ' The array grows by one and the new section is copied into the last
                            ' slot, so existing sections keep their indices.
                            Dim NDS As Integer = P3.DesignSections.GetUpperBound(0)
                            NDS += 1
                            ReDim Preserve P3.DesignSections(NDS)
                            ' Stations are rounded to one decimal in the name, e.g. station 12.345
                            ' on network "A" gives "ST.12.3- TUNNEL A".
                            StartDesignSection.Name = "ST." & CStr(Math.Round(x1, 1)) & "- TUNNEL " & BaseName
                            StartDesignSection.Copy_DesignSection(P3.DesignSections(NDS), True, True, True, True, True, True, True, True, True, True, False, True, True, MOD_3D_Project.Project3D)

                        End If
                    Catch ex As Exception
                        ForPerp = ForPerp

                    End Try
                End If
            Next x1

        End Sub

        ''' <summary>
        ''' Builds or refreshes a longitudinal geotechnical section for each item of the network,
        ''' with its path following the item's vertices and its fence diagram generated from the
        ''' project.
        ''' </summary>
        Public Shared Sub GenerateGeotechSectionsAlongTunnel(ByRef u As MOD_UtilityLines.UtilityNetwork,
                                                             ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                             Optional ByRef BaseDescribe As String = "Tunnel")

            ' Interval starts at 0, so the first item that has vertices takes its search width
            ' from a cross-section form, and later items reuse that width.
            Dim Interval As Double
            For Each O In u.Items
                ' A section already linked through the item's tag is reused; otherwise a new one
                ' is created with the project's next tag and added only at the end.
                Dim GSEC = MOD_CrossSectionPlan.CrossSectionPlan.GetFromTag(O.GeoSectionTag, P3.GeoSections)
                Dim AddNewGeoSection As Boolean = False
                If GSEC Is Nothing Then
                    GSEC = New MOD_CrossSectionPlan.CrossSectionPlan(P3.GetNextGeoSectionTag)
                    AddNewGeoSection = True

                End If
                ' The path is always rebuilt from clones of the item's vertices, so edits to the
                ' section's path do not touch the line itself.
                GSEC.Path = New MOD_ProjectAreas.PointPerimeter
                GSEC.Path.Type = MOD_ProjectAreas.enumPerimeterType.GeoSectionPath
                GSEC.Name = "Long. Section " & BaseDescribe & " " & u.NAME & ":" & O.NAME
                For Each P In O.Items
                    GSEC.Path.PT.Add(P.N1.clone)
                Next P
                GSEC.Path.IsOpen = True
                If GSEC.Path.PT.Count > 0 Then
                    If Interval <= 0 Then
                        ' The form is constructed on the section and its SearchWidth is read
                        ' afterwards as the interval for the rest of the loop.
                        Dim frmm As New FRM_CrossSectionPlan(GSEC)
                        Interval = GSEC.SearchWidth
                    Else
                        GSEC.SearchWidth = Interval
                    End If
                    GSEC.Regen()
                    GSEC.FenceDiagrambottomlength = 48
                    GSEC.FenceDiagramtoplength = 52

                    ' Failures while generating the fence diagram are ignored, so the section is
                    ' still added and linked to the item.
                    Try
                        GSEC.generate_fenced_diagramm = False
                        GSEC.show_fencediagram = True
                        GSEC.GenerateFenceDiagramItems(P3)

                    Catch ex As Exception
                        Dim Aaa = 1

                    End Try
                    ' An item with no vertices is never added or linked, but a section found for
                    ' it has still had its path emptied and its name reset.
                    If AddNewGeoSection Then P3.GeoSections.Add(GSEC)
                    O.GeoSectionTag = GSEC.Tag
                End If

            Next O

        End Sub
        ''' <summary>
        ''' Compares strut iSTR with every other strut whose two ends both sit on wales and that
        ''' shares its first or second waler; when their plan lines cross, the offsets on the shared
        ''' waler are swapped.
        ''' </summary>
        Public Shared Sub AdjustIntersectingStrutsAtSameWaler(ByRef iSTR As Integer,
                                                          ByRef STR3 As List(Of MOD_Struts3D.Strut3DD),
                                                          ByRef P3 As MOD_3D_Project.Project3D_Deep)


            Dim WS1 = New List(Of MOD_Draw2DPlan.NODE)
            ' The plan end nodes of strut iSTR are read once, so comparisons after a swap still
            ' use its earlier position.
            WS1 = STR3(iSTR).GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            For j = 0 To STR3.Count - 1
                If j = iSTR Then Continue For
                ' Only struts attached to wales at both ends take part, since only those carry
                ' offsets along a waler.
                If STR3(j).UseWaleN1 And STR3(j).UseWaleN2 Then
                    If STR3(j).WL1_Index = STR3(iSTR).WL1_Index Or
                        STR3(j).WL2_Index = STR3(iSTR).WL2_Index Then
                        ' Errors in reading end nodes or testing intersection are ignored for that
                        ' strut, which is then left unchanged.
                        Try
                            Dim WS2 = New List(Of MOD_Draw2DPlan.NODE)
                            WS2 = STR3(j).GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                            Dim PCint As New MOD_Draw2DPlan.NODE
                            Dim IFF = Mod_Math.LineSegmentsIntesect(WS1(0), WS1(1), WS2(0), WS2(1), PCint)
                            If IFF Then
                                ' When both shared-waler tests hold, the first-end offsets are
                                ' swapped; struts at offsets 2 and 5 on the same waler that cross
                                ' end at 5 and 2.
                                If STR3(iSTR).WL1_Index = STR3(j).WL1_Index Then
                                    Mod_Math.SwapValues(STR3(iSTR).OFFset1, STR3(j).OFFset1)
                                Else
                                    Mod_Math.SwapValues(STR3(iSTR).OFFset2, STR3(j).OFFset2)

                                End If

                            End If


                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next j

        End Sub
        ''' <summary>
        ''' Sections either every item of the network or just the item at segIndx, passing on the
        ''' water and condensed-model options unchanged; no items are skipped here.
        ''' </summary>
        Public Shared Sub GenerateSectionsThroughEmbankmentRegularIntevals(ByRef u As MOD_UtilityLines.UtilityNetwork,
                                    ByRef Interval As Double,
                                    ByRef Width As Double,
                                    ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                    Optional ByRef segIndx As Integer = -1,
                                    Optional OptSetCustomWater As Boolean = False,
                                    Optional ELwaterLeft As Double = 0,
                                    Optional ELwaterRight As Double = 0,
                                    Optional OptCondensedModel As Boolean = False)

            If segIndx = -1 Then
                For Each O In u.Items
                    GenerateSectionsThroughEmbankmentItemSegment(O, Interval, Width, P3, u.NAME, OptSetCustomWater, ELwaterLeft, ELwaterRight, OptCondensedModel)
                Next
            Else
                GenerateSectionsThroughEmbankmentItemSegment(u.Items(segIndx), Interval, Width, P3, u.NAME, OptSetCustomWater, ELwaterLeft, ELwaterRight, OptCondensedModel)
            End If

        End Sub
        ''' <summary>
        ''' Follows the same station and perpendicular layout as the tunnel version, but cuts
        ''' sections against the embankment and has no exception handling, so an error at one
        ''' station stops the loop.
        ''' </summary>
        Public Shared Sub GenerateSectionsThroughEmbankmentItemSegment(ByRef o As MOD_UtilityLines.ItemLineSegment,
                                                                        ByRef Interval As Double,
                                                                        ByRef Width As Double,
                                                                        ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                                        ByRef BaseName As String,
                                                                        Optional OptSetCustomWater As Boolean = False,
                                                                        Optional ELwaterLeft As Double = 0,
                                                                        Optional ELwaterRight As Double = 0,
                                                                        Optional OptCondensedModel As Boolean = False)

            ' Stations run from half an interval to the plan length, e.g. Interval 20 and length
            ' 50 give stations 10, 30 and 50.
            Dim stStart As Double = Interval / 2
            Dim stEND As Double = o.GetPlanLength()

            Dim INTR = Interval
            Dim ForPerp As Integer
            Dim SP1 As MOD_Draw2DPlan.NODE
            Dim SP2 As MOD_Draw2DPlan.NODE

            Dim x1 As Double
            For x1 = stStart To stEND Step INTR
                ForPerp = -1
                Dim PP = o.GetNodeAtStation(x1, ForPerp)
                If PP IsNot Nothing Then

                    Dim Ang0 As Double = Mod_Math.FindAnglefromX(o.Items(ForPerp).N1, o.Items(ForPerp + 1).N1) + (Math.PI / 2)
                    SP1.X = PP.x + (Width * Math.Cos(Ang0))
                    SP1.Y = PP.y + (Width * Math.Sin(Ang0))
                    SP2.X = PP.x - (Width * Math.Cos(Ang0))
                    SP2.Y = PP.y - (Width * Math.Sin(Ang0))
                    Dim StartDesignSection As New MOD_DesignSectionClass.DesignSection
                    ' The water settings set custom levels on the left and right of the cut when
                    ' OptSetCustomWater is true.
                    StartDesignSection = MOD_DesignSectionClass.DesignSection.GenerateFrom3DPlanAndSectionWithEmbankmentIntersection(P3, SP1, SP2, True, OptSetCustomWater, ELwaterLeft, ELwaterRight, OptCondensedModel)

                    ' Sections that come back as Nothing are dropped, and each one produced is
                    ' named with its rounded station and "- Embankment".
                    If Not StartDesignSection Is Nothing Then
                        Dim NDS As Integer = P3.DesignSections.GetUpperBound(0)
                        NDS += 1
                        ReDim Preserve P3.DesignSections(NDS)
                        StartDesignSection.Name = "ST." & CStr(Math.Round(x1, 1)) & "- Embankment " & BaseName
                        StartDesignSection.Copy_DesignSection(P3.DesignSections(NDS), True, True, True, True, True, True, True, True, True, True, False, True, True, MOD_3D_Project.Project3D)
                    End If
                End If
            Next x1

        End Sub
        ''' <summary>
        ''' Shows three station options and returns the val held by the selection form; val starts
        ''' at 0 before the form is built.
        ''' </summary>
        Public Shared Function AskStationWizardAtSubwayLine(ByRef u As MOD_SubwayAlignment.SubwayAlignment) As Integer


            Dim L1 As New List(Of String)
            L1.Add("Add a rectangular subway station.")
            L1.Add("Add a circular shaft.")
            L1.Add("Draw your own subway station")
            Dim val As Integer = 0
            Dim frmm As New FRM_SelectFromList(L1, val)
            Return frmm.val

        End Function

    End Class


End Module
