' Merges another deep-excavation project into this one and fits ground elevations to the DTM of
' the first 3D surface. The merge handles each catalog in turn: soils, borings, materials,
' tiebacks, struts, wall sections and wale sections. For each one it builds a list that maps the
' other project's index to this project's index, reusing matching entries and appending the rest.
' It then copies design sections and rewrites their references through those lists. The topo
' routines find the DTM triangle under a plan point and interpolate its elevation onto perimeter
' nodes, wall items or section surface points, and the elevation view range is snapped to
' multiples of TopoViewOptions.DV.
#Region "Imports"
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_Tiebacks
Imports VALRANO.MOD_Struts
Imports VALRANO.MOD_Wales
Imports VALRANO.MODsoils
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_Materials
Imports VALRANO.MODsoils5
Imports GeoLib.Shapes
Imports GeoLib.MathFunctions
Imports VALRANO.calnotoCad
Imports GeoLib.Primitives3D
Imports VALRANO.MOD_DesignSections
Imports netDxf
Imports netDxf.Entities
Imports GeoLib
Imports VALRANO.ModMain
Imports System.Reflection
Imports VALRANO.MODDxfClass
Imports VALRANO.calnotoCad.Dtm
Imports DeepExLink.Utilities
Imports System.Math
Imports VALRANO.OmniProjectClass
Imports Newtonsoft.Json
Imports DeepExLink
Imports FieldIndexesDx = DeepExLink.FieldIndexes
Imports System.Xml.Serialization
Imports CalnotoCadMark2.Dtm.sExternalTriangulators
Imports CalnotoCadMark2.TriangleWrapper
Imports VALRANO.MOD_Surfaces3D
Imports VALRANO.MOD_Draw2DPlan
#End Region
Partial Module MOD_3D_Project
#Region "Global Structures"
    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Order matters because each index map must be complete before it is used. Soils come
        ''' before borings, rebar steel before tiebacks, steel before struts, and all maps are built
        ''' before design sections are copied. Existing entries of this project keep their indices,
        ''' and new ones are only appended at the end.
        ''' </summary>
        Public Sub MergeOtherProject2D(ByRef P As Project3D_Deep)
            'This Routine Merges Project P into THIS---> This the End Project
            '-----------------------------------------------------------------------
            'Soil
            Dim SoilsMerged As New List(Of Integer)
            ' Soil_indx(k) is this project's index for P's soil k. Example: this project has soils
            ' 0..3, P soil 1 matches soil 2 and P soil 2 matches nothing, so Soil_indx becomes [0,
            ' 2, 4] and a new soil 4 is appended.
            Dim Soil_indx As New List(Of Integer)
            Dim SoilIndx As Integer
            Dim LastSoilIndx As Integer = Soils.GetUpperBound(0) '0 Plug.... so starting index is 1
            ' Soil 0 of P maps onto this project's soil 0, so Soil_indx is indexed by P's soil index.
            Soil_indx.Add(0)
            'find all soil Matches
            For i = 1 To P.Soils.GetUpperBound(0)
                SoilsMerged.Add(i)
                SoilIndx = SoilMatchingIndex(P.Soils(i))
                If SoilIndx >= 0 Then
                    Soil_indx.Add(SoilIndx)
                Else
                    ' Each unmatched soil grows the array by one slot and is copied from P into a
                    ' fresh Soil.
                    LastSoilIndx += 1
                    Soil_indx.Add(LastSoilIndx)
                    'New Soil
                    ReDim Preserve Soils(LastSoilIndx)
                    Soils(LastSoilIndx) = New Soil
                    P.Soils(i).CopyTo(Soils(LastSoilIndx), False)

                End If
            Next

            'Merge All Borings
            Dim BorM As New List(Of Integer)

            ' Borings are never matched. Every P boring from index 1 is copied and appended, and
            ' BorM records where it landed, while BorM(0) = 0 keeps boring 0 shared like soil 0.
            Dim lastBoring_Indx As Integer = Borings.Count - 1
            BorM.Add(0)
            Dim NewB As Boring

            For i = 1 To P.Borings.Count - 1
                NewB = New Boring(False)
                With P.Borings(i)
                    Dim rel As Boolean = False
                    Dim al As Boolean = False
                    .CopyTo(NewB, rel, al)
                    ' Layer soil references are rewritten through Soil_indx, which is why soils
                    ' are merged first; the loop starts at layer 1.
                    For j = 1 To NewB.MyLayers.Count - 1
                        NewB.MyLayers(j).LayerIndx = Soil_indx(NewB.MyLayers(j).LayerIndx)
                    Next


                End With
                Borings.Add(NewB)
                lastBoring_Indx += 1
                BorM.Add(lastBoring_Indx)
            Next



            'Concrete
            Dim ConcM As New List(Of Integer)
            ' Materials have no plug at index 0, so every P material, including index 0, is
            ' matched or appended. ConcM, SteelM and SteelRM map P's material index to this
            ' project's index.
            Dim ConcreteLast As Integer = Concrete.GetUpperBound(0)
            For i = 0 To P.Concrete.GetUpperBound(0)
                SoilIndx = MaterialMatchingIndex(P.Concrete(i), Concrete)
                If SoilIndx >= 0 Then
                    ConcM.Add(SoilIndx)
                Else
                    ConcreteLast += 1
                    ReDim Preserve Concrete(ConcreteLast)
                    Copy_Material(P.Concrete(i), Concrete(ConcreteLast))
                    ConcM.Add(ConcreteLast)
                End If
            Next

            'Steel
            Dim SteelM As New List(Of Integer)
            Dim SteelLast As Integer = Steel.GetUpperBound(0)
            For i = 0 To P.Steel.GetUpperBound(0)
                SoilIndx = MaterialMatchingIndex(P.Steel(i), Steel)
                If SoilIndx >= 0 Then
                    SteelM.Add(SoilIndx)
                Else
                    SteelLast += 1

                    ReDim Preserve Steel(SteelLast)
                    Copy_Material(P.Steel(i), Steel(SteelLast))
                    SteelM.Add(SteelLast)
                End If
            Next

            'RebarSteel
            Dim SteelRM As New List(Of Integer)
            Dim SteelRLast As Integer = RebarSteel.GetUpperBound(0)
            For i = 0 To P.RebarSteel.GetUpperBound(0)
                SoilIndx = MaterialMatchingIndex(P.RebarSteel(i), RebarSteel)
                If SoilIndx >= 0 Then
                    SteelRM.Add(SoilIndx)
                Else
                    SteelRLast += 1

                    ReDim Preserve RebarSteel(SteelRLast)
                    Copy_Material(P.RebarSteel(i), RebarSteel(SteelRLast))
                    SteelRM.Add(SteelRLast)
                End If
            Next


            'Tieback
            Dim TBackM As New List(Of Integer)
            Dim TBackLast As Integer = Tiebacks.GetUpperBound(0)
            For i = 0 To P.Tiebacks.GetUpperBound(0)
                ' SoilIndx is reused as a general match result. A new tieback is taken from P and
                ' then has its rebar material index moved into this project's numbering through
                ' SteelRM.
                SoilIndx = TiebackMatchingIndex(P.Tiebacks(i), Tiebacks)
                If SoilIndx >= 0 Then
                    TBackM.Add(SoilIndx)
                Else
                    TBackLast += 1
                    ReDim Preserve Tiebacks(TBackLast)
                    Tiebacks(TBackLast) = P.Tiebacks(i)
                    Tiebacks(TBackLast).RebarMatIndex = SteelRM(Tiebacks(TBackLast).RebarMatIndex)
                    TBackM.Add(TBackLast)

                End If
            Next


            'Struts
            Dim StrutM As New List(Of Integer)
            Dim StrutsLast As Integer = Struts.GetUpperBound(0)
            For i = 0 To P.Struts.GetUpperBound(0)
                SoilIndx = StrutMatchingIndex(P.Struts(i), Struts)
                If SoilIndx >= 0 Then
                    StrutM.Add(SoilIndx)
                Else
                    StrutsLast += 1
                    ReDim Preserve Struts(StrutsLast)
                    Struts(StrutsLast) = P.Struts(i)
                    ' Struts reference steel, so the SteelM map built above is applied here.
                    Struts(StrutsLast).SteelMatIndex = SteelM(Struts(StrutsLast).SteelMatIndex)
                    StrutM.Add(StrutsLast)
                End If
            Next


            'WallSections
            Dim WallSecM As New List(Of Integer)
            Dim WallSecLast As Integer = WallSections.GetUpperBound(0)
            For i = 0 To P.WallSections.GetUpperBound(0)
                SoilIndx = WallSectionMatchingIndex(P.WallSections(i), WallSections)
                If SoilIndx >= 0 Then
                    WallSecM.Add(SoilIndx)
                Else
                    WallSecLast += 1
                    ReDim Preserve WallSections(WallSecLast)
                    CopyWallSection(P.WallSections(i), WallSections(WallSecLast), True, True, False)
                    ' After copying, the appended wall section receives a new tag from
                    ' Project3D.SetNextWallSectionTag.
                    WallSections(WallSecLast).Tag = Project3D.SetNextWallSectionTag()
                    WallSecM.Add(WallSecLast)
                End If

            Next

            'WaleSections
            Dim WaleSecM As New List(Of Integer)
            Dim WaleSecLast As Integer = WaleSections.GetUpperBound(0)
            For i = 0 To P.WaleSections.GetUpperBound(0)
                SoilIndx = WaleSectionMatchingIndex(P.WaleSections(i), WaleSections)
                If SoilIndx >= 0 Then
                    WaleSecM.Add(SoilIndx)
                Else
                    WaleSecLast += 1
                    ReDim Preserve WaleSections(WaleSecLast)
                    WaleSection_Copy(P.WaleSections(i), WaleSections(WaleSecLast))
                    WaleSecM.Add(WaleSecLast)
                End If

            Next


            ' CurrentCount is this project's last design section index before merging, and it is
            ' the offset applied to link indices below.
            Dim CurrentCount As Integer = DesignSections.GetUpperBound(0)
            Dim LastIndx As Integer = CurrentCount

            'Design Sections
            For i = 0 To P.DesignSections.GetUpperBound(0)

                '1)When copying design sections the wall index of stages is always referred to the projects's walls NOT the canvas walls'
                Dim New_Des As New DesignSection
                ' The first copy is made with P as the owning project, so stage wall indices
                ' resolve against P's walls; the final copy below uses Me.
                P.DesignSections(i).Copy_DesignSection(New_Des, True, True, True, True, True, True, True, True, True, True, False, True, True, P)
                New_Des.BoringIndex = BorM(New_Des.BoringIndex)
                ' A negative LinkIndex means no link and is left unchanged. P's section k lands at
                ' CurrentCount + 1 + k.
                If New_Des.LinkIndex >= 0 Then
                    ' Example: this project has sections 0..4, so CurrentCount = 4, and a link to
                    ' P's section 1 becomes 6, which is where that section lands.
                    New_Des.LinkIndex += CurrentCount + 1
                End If
                Dim SC As Integer = New_Des.GetNumberOfWalls
                ' GetNumberOfWalls is used as an upper bound, so stages 0 through SC inclusive are
                ' remapped.
                For j = 0 To SC
                    New_Des.Staging(j).MyWall.MyWallIndex = WallSecM(New_Des.Staging(j).MyWall.MyWallIndex)
                Next

                'WallElements

                For Each WE In New_Des.WallElements
                    Dim UB As Integer = WE.WallProperty.GetUpperBound(0)
                    For k = 0 To UB
                        ' Wall element properties hold wall section indices of P and are remapped
                        ' through WallSecM.
                        WE.WallProperty(k) = WallSecM(WE.WallProperty(k))
                    Next
                Next

                'LayerLines
                For Each ly In New_Des.LayerLines
                    ' Layer lines carry soil indices and are remapped the same way as boring
                    ' layers.
                    ly.Index = Soil_indx(ly.Index)
                Next

                'Supports
                For Each sp In New_Des.Supports
                    ' Tieback supports use TBackM and types 1 and 2 use StrutM. Wale supports and
                    ' any other type keep their index.
                    Select Case sp.Type
                        Case MOD_Supports.SupportTYPE.TIEBACK
                            sp.Index = TBackM(sp.Index)
                        Case 1, 2 'Strut or end strut
                            sp.Index = StrutM(sp.Index)

                        Case MOD_Supports.SupportTYPE.WALE
                    End Select

                Next

                'WaleBeams
                For Each wb In New_Des.WaleBeams
                    ' Wale beams point at wale sections and are remapped through WaleSecM.
                    wb.Index = WaleSecM(wb.Index)
                Next


                LastIndx += 1
                ReDim Preserve DesignSections(LastIndx)
                DesignSections(LastIndx) = New DesignSection
                ' The remapped section is copied again into a new slot, this time owned by this
                ' project, so the stored section is produced by Copy_DesignSection rather than
                ' being New_Des itself.
                New_Des.Copy_DesignSection(DesignSections(LastIndx), True, True, True, True, True, True, True, True, True, True, False, True, True, Me)

            Next


        End Sub

        ''' <summary>
        ''' Scans linearly from index 1, skipping the plug at 0, and returns the first soil for
        ''' which MatchesSoil is true. It returns -1 when none matches, which the merge treats as a
        ''' signal to append a new soil.
        ''' </summary>
        Public Function SoilMatchingIndex(ByRef SL As Soil) As Integer
            Dim L As Integer = Soils.GetUpperBound(0)

            For i = 1 To L
                If Soils(i).MatchesSoil(SL) Then
                    Return i
                End If
            Next


            Return -1

        End Function

        ''' <summary>
        ''' Sets the elevation display range of TopoViewOptions from the first surface's topo
        ''' points. The first point's z seeds both MaxEL and MinEL and is passed to
        ''' SetMaxTopoPointEL and SetMinTopoPointEL. With no points, the previous MaxEL and MinEL
        ''' are passed instead.
        ''' </summary>
        Public Sub GenerateInitialSurfaceDTM()

            If Surfaces3D.Count < 1 Then Exit Sub
            If Surfaces3D(0).TopoPoints IsNot Nothing Then
                If Surfaces3D(0).TopoPoints.Points IsNot Nothing Then
                    If Surfaces3D(0).TopoPoints.Points.Count > 0 Then
                        Me.TopoViewOptions.MaxEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), sVector3).z
                        Me.TopoViewOptions.MinEL = Me.TopoViewOptions.MaxEL
                    End If
                End If
            End If
            Me.Surfaces3D(0).SetMaxTopoPointEL(Me.TopoViewOptions.MaxEL)
            Me.Surfaces3D(0).SetMinTopoPointEL(Me.TopoViewOptions.MinEL)
            ' MinEL is floored to a multiple of DV, and MaxEL is raised to the next multiple
            ' strictly above it; Int floors toward negative infinity. Example with DV = 5: MinEL
            ' 12.3 gives 10, MinEL -3.2 gives -5, MaxEL 47.2 gives 50, and MaxEL exactly 45 also
            ' gives 50.
            Me.TopoViewOptions.MinEL = Int(Me.TopoViewOptions.MinEL / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
            Me.TopoViewOptions.MaxEL = Int((Me.TopoViewOptions.MaxEL + Me.TopoViewOptions.DV) / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
            ' Keeps a nonzero display span of 5 when the rounded limits coincide.
            If Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL Then Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL + 5

        End Sub
        ''' <summary>
        ''' Returns without change when there is no surface or no topo point set. Otherwise it
        ''' builds SurfaceDtm of the first surface with TriangulatePointGrid, passing gridRowPoints
        ''' unchanged, then sets up the same view range as GenerateInitialSurfaceDTM.
        ''' </summary>
        Public Sub GenerateInitialSurfaceDTMGrid(ByRef gridRowPoints As Integer)
            If Me.Surfaces3D Is Nothing Then Exit Sub
            If Me.Surfaces3D.Count < 1 Then Exit Sub
            If Me.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            Me.Surfaces3D(0).SurfaceDtm = Dtm.sExternalTriangulators.TriangulatePointGrid(Me.Surfaces3D(0).TopoPoints.Points, gridRowPoints)

            If Me.Surfaces3D(0).TopoPoints IsNot Nothing Then
                If Me.Surfaces3D(0).TopoPoints.Points IsNot Nothing Then
                    If Me.Surfaces3D(0).TopoPoints.Points.Count > 0 Then
                        Me.TopoViewOptions.MaxEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), sVector3).z
                        Me.TopoViewOptions.MinEL = Me.TopoViewOptions.MaxEL
                    End If
                End If
            End If
            Me.Surfaces3D(0).SetMaxTopoPointEL(Me.TopoViewOptions.MaxEL)
            Me.Surfaces3D(0).SetMinTopoPointEL(Me.TopoViewOptions.MinEL)
            Me.TopoViewOptions.MinEL = Int(Me.TopoViewOptions.MinEL / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
            Me.TopoViewOptions.MaxEL = Int((Me.TopoViewOptions.MaxEL + Me.TopoViewOptions.DV) / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
            If Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL Then Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL + 5

        End Sub
        ''' <summary>
        ''' Drapes a perimeter onto the topo DTM. For each perimeter entry, IsVAR(i) decides whether
        ''' N1(i) indexes NODES or NODES_VAR. The node's plan X and Y are matched against DTM
        ''' triangles within VertexSearchRange, and if one is found, Z is interpolated inside the
        ''' first returned triangle. Nodes with no triangle keep their elevation.
        ''' </summary>
        Public Shared Sub AdjustPerimeterElevationsForTopo(ByRef P As MOD_Perimeters3D.Perimeter3D, ByRef P3 As Project3D_Deep)

            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub

            Dim C_Topo As sDtm = New sDtm

            C_Topo = P3.Surfaces3D(0).GetDtm
            Dim Np As Integer
            Dim ND As Integer
            Np = P.N1.GetUpperBound(0)

            For i = 0 To Np
                ND = P.N1(i)
                If Not P.IsVAR(i) Then
                    Dim vt As New sDtmVertexL
                    vt.x = P3.NODES(ND).X
                    vt.y = P3.NODES(ND).Y
                    With vt
                        Dim tlist As List(Of sDtmTriangleL) = C_Topo.FindTriangleContainingPointInRange(vt, True, C_Topo.VertexSearchRange)
                        If tlist IsNot Nothing Then
                            If tlist.Count > 0 Then
                                P3.NODES(ND).Z = C_Topo.InterpolatePointElevationInTriangle(vt.x, vt.y, tlist(0).id)

                            End If
                        End If
                    End With

                Else
                    Dim vt As New sDtmVertexL
                    vt.x = P3.NODES_VAR(ND).X
                    vt.y = P3.NODES_VAR(ND).Y
                    With vt
                        Dim tlist As List(Of sDtmTriangleL) = C_Topo.FindTriangleContainingPointInRange(vt, True, C_Topo.VertexSearchRange)
                        If tlist IsNot Nothing Then
                            If tlist.Count > 0 Then
                                ' Only the first entry of a variable node's Z array is set.
                                P3.NODES_VAR(ND).Z(0) = C_Topo.InterpolatePointElevationInTriangle(vt.x, vt.y, tlist(0).id)

                            End If
                        End If
                    End With

                End If
            Next


        End Sub

        ''' <summary>
        ''' Item positions are local to each segment's transform. Each item's local x and y are
        ''' taken to world coordinates to query the DTM. The ground elevation is stored relative to
        ''' the segment's own z, rounded to 3 decimals, and useAbsoluteElevation is cleared.
        ''' Example: ground at 102.3474 under an item of a segment at z 100 gives an item z of
        ''' 2.347.
        ''' </summary>
        Public Shared Sub AdjustWallPerimeterElevationsForTopo(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As Project3D_Deep)


            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub

            Dim C_Topo As sDtm = New sDtm

            C_Topo = P3.Surfaces3D(0).GetDtm

            Dim DXFp As WallSegmentDx

            For Each S In WP.SEGS
                ' Set before GetSegmentDx is called, so the segment object it returns reflects
                ' this setting.
                S.UseIndividualElements = True
                DXFp = S.GetSegmentDx(P3)
                If DXFp IsNot Nothing Then
                    For Each it In DXFp.ItemList
                        Dim zc As Double = DXFp.Transform.Position.z
                        Dim VW As DeepExLink.Vertex = DXFp.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = it.Transform.Position.x, .y = it.Transform.Position.y})
                        With VW
                            Dim vt As New sDtmVertexL
                            vt.x = VW.x
                            vt.y = VW.y
                            Dim tlist As List(Of sDtmTriangleL) = C_Topo.FindTriangleContainingPointInRange(vt, True, C_Topo.VertexSearchRange)
                            If tlist IsNot Nothing Then
                                If tlist.Count > 0 Then
                                    it.useAbsoluteElevation = False
                                    it.Transform.Position.z = C_Topo.InterpolatePointElevationInTriangle(vt.x, vt.y, tlist(0).id) - zc
                                    it.Transform.Position.z = Round(it.Transform.Position.z, 3)

                                End If
                            End If
                        End With
                    Next
                    ' The adjusted items reach the segment through an XML serialization round
                    ' trip, so S.Items holds its own list rather than DXFp's. The segment is then
                    ' passed to UpdateWallSegmentsInModel as a one-element list.
                    S.Items.ItemList = Utilities.XML.CloneThroughSerialization(Of List(Of WallItemDx))(DXFp.ItemList)
                    Dim LU As New List(Of WallSegment)
                    LU.Add(S)
                    P3.UpdateWallSegmentsInModel(LU, WP, P3)
                End If


            Next


        End Sub
        ''' <summary>
        ''' Applies the same per-item ground fit as AdjustWallPerimeterElevationsForTopo, for one
        ''' segment only. It works on the items of the object returned by GetSegmentDx, without the
        ''' flag change, the serialization copy or the model update.
        ''' </summary>
        Public Shared Sub AdjustWallSegmentElevationsForTopo(ByRef WS As WallSegment, ByRef P3 As Project3D_Deep)


            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub

            Dim C_Topo As sDtm = New sDtm

            C_Topo = P3.Surfaces3D(0).GetDtm
            Dim DXFp As WallSegmentDx = WS.GetSegmentDx(P3)
            If DXFp IsNot Nothing Then
                For Each it In DXFp.ItemList
                    Dim zc As Double = DXFp.Transform.Position.z
                    Dim VW As DeepExLink.Vertex = DXFp.TransformLocalCoordsToWorld(New DeepExLink.Vertex With {.x = it.Transform.Position.x, .y = it.Transform.Position.y})
                    With VW
                        Dim vt As New sDtmVertexL
                        vt.x = VW.x
                        vt.y = VW.y
                        Dim tlist As List(Of sDtmTriangleL) = C_Topo.FindTriangleContainingPointInRange(vt, True, C_Topo.VertexSearchRange)
                        If tlist IsNot Nothing Then
                            If tlist.Count > 0 Then
                                it.useAbsoluteElevation = False
                                it.Transform.Position.z = C_Topo.InterpolatePointElevationInTriangle(vt.x, vt.y, tlist(0).id) - zc
                                it.Transform.Position.z = Round(it.Transform.Position.z, 3)

                            End If
                        End If
                    End With
                Next

            End If


        End Sub

        ''' <summary>
        ''' Builds a design section's ground line from the topo DTM on the left side of the wall.
        ''' nd1 is the stage 0 wall position in plan. nd is found by passing the distance from the
        ''' section's left edge to the wall, and the angle AngleFromY + 180, to OffSetNode.
        ''' Elevations sampled between nd and nd1 become section points that replace the stage 0
        ''' surface, either for every stage or for a single one.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoLeft(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, Optional ByVal SelectStageNumber As Integer = -1)
            Dim nd, nd1 As NODE
            nd = New NODE
            nd1 = New NODE
            nd1.X = DS.Staging(0).MyWall.X
            nd1.Y = DS.Staging(0).MyWall.Y
            Dim DX As Double = DS.Staging(0).MyWall.X - DS.ProjectInfo.Left
            Dim AngD As Double = (180 + DS.AngleFromY)
            MOD_Draw2DPlan.Copy_Node3D(nd1, nd)
            OffSetNode(nd, DX, AngD, 0)
            ' Sampling step passed to GenerateTopoSectionPointElevationList: 1.5 in metric units,
            ' 5 in US units.
            Dim dv As Double = 1.5
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.US Then dv = 5
            Dim L As List(Of NODE) = MOD_3D_Project.Project3D_Deep.GenerateTopoSectionPointElevationList(nd, nd1, P3, dv)
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            Dim Lp As New List(Of Dpoint)
            Dim Pd As Dpoint
            Dim HH As Double
            Dim XX As Double
            For i = 0 To L.Count - 1
                ' Section X is the wall X minus the plan distance to the wall. Example: a wall at
                ' X 50 and a sample 48.5 from it gives X 1.5. Both coordinates are rounded to 3
                ' decimals.
                HH = Node_DistancePlan(L(i), nd1)
                XX = Round(nd1.X - HH, 3)
                Lp.Add(New Dpoint With {.X = XX, .Y = Round(L(i).Z, 3)})
            Next
            ' The ends are padded flat. If the first point lies right of Left, a point at Left
            ' with the first elevation is inserted; continuing the example with Left 0, the point
            ' (0, elevation of the 1.5 point) goes first. Below, a point at the wall X with the
            ' last elevation is appended in the same way.
            If Lp(0).X > DS.ProjectInfo.Left Then
                Pd = New Dpoint
                Pd.X = DS.ProjectInfo.Left
                Pd.Y = Round(Lp(0).Y, 3)
                Lp.Insert(0, Pd)

            End If
            Dim Lpc As Integer = Lp.Count - 1
            If Lp(Lpc).X < nd1.X Then
                Pd = New Dpoint
                Pd.X = nd1.X
                Pd.Y = Round(Lp(Lpc).Y, 3)
                Lp.Add(Pd)
            End If
            ' With at least two samples, the padded list replaces the surface arrays. A negative
            ' SelectStageNumber updates stages 0 through GetNumberOfStages; otherwise only the
            ' chosen stage is updated, clamped to the last stage.
            If L.Count > 1 Then


                If SelectStageNumber < 0 Then
                    For i = 0 To DS.GetNumberOfStages
                        SetSurfaceArrayFromList(DS.Staging(0).S(i).SurfaceL, Lp)
                    Next
                Else
                    Dim SI As Integer = Min(SelectStageNumber, DS.GetNumberOfStages)
                    SetSurfaceArrayFromList(DS.Staging(0).S(SI).SurfaceL, Lp)
                End If
            Else
                ' A single sample only sets a flat ground: every existing surface point keeps its
                ' X and takes that one elevation.
                If SelectStageNumber < 0 Then
                    For i = 0 To DS.GetNumberOfStages
                        For j = 0 To DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)
                            DS.Staging(0).S(i).SurfaceL(j).Y = Lp(0).Y

                        Next


                    Next
                Else
                    Dim SI As Integer = Min(SelectStageNumber, DS.GetNumberOfStages)
                    For j = 0 To DS.Staging(0).S(SI).SurfaceL.GetUpperBound(0)
                        DS.Staging(0).S(SI).SurfaceL(j).Y = Lp(0).Y
                    Next

                End If
            End If
        End Sub


    End Class
#End Region


End Module
