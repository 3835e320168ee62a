' Lays out support levels, bracing lines, design sections, wales and ground anchors along a wall
' perimeter that stands on sloping topographic ground. GenerateLevelsAnchorsTopoWallPerimeter
' first finds the highest ground elevation over all wall items and builds a reference section from
' it. It writes a staging elevation table into the excavation surface, then handles each segment
' in turn. For each segment it builds one temporary section per wall item, adjusts them with
' ExamineSimilarSoeSections, and groups runs of matching items. Each run gets bracing lines, a
' matched or new design section, loading patterns and anchors. All segments and collected anchors
' are pushed back to the project only at the end, and MoveDesignSectionsForTopoGround separately
' moves each design section onto the first surface's DTM.
Option Strict Off
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports DeepEx2
Imports CalnotoCadMark2

Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D
        ''' <summary>
        ''' Changes WP, SUR_EXC and P3 in place: segment items, bracing lines, design sections, wale
        ''' segments and anchors. CANTEXC, STEP_SUPP_V and D_STEP drive how the support levels are
        ''' generated.
        ''' </summary>
        Public Shared Sub GenerateLevelsAnchorsTopoWallPerimeter(ByRef CANTEXC As Double, ByRef STEP_SUPP_V As Double, ByRef D_STEP As Double, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef SUR_EXC As MOD_Surfaces3D.Surface3D, ByRef P3 As Project3D_Deep, ByRef AnchorGenerationMode As Integer, ByRef WP_Index As Integer)

            ' Collects every segment that reaches the end of the second loop, so the model is
            ' updated once after all segments are done.
            Dim SegsTmp As New List(Of MOD_WallPerimeters.WallSegment)

            ' The lowest point of the excavation surface is the common excavation level for every
            ' section built below.
            Dim EL_EXC As Double = SUR_EXC.GetMinElevation
            Dim EL_GROUND_MAX As Double
            ' Marks whether EL_GROUND_MAX has been seeded, so the first item sets the maximum even
            ' when ground elevations are negative. If no segment has items, the maximum stays 0.
            Dim bTemp As Boolean
            Dim VanchorListTMP As New List(Of MOD_Anchors3D.Anchor3D)
            Dim SOEtmp As SOEsectionTemporary
            ' First pass only finds the highest ground elevation over every item of every segment.
            ' Segments whose Dx form is Nothing are skipped.
            For Each WSEG In WP.SEGS
                Dim WSEGx = WSEG.GetSegmentDx(P3)
                Dim IND As Integer = -1
                If WSEGx Is Nothing Then Continue For

                For Each wItem In WSEGx.ItemList
                    IND = IND + 1
                    Dim elZ = WSEGx.Transform.Position.z
                    ' The z of the world result is taken as the ground elevation at that item.
                    Dim PointWorldCoordss = WSEGx.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = wItem.Transform.Position.x, .y = wItem.Transform.Position.y})
                    If Not bTemp Then
                        EL_GROUND_MAX = PointWorldCoordss.z
                        bTemp = True
                    Else
                        EL_GROUND_MAX = Math.Max(EL_GROUND_MAX, PointWorldCoordss.z)

                    End If
                Next
            Next
            ' Reference section spanning from the highest ground to the excavation level. Every
            ' per-item section later derives its levels from it.
            SOEtmp = New SOEsectionTemporary
            SOEtmp.EL_GROUND = EL_GROUND_MAX
            SOEtmp.EL_EXC = EL_EXC
            SOEtmp.GenerateFromBasicInfo(CANTEXC, STEP_SUPP_V, D_STEP)
            ' Rounds 60% of CANTEXC down to a multiple of 0.5. For example, CANTEXC = 7.3 gives
            ' 4.38 / 0.5 = 8.76, truncated to 8, so the result is 4.0.
            Dim FIRSTLEVMAX As Double = Int(0.6 * CANTEXC / 0.5) * 0.5
            ' Rounds 1.5 × D_STEP down to a multiple of 0.5. For example, D_STEP = 2.2 gives 3.3 /
            ' 0.5 = 6.6, truncated to 6, so the result is 3.0.
            Dim STEP_LEV As Double = Int(1.5 * D_STEP / 0.5) * 0.5
            ' Tolerance used by MatchSoeSectionToDS when comparing support elevations with
            ' existing design sections.
            Dim TOL_EL_MATCH As Double = 1.5
            ' Counts two stage entries per support plus one more. With 3 supports this gives 7, so
            ' Zuser is sized 0..7: ground, then an excavation/support pair per support, then the
            ' final excavation.
            Dim n_CANTILEVER_TO_ESTABLISH_STAGING As Integer = (SOEtmp.SUP_EL.Count) * 2 + 1

            Dim BALANCING_SUPPORT_LENGTH As Double = 15.0 'FT
            ' When UnitSystem is above 1, the balancing length becomes 5.0 and the match tolerance
            ' becomes 0.5.
            If P3.GeneralInfo.UnitSystem > 1 Then
                BALANCING_SUPPORT_LENGTH = 5.0
                TOL_EL_MATCH = 0.5
            End If

            ' With no supports in the reference section, Zuser is left as it was.
            If SOEtmp.SUP_EL.Count > 0 Then

                'overwrite at topography
                ReDim SUR_EXC.Zuser(n_CANTILEVER_TO_ESTABLISH_STAGING)
                SUR_EXC.Zuser(0) = EL_GROUND_MAX
                For i = 0 To SOEtmp.SUP_EL.Count - 1
                    ' For support i, the excavation elevation fills indices 2i+1 and 2i+2. For
                    ' example, i = 2 fills 5 and 6, and the last index (7) then takes EL_EXC.
                    Dim IndZ As Integer = (i + 1) * 2
                    SUR_EXC.Zuser(IndZ - 1) = SOEtmp.SUP_ELEXC(i)
                    SUR_EXC.Zuser(IndZ) = SUR_EXC.Zuser(IndZ - 1)
                Next
                SUR_EXC.Zuser(n_CANTILEVER_TO_ESTABLISH_STAGING) = EL_EXC

            End If
            Dim nIND_WSEG As Integer = -1
            ' Second pass. nIND_WSEG counts every segment, including skipped ones, so it stays
            ' equal to the segment's position in WP.SEGS.
            For Each WSEG In WP.SEGS
                nIND_WSEG = nIND_WSEG + 1
                ' Despite its name, the value is in degrees; it is used later as AngleFromY =
                ' SegXrad − 90.
                Dim SegXrad As Double = WSEG.GetAngleFromXrad(P3.NODES, P3.NODES_VAR) * 180.0# / Math.PI 'Converted to degrees
                Dim WSEGx = WSEG.GetSegmentDx(P3)
                Dim IND As Integer = -1
                If WSEGx Is Nothing Then Continue For

                If WSEGx.ItemList.Count <= 0 Then Continue For
                Dim SOE_SECS As New List(Of SOEsectionTemporary)
                ' Builds one section per item. Ground comes from the item's world z, and the
                ' levels come from the reference section using FIRSTLEVMAX and STEP_LEV. x keeps
                ' the item's local x, which the run grouping and design-section placement use
                ' later.
                For j = 0 To WSEGx.ItemList.Count - 1
                    Dim elZ = WSEGx.Transform.Position.z
                    Dim PointWorldCoordss = WSEGx.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = WSEGx.ItemList(j).Transform.Position.x, .y = WSEGx.ItemList(j).Transform.Position.y, .z = WSEGx.ItemList(j).Transform.Position.z})
                    Dim SOEsec As New SOEsectionTemporary
                    SOEsec.EL_GROUND = PointWorldCoordss.z
                    SOEsec.EL_EXC = EL_EXC
                    SOEsec.GenerateLevelsFromPreferredElevations(SOEtmp, FIRSTLEVMAX, STEP_LEV)
                    SOEsec.x = WSEGx.ItemList(j).Transform.Position.x
                    SOE_SECS.Add(SOEsec)
                Next
                ' Adjusts excavation levels and supports of the sections in place, so matching
                ' runs are found on the adjusted values.
                ExamineSimilarSoeSections(SOE_SECS:=SOE_SECS, CANT_EXC_MAX:=CANTEXC, D_STEP:=D_STEP)

                Dim x1 As Double = 0.0
                Dim i1 As Integer = 0
                Dim i2 As Integer = 0
                If SOE_SECS.Count = 0 Then Continue For
                ' If no item has supports, the segment gets no bracing and the loop moves on to
                ' the next segment.
                i1 = SOEsectionTemporary.FindFirstItemWithSupports(SOE_SECS)
                If i1 < 0 Then Continue For
                Dim nID_MAX As Integer = WSEGx.ItemList.Count - 1
                ' The segment's plan length is the right end used for a run that ends at the last
                ' item.
                Dim xwAbsMax As Double = WSEG.ReturnSegmentPlanLength(P3.NODES, P3.NODES_VAR)
                Dim xItem_Max As Double = WSEGx.ItemList(nID_MAX).Transform.Position.x
                Dim xMax As Double = Math.Max(xwAbsMax, xItem_Max)
                ' j is moved to i2 inside the loop, so a matched run is handled once and the next
                ' pass starts after it.
                For j = i1 To nID_MAX
                    If SOE_SECS(j).SUP_EL.Count > 0 Then

                        i1 = j
                        ' i2 is the end of the run of sections matching i1; a negative value means
                        ' no match.
                        i2 = SOEsectionTemporary.ReturnMatchingIndex(SOE_SECS, i1)
                        ' x1 is the midpoint between the item and its predecessor, e.g. items at
                        ' 0, 2, 4 with i1 = 1 give x1 = 1. For i1 = 0 it keeps its starting value
                        ' 0.
                        If i1 > 0 Then
                            x1 = 0.5 * (WSEGx.ItemList(i1).Transform.Position.x + WSEGx.ItemList(i1 - 1).Transform.Position.x)
                        End If
                        Dim listSegSupportStrings As New List(Of String)
                        Dim x2 As Double
                        ' With no match, the single item spans to the midpoint with the next item,
                        ' or to the plan length if it is the last item. A matched run spans to the
                        ' midpoint after i2, or to the plan length.
                        If i2 < 0 Then
                            If i1 < nID_MAX Then
                                x2 = 0.5 * (WSEGx.ItemList(i1).Transform.Position.x + WSEGx.ItemList(i1 + 1).Transform.Position.x)
                            Else
                                x2 = xwAbsMax
                            End If
                        Else
                            If i2 = nID_MAX Then
                                x2 = xwAbsMax
                            Else
                                x2 = 0.5 * (WSEGx.ItemList(i2).Transform.Position.x + WSEGx.ItemList(i2 + 1).Transform.Position.x)
                            End If
                            ' From here SOE_SECS(j) is the last section of the run. Its supports
                            ' drive both the bracing lines and the design-section match.
                            j = i2
                        End If
                        ' Returns one tag per support level, in SUP_EL order; later calls pair the
                        ' tags with supports and stages by position.
                        listSegSupportStrings = GenerateBracingLinesForSegmentSOE(x1, x2, SOE_SECS(j), WSEG, P3)

                        If listSegSupportStrings.Count > 0 Then
                            ' Refreshes the segment's item list from the Dx form before the new
                            ' lines are mirrored back.
                            WSEG.Items.ItemList = DeepExLink.Utilities.XML.CloneThroughSerialization(WSEGx.ItemList)
                            Dim segs As New List(Of MOD_WallPerimeters.WallSegment)
                            segs.Add(WSEG)
                            For Each strTag In listSegSupportStrings
                                ' Each tag is looked up on the segment, converted at the segment's
                                ' base z, and added to the Dx form.
                                Dim oBracingLine = MOD_BracingLine3D.BracingLine3D.ReturnFromTag(WSEG.BracingLines, strTag)
                                If oBracingLine IsNot Nothing Then
                                    Dim dxLineW = DxLinkWrapperClass.ConvertersToDxLink.BracingLineToDx(oBracingLine, WSEGx.Transform.Position.z)
                                    WSEGx.AddBraceLine(dxLineW, True)
                                End If
                            Next
                        End If
                        ' The section with the highest ground in the run provides the ground
                        ' level, position and name for a new design section.
                        Dim iSOE_WITH_MAX_EL = SOEsectionTemporary.ReturnSectionIndexWithMaxEL(SOE_SECS, i1, i2)
                        Dim nIndexDS As Integer = MatchSoeSectionToDS(P3.DesignSections, SOE_SECS(j), TOL_EL_MATCH)
                        Dim DX As Double = WSEGx.ItemList(i1).Dimension.x

                        ' When no existing section matches, an empty one is appended and its index
                        ' is the array's new upper bound.
                        If nIndexDS < 0 Then
                            'Add DS.
                            MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
                            nIndexDS = P3.DesignSections.GetUpperBound(0)
                            ' Water level is copied from stage 0 of the first design section,
                            ' which exists at least after the append.
                            Dim WaterEL As Double = P3.DesignSections(0).Staging(0).S(0).Water.Z
                            Dim frmDSnew As New FRM_Wizard(nIndexDS, SOE_SECS(iSOE_WITH_MAX_EL).EL_GROUND, EL_EXC, WaterEL, SOE_SECS(iSOE_WITH_MAX_EL).SUP_EL, DX, BALANCING_SUPPORT_LENGTH, -1.0)

                            ' Plan position of the highest-ground section, converted from the
                            ' segment's local coordinates.
                            Dim pPlan = WSEGx.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = SOE_SECS(iSOE_WITH_MAX_EL).x, .y = SOE_SECS(iSOE_WITH_MAX_EL).y})
                            ' Name format is "index@itemName, x= X, y=Y", with coordinates rounded
                            ' to 2 decimals.
                            P3.DesignSections(nIndexDS).Name = nIndexDS & "@" & WSEGx.ItemList(iSOE_WITH_MAX_EL).Name & ", x= " & Math.Round(pPlan.x, 2) & ", y=" & Math.Round(pPlan.y, 2)
                            ' Shifts the section so its wall X lands on the plan x; the wall Y is
                            ' then set directly.
                            Dim DXX = pPlan.x - P3.DesignSections(nIndexDS).Staging(0).MyWall.X
                            P3.DesignSections(nIndexDS).MoveDX(DXX)
                            P3.DesignSections(nIndexDS).Staging(0).MyWall.Y = pPlan.y
                            ' Example: a segment along X (0°) gives AngleFromY = −90.
                            P3.DesignSections(nIndexDS).AngleFromY = SegXrad - 90.0
                            ' Rebuilds the left and right ground surface points of the section
                            ' from the topography.
                            Project3D_Deep.GenerateSurfacePointsDSfromTopoLeft(P3.DesignSections(nIndexDS), P3, -1)
                            Project3D_Deep.GenerateSurfacePointsDSfromTopoRight(P3.DesignSections(nIndexDS), P3, 0)

                            ' Only the first surcharge is re-fitted to the new surface, and only
                            ' when it is not on the wall.
                            If P3.DesignSections(nIndexDS).Surcharges.Count > 0 Then
                                If Not P3.DesignSections(nIndexDS).Surcharges(0).IsOnWall Then
                                    ModMain.AdjustSurfaceSurcharge(P3.DesignSections(nIndexDS).Surcharges(0), P3.DesignSections(nIndexDS))
                                End If
                            End If

                        End If
                        If nIndexDS >= 0 Then

                            ' Requires the design section to have at least as many wall supports
                            ' as there are tags.
                            AssignToBracingListsDSandSupport(P3.DesignSections(nIndexDS), nIndexDS, listSegSupportStrings, WSEG)
                            ' The walers and anchors read their supports from the perimeter's section.
                            WP.DS_Index = nIndexDS
                            ' n_CANTILEVER_TO_ESTABLISH_STAGING is passed as the stage count,
                            ' matching the Zuser table built above.
                            AddAnchors3DtoBracingLinesAndWallItems(listSegSupportStrings, P3, n_CANTILEVER_TO_ESTABLISH_STAGING, WSEGx, WSEG, AnchorGenerationMode, WP, WP_Index, nIND_WSEG, VanchorListTMP)
                            If listSegSupportStrings.Count > 0 Then
                                ' Starts as the wall's Top minus L and then becomes the final
                                ' excavation surface minus that value. Example: Top 100, L 40 and
                                ' final surface 70 give 10, so an item with ground 100 and
                                ' excavation 70 gets height 40.
                                Dim SupportsWidth = P3.DesignSections(nIndexDS).Staging(0).MyWall.Top - P3.DesignSections(nIndexDS).Staging(0).MyWall.L
                                ' The stage count is used as the index of the last stage in S.
                                Dim nIND As Integer = P3.DesignSections(nIndexDS).GetNumberOfStages
                                Dim EL_EXC_GENERAL = P3.DesignSections(nIndexDS).Staging(0).S(nIND).GetSurfaceELright

                                SupportsWidth = EL_EXC_GENERAL - SupportsWidth
                                ' When i2 is negative only item i1 has its height changed.
                                If i1 <= nID_MAX And i2 <= nID_MAX Then
                                    For kk = i1 To Math.Max(i1, i2)
                                        WSEGx.ItemList(kk).Dimension.z = SOE_SECS(kk).EL_GROUND - SOE_SECS(kk).EL_EXC + SupportsWidth
                                    Next
                                End If
                            End If

                        End If
                    End If


                Next

                ' Once all runs are done, bracing-line coordinates are reset and the Dx items are
                ' written back before the segment is queued.
                WSEG.ResetBracingLineCoordinates(P3)
                WSEG.Items.ItemList = DeepExLink.Utilities.XML.CloneThroughSerialization(WSEGx.ItemList)
                SegsTmp.Add(WSEG)

            Next

            If SegsTmp IsNot Nothing Then
                ' All processed segments are pushed to the model in one call, then supports are
                ' refreshed.
                P3.UpdateWallSegmentsInModel(SegsTmp, WP, P3)
                P3.UpdateSupportsInModel(False)

            End If

            ' Only mode-1 anchors and wale fallbacks land in this list; the other mode adds
            ' anchors straight to P3.Anchors3D.
            If VanchorListTMP.Count > 0 Then

                P3.Anchors3D.AddRange(VanchorListTMP)
                P3.UpdateSupportsInModel(False)


            End If

        End Sub

        ''' <summary>
        ''' Creates one two-point horizontal bracing line per support elevation, from (x1, el) to
        ''' (x2, el), numbered from 1. Each line's tag comes from P3.CounterNextBracingLine and the
        ''' line is added to ws. An empty SUP_EL returns an empty list.
        ''' </summary>
        Public Shared Function GenerateBracingLinesForSegmentSOE(ByRef x1 As Double, ByRef x2 As Double, ByRef SEC As SOEsectionTemporary, ByRef ws As MOD_WallPerimeters.WallSegment, ByRef P3 As Project3D_Deep) As List(Of String)

            Dim SupportsLevel As Integer

            Dim listStrings As New List(Of String)
            For Each elevation In SEC.SUP_EL
                SupportsLevel = SupportsLevel + 1
                Dim BL As New MOD_BracingLine3D.BracingLine3D
                BL.SetTag(P3.CounterNextBracingLine, False)
                ' Name format is "LEV. n, EL:elev, x1= a" followed by "to x2= b", with values
                ' rounded to 3 decimals.
                BL.Name = "LEV. " & SupportsLevel & ", EL:" & Math.Round(elevation, 3) & ", x1= " & Math.Round(x1, 3) & "to x2= " & Math.Round(x2, 3)
                BL.PT.Add(New MOD_Draw2DPlan.NODE With {
                            .X = x1,
                            .Z = elevation
                            })
                BL.PT.Add(New MOD_Draw2DPlan.NODE With {
                            .X = x2,
                            .Z = elevation
                            })
                listStrings.Add(BL.Tag)
                ws.AddBracingLine(P3, BL, True)
            Next
            Return listStrings
        End Function
        ''' <summary>
        ''' Returns the first design section that is not linked to another and whose wall support
        ''' elevations match SOE's within ELTOL. Sections whose support list is Nothing are skipped,
        ''' and -1 means none matched.
        ''' </summary>
        Public Shared Function MatchSoeSectionToDS(ByRef DSL As MOD_DesignSectionClass.DesignSection(), ByRef SOE As SOEsectionTemporary, ByRef ELTOL As Double) As Integer
            For nDS = 0 To DSL.GetUpperBound(0)
                If Not DSL(nDS).LinkToDesignSection Then
                    Dim ZERO As Integer = 0
                    Dim ListSPindex = DSL(nDS).ListOfSupportsAtWallWithoutStages(ZERO, True)
                    If ListSPindex IsNot Nothing Then
                        Dim SupportElevations As New List(Of Double)
                        For Each nSP In ListSPindex
                            SupportElevations.Add(DSL(nDS).Supports(nSP).Z)
                        Next
                        If SOE.SupportElevationsMatchWithinTolerance(SupportElevations, ELTOL) Then Return nDS
                    End If
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Adds to each tagged bracing line a loading pattern pointing at DS and its j-th wall
        ''' support. L1 is 0 and L2 is the plan distance between the line's first and last points.
        ''' </summary>
        Public Shared Sub AssignToBracingListsDSandSupport(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef DS_Index As Integer, ByRef vTags As List(Of String), ByRef ws As MOD_WallPerimeters.WallSegment)
            Dim DSO As MOD_BracingLine3D.BracingLine3D
            Dim ZERO As Integer = 0
            Dim ListSPindex = DS.ListOfSupportsAtWallWithoutStages(ZERO, True)
            ' j advances even when a tag is not found, so tag j stays paired with support j.
            For j = 0 To vTags.Count - 1
                Dim BL = ws.ReturnMathingBracingLine(vTags(j))
                DSO = BL

                If DSO IsNot Nothing Then

                    Dim LoadingPatternDSO As New MOD_BracingLine3D.WaleLoadingPatternClass
                    LoadingPatternDSO.DSindex = DS_Index
                    LoadingPatternDSO.SPindex = ListSPindex(j)
                    LoadingPatternDSO.L1 = 0.0
                    Dim iLength = DSO.PT.Count - 1
                    ' Example: end points at x 2 and 14 on the same line give L2 = 12.
                    LoadingPatternDSO.L2 = Mod_Math.Node_DistancePlan(DSO.PT(0), DSO.PT(iLength))

                    DSO.LoadingPatterns.Add(LoadingPatternDSO)


                End If
            Next
        End Sub
        ''' <summary>
        ''' In mode 1, coordinates are reset first and each line gets wale segments and anchors
        ''' collected in A3. Any other mode adds plain anchors per item. Line j uses stage (j+1)×2
        ''' (2, 4, 6…), the same index Zuser gives support j.
        ''' </summary>
        Public Shared Sub AddAnchors3DtoBracingLinesAndWallItems(ByRef vTags As List(Of String), ByRef P3 As Project3D_Deep, ByRef nSTmax As Integer, ByRef wsegx As DeepExLink.WallSegmentDx, ByRef ws As MOD_WallPerimeters.WallSegment, ByRef GenAnchMode As Integer, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef WP_Index As Integer, ByRef WSEG_Index As Integer, ByRef A3 As List(Of MOD_Anchors3D.Anchor3D))
            Select Case GenAnchMode
                Case 1
                    ws.ResetBracingLineCoordinates(P3)
                    For j = 0 To vTags.Count - 1
                        Dim DSO As MOD_BracingLine3D.BracingLine3D
                        Dim BL = ws.ReturnMathingBracingLine(vTags(j))
                        DSO = BL
                        If DSO IsNot Nothing Then
                            AddWaleSegmentsAndAnchors3DtoBracingLineAndWallItems(DSO, P3, wsegx, ws, nSTmax, (j + 1) * 2, WP, WP_Index, WSEG_Index, A3, 2)
                        End If
                    Next
                    Exit Sub
            End Select
            For j = 0 To vTags.Count - 1
                Dim DSO As MOD_BracingLine3D.BracingLine3D
                Dim BL = ws.ReturnMathingBracingLine(vTags(j))
                DSO = BL
                If DSO IsNot Nothing Then
                    AddAnchors3DtoBracingLineAndWallItems(DSO, P3, wsegx, nSTmax, (j + 1) * 2)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Adds one anchor for each wall item whose local x lies within the line's end x values,
        ''' inclusive, offset by its distance from the line start. Lines with fewer than two points
        ''' are ignored.
        ''' </summary>
        Public Shared Sub AddAnchors3DtoBracingLineAndWallItems(ByRef b As MOD_BracingLine3D.BracingLine3D, ByRef P3 As Project3D_Deep, ByRef wsegx As DeepExLink.WallSegmentDx, ByRef nST As Integer, ByRef CurrentStg As Integer)

            If b.PT Is Nothing Then Exit Sub
            If b.PT.Count <= 1 Then Exit Sub
            Dim x1 = b.PT(0).X
            Dim x2 = b.PT(b.PT.Count - 1).X

            For Each wItem In wsegx.ItemList
                If wItem.Transform.Position.x >= x1 And wItem.Transform.Position.x <= x2 Then

                    Dim DX As Double = wItem.Transform.Position.x - x1
                    Project3D_Utilities.GroundAnchor.AddGroundAnchorOnBracingLine(P3.Anchors3D, b, DX, nST, CurrentStg, P3, "")

                End If
            Next


        End Sub
        ''' <summary>
        ''' Only nAnchorStep = 2 does anything; other values leave the line unchanged.
        ''' </summary>
        Public Shared Sub AddWaleSegmentsAndAnchors3DtoBracingLineAndWallItems(ByRef b As MOD_BracingLine3D.BracingLine3D, ByRef P3 As Project3D_Deep, ByRef wsegx As DeepExLink.WallSegmentDx, ByRef wseg As MOD_WallPerimeters.WallSegment, ByRef nST As Integer, ByRef CurrentStg As Integer, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef WP_Index As Integer, ByRef WSEG_Indx As Integer, ByRef A3 As List(Of MOD_Anchors3D.Anchor3D), Optional nAnchorStep As Integer = 2)

            If b.PT Is Nothing Then Exit Sub
            If b.PT.Count <= 1 Then Exit Sub
            Dim x1 = b.PT(0).X
            Dim x2 = b.PT(b.PT.Count - 1).X
            Dim DX As Double
            Select Case nAnchorStep
                Case 2
                    Dim SpacingsX As New List(Of Double)
                    Dim SpacingsItemX As New List(Of Double)
                    ' SpacingsX keeps absolute item x values and SpacingsItemX keeps offsets from
                    ' the line start.
                    For Each wItem In wsegx.ItemList
                        If wItem.Transform.Position.x >= x1 And wItem.Transform.Position.x <= x2 Then

                            DX = wItem.Transform.Position.x - x1
                            SpacingsX.Add(wItem.Transform.Position.x)
                            SpacingsItemX.Add(DX)
                        End If
                    Next
                    ' Wall width defaults to the wall section's W. For WallType 0, pile types 1, 2
                    ' and 4 use flange width × ConvDX, and type 3 uses twice the flange width plus
                    ' ChannelOffset.
                    Dim nIND_DS As Integer = wseg.GetDSindex(WP)
                    Dim WALL_SECTION = P3.WallSections(P3.DesignSections(nIND_DS).Staging(0).MyWall.MyWallIndex)
                    Dim WallL As Double = WALL_SECTION.W
                    Select Case WALL_SECTION.WallType
                        Case 0
                            Select Case WALL_SECTION.PileType
                                Case 1, 2, 4
                                    WallL = WALL_SECTION.Beam.bf * P3.GeneralInfo.ConvDX
                                Case 3
                                    WallL = (2 * WALL_SECTION.Beam.bf + WALL_SECTION.ChannelOffset) * P3.GeneralInfo.ConvDX
                            End Select

                    End Select

                    ' Pairs items into wale segments, stepping by 2; a lone leftover item is
                    ' merged into the last wale. Example with 5 items: (0,1), then (2,3) is
                    ' widened to (2,4). Each wale runs from item ii's offset to item ii2's offset
                    ' plus WallL.
                    If SpacingsX.Count > 1 Then
                        'Consider first 
                        Dim nIND_MAX As Integer = SpacingsX.Count - 1
                        Dim ii2 As Integer
                        For ii = 0 To nIND_MAX - 1 Step 2

                            ii2 = ii + 1
                            If ii2 = nIND_MAX - 1 Then ii2 = nIND_MAX
                            Dim oWaleSeg As MOD_Wales3D.WaleSegment = Project3D_Utilities.WaleSegmentToBracingLine.CreateWaleSegmentToBracingLine(P3, b, wseg, SpacingsItemX(ii), SpacingsItemX(ii2) + WallL, WP_Index, WSEG_Indx, nST, CurrentStg, 0, True)

                            ' The name uses the count before the add, so wales are numbered W1,
                            ' W2… in order.
                            oWaleSeg.Name = "W" & P3.WaleSegments.Count + 1
                            P3.WaleSegments.Add(oWaleSeg)
                            P3.UpdateWaleSegmentsInModel()
                            Dim IND_WALE_SEG As Integer = P3.WaleSegments.Count - 1

                            'Add  ground anchor
                            Dim DX_ANCHOR As Double 'Relatively to walesegment
                            ' Two-item wale: one anchor at mid-length. Example: offsets 0 and 2.5
                            ' with WallL 0.5 give DX_ANCHOR 1.5.
                            If ii2 - ii = 1 Then
                                DX_ANCHOR = 0.5 * (SpacingsItemX(ii2) - SpacingsItemX(ii) + WallL)
                                Project3D_Utilities.GroundAnchor.AddGroundAnchorToWaleSegmentOnBracingLine(A3, P3, b,
                                                                                                           CurrentStg, nST, P3.WaleSegments(IND_WALE_SEG),
                                                                                                           IND_WALE_SEG, DX_ANCHOR)
                            Else
                                ' Three-item wale: one anchor between each adjacent pair, measured
                                ' from the first item. Example: x = 10, 12, 14 with WallL 0.4 give
                                ' 1.2 and 3.2.
                                For i1 = ii To ii2 - 1
                                    DX_ANCHOR = 0.5 * (SpacingsX(i1 + 1) + SpacingsX(i1) + WallL) - SpacingsX(ii)

                                    Project3D_Utilities.GroundAnchor.AddGroundAnchorToWaleSegmentOnBracingLine(A3, P3, b,
                                                                                                           CurrentStg, nST, P3.WaleSegments(IND_WALE_SEG),
                                                                                                           IND_WALE_SEG, DX_ANCHOR)

                                Next
                            End If


                        Next


                    Else
                        'STANDARD - BRACING ONLY
                        Project3D_Utilities.GroundAnchor.AddGroundAnchorOnBracingLine(A3, b, DX, nST, CurrentStg, P3, "")
                    End If


            End Select

        End Sub
        ''' <summary>
        ''' Two passes over runs of matching sections. The first resets each run's excavation from
        ''' its highest ground, e.g. EL_MAX 100, CANT_EXC_MAX 12, D_STEP 3 give excavation 88 and
        ''' cantilever value 91. It then drops a top support within 2×D_STEP of ground. The second
        ''' pass evens out supports in runs with more than one support, using matches recomputed
        ''' after the first pass.
        ''' </summary>
        Public Shared Sub ExamineSimilarSoeSections(ByRef SOE_SECS As List(Of SOEsectionTemporary), ByRef CANT_EXC_MAX As Double, ByRef D_STEP As Double)
            Dim i1, i2 As Integer
            Dim EL_MAX As Double
            Dim CANT_EXC_this As Double
            Dim EL_EXC_this As Double

            For j = 0 To SOE_SECS.Count - 1
                If SOE_SECS(j).SUP_EL.Count <= 0 Then Continue For
                i1 = j
                i2 = SOEsectionTemporary.ReturnMatchingIndex(SOE_SECS, i1)
                If i2 > i1 Then
                    ' Moving j to i2 makes the next iteration start after the run.
                    j = i2

                Else
                    i2 = i1
                End If

                EL_MAX = SOEsectionTemporary.ReturnSectionMaxGroundEL(SOE_SECS, i1, i2)
                CANT_EXC_this = EL_MAX - CANT_EXC_MAX + D_STEP
                EL_EXC_this = EL_MAX - CANT_EXC_MAX
                For ii = i1 To i2
                    SOE_SECS(ii).AdjustForActualGroundElev(EL_EXC_this, CANT_EXC_this, D_STEP, CANT_EXC_MAX)
                Next
                RemoveSupportsCloseToTop(SOE_SECS:=SOE_SECS, i1:=i1, i2:=i2, D_REMOVE:=D_STEP * 2)


            Next

            For j = 0 To SOE_SECS.Count - 1
                If SOE_SECS(j).SUP_EL.Count <= 1 Then Continue For
                i1 = j
                i2 = SOEsectionTemporary.ReturnMatchingIndex(SOE_SECS, i1)
                If i2 > i1 Then
                    j = i2
                Else
                    i2 = i1
                End If
                For ii = i1 To i2
                    SOE_SECS(ii).EvenOutSupportElevations(D_STEP)

                Next


            Next

        End Sub
        ''' <summary>
        ''' Checks only the first support of each section, removing at most one per call. SUP_EL and
        ''' SUP_ELEXC are removed together so they stay index-aligned. Example: ground 100 and
        ''' D_REMOVE 6 remove 95 but keep 94, because the test is strictly greater.
        ''' </summary>
        Public Shared Sub RemoveSupportsCloseToTop(ByRef SOE_SECS As List(Of SOEsectionTemporary), ByRef i1 As Integer, ByRef i2 As Integer, ByRef D_REMOVE As Double)

            For i = i1 To i2
                If SOE_SECS(i).SUP_EL.Count <= 0 Then Continue For
                If SOE_SECS(i).SUP_EL(0) > SOE_SECS(i).EL_GROUND - D_REMOVE Then
                    SOE_SECS(i).SUP_EL.RemoveAt(0)
                    SOE_SECS(i).SUP_ELEXC.RemoveAt(0)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Builds the DTM once from the first surface and moves every design section onto it. Exits
        ''' early when the surfaces, their topo points or the point list are Nothing.
        ''' </summary>
        Public Shared Sub MoveDesignSectionsForTopoGround(ByRef P3 As Project3D_Deep)

            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub
            Dim TOPOgrid As CalnotoCadMark2.Dtm.sDtm = P3.Surfaces3D(0).GetDtm
            For Each DS In P3.DesignSections
                MoveDesignSectionForTopoGround(DS, TOPOgrid, P3)
            Next
        End Sub

    End Class

End Module
