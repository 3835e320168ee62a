' Holds the state of one project model in memory and provides operations over it: unit conversion,
' clearing supports, finding the highest stage index, deleting an item by type code, pruning
' orphaned steel connections and resetting design sections. The model is kept in a single
' module-level Project3D_Deep instance, and most data sits in lists or arrays whose
' stage-dependent members are per-stage arrays. ItemDelete is the main path for edits. It records
' original indexes, hands off to module-level delete helpers, prunes dependent steel connections
' where needed, then refreshes the model either through an Update*InModel call or through
' Examine3D_Items.
Imports VALRANO.ModMain
Imports DeepEx2
Imports DeepEx2.modUserSquare
Imports DeepEx2.MODsoils
Imports DeepEx2.Str
Imports DeepEx2Link
Imports DeepEx2Link.DxfAtoms
Imports DeepEx2Link.DxfHandles
Imports DeepEx2Link.DxfLayers
Imports DeepEx2Link.DxfLineTypes
Imports DeepEx2Link.mdlDxfLink
Imports DeepEx2Link.ModDxfPoints
Imports DeepEx2Link.VectorMath
Imports DeepExLink
Imports Networker.DeepEx.Common.Cost
Imports Newtonsoft.Json
Imports TopoMarkMapProjections

Partial Module MOD_3D_Project

    Public HoloTempDirectory As String
    ''' <summary>
    ''' Single shared project instance created when the module loads; the methods below act on this
    ''' object's own collections.
    ''' </summary>
    Public Project3D As New Project3D_Deep

    Partial Public Class Project3D_Deep

        Public DxLinkWrap As DxLinkWrapperClass = New DxLinkWrapperClass
        ''' <summary>
        ''' Shared fields are common to every Project3D_Deep instance, unlike the per-project
        ''' collections and counters declared further down.
        ''' </summary>
        Public Shared SnapOn As Boolean = False
        Public Shared Snap As Double = 0.5
        Public Shared SurfaceContourView As Integer = 0
        Public Shared SurfaceViewPoints As Boolean = False
        Public Shared Show_Anchors3D_TimeLine As Boolean = False
        Public Shared Show_Struts3D_TimeLine As Boolean = False
        Public Shared Show_Walls3D_TimeLine As Boolean = False

        ''' <summary>
        ''' Per-instance counters start at zero for a new project; none of the methods shown here
        ''' read or change them.
        ''' </summary>
        Public CounterNextWallPerimeter As Int32 = 0
        Public CounterNextBracingLine As Int32 = 0
        Public CounterNextStrut3D As Int32 = 0
        Public CounterNextAnchor3D As Int32 = 0
        Public CounterNextWaleSegment As Int32 = 0
        Public CounterNextWallSection As Int32 = 0
        Public CounterNextStrutLengthPoint As Int32 = 0
        Public CounterNextFooting As Int32 = 0
        Public CounterNextSlab3D As Int32 = 0
        Public CounterNextWallItem As Integer = 0
        Public CounterNextBearingPlate As Int32 = 0

        Public CounterNextBuildingDamageCostProfile As Int32 = 0

        Public CounterNextGeoSection As Int32 = 0
        Public CounterBoringDBID As Int32 = 0

        Public CounterNextEmbankmentTemplate As Int32 = 0

        Public CounterNextSubwayLine As Integer = 0
        Public CounterNextUtilityQuick As Integer = 0
        Public CounterNextBasementWall As Integer = 0

        Public ProjectRegion As New ProjectArea

        Public fl_SaveBesideProjects As Boolean = False
        Public fl_ExportFullDTM As Boolean = True
        Public fl_ExportBuildingsAsWallSegments As Boolean = False

        Public ExtrudedStructures As New List(Of ExtrudedStructure)
        Public Struts3D As New List(Of Strut3DD)
        Public Anchors3D As New List(Of Anchor3D)
        Public WallPerimeters As New List(Of WallPerimeter)
        Public Perimeters3D As New List(Of Perimeter3D)
        Public Slabs3D As New List(Of Slab3D)
        Public Surfaces3D As New List(Of Surface3D)
        Public WaleSegments As New List(Of WaleSegment)

        ''' <summary>
        ''' Node data is kept in arrays rather than lists, so it can be Nothing; ModifyUnits guards
        ''' for that and walks them with GetUpperBound instead of Count.
        ''' </summary>
        Public NODES() As NODE
        Public NODES_VAR() As NODE_VAR

        Public WallSections() As Wall
        Public Tiebacks() As Tieback
        Public Struts() As Strut
        Public WaleSections() As WaleSection
        Public Slabs() As ConcreteSection
        Public Shared Show_3D_StructuralSections As Boolean = True  '' This flag is for the 3D project view

        Public SteelConnections As New List(Of SteelConnectionInstance)
        Public TimberLaggingSections() As TimberLagging
        Public ConcreteLaggingSections() As ConcreteLagging
        Public UtilityNetworks As New List(Of UtilityNetwork)

        Public Concrete() As StructuralMaterial
        Public Steel() As StructuralMaterial
        Public RebarSteel() As StructuralMaterial
        Public Timber() As StructuralMaterial
        Public UserMat() As StructuralMaterial

        Public Buildings As New List(Of Building)
        Public BuildingBeams() As BuildingBeam
        Public Footings As New List(Of Footing)


        Public Borings As New List(Of Boring)
        Public Soils() As Soil
        Public SPT_Records As New List(Of SPT_Record)
        Public CPTlogs As New List(Of CPTlog)

        Public RT_WallSections As New List(Of RT_Wall)
        Public Linings As New List(Of LiningSection)

        Public TunnelSections As New List(Of TunnelSection)

        Public TrainSections As New List(Of TrainSection)

        Public PointLoads() As PointLoad
        Public UniformAreaSurcharges() As UniformAreaSurcharge
        Public Vehicles() As Vehicle
        Public SurchargeGrids() As SurchargeGrid

        Public BearingPlates As New List(Of BearingPlate)

        Public HydraulicStruts As New List(Of HydraulicStrut)
        Public HydraulicWalers As New List(Of HydraulicWale)

        Public TimberStrutSections As New List(Of TimberSection)
        Public TimberWalerSections As New List(Of TimberSection)

        Public HelicalAnchors() As Helical_Anchor
        Friend NonHelicalSections As New List(Of Object)

        Public DesignSections() As DesignSection
        Public GeneralInfo As ProjectInformation
        ''' <summary>
        ''' Declared with upper bound 0, so it starts with one element at index 0.
        ''' </summary>
        Public DEEP_COST(0) As COST

        Public LoadSiteMasterProject As Boolean
        Public SiteMasterFolderLocation As String

        Public SensorSupportConnectors As New List(Of SensorToSupportConnector)
        Public SensorSupportResults As New List(Of SensorSupportResult)

        Public BuildingDamageClassProfiles As New List(Of BuildingDamageClassProfile)
        Public BuildingScoreDisplacementLimitProfiles As New List(Of BuildingScoreDisplacementLimitProfile)
        Public StrainRecommendationMonitoringCategoryLists As New List(Of StrainRecommendationMonitoringCategoryList)
        Public SensorBuildingConnectors As New List(Of SensorToSupportConnector)

        Public ConstructionEvents As New TimeEvents.TimeLine
        Public TopoOptions As New TopoPointSourceOptions
        Public TopoViewOptions As New TopoSurfaceShadeOptions

        Public TopoPointConnectionConnectors As New List(Of TopoPointConnectorContainer)

        Public BuildingDamageCostProfiles As New List(Of BuildingDamageCostProfile)
        Public BuildingDamageCostAnalysis As New BuildingDamageCostAnalysisSettings
        Public BuildingDamageSummary As New Building_SettlementDamage 'summary for current stage
        Public BuildingDamageSummaryStage As New List(Of Building_SettlementDamage)  'Summary for each Stage
        Public BuildingDamageMaxForView As New BuildingDamageCost 'This is the MAX damage for each building within all selected stages for the plan view

        ''' <summary>
        ''' Geographic and plan corner points start as Nothing until they are assigned.
        ''' </summary>
        Public TopLeftPointLatLong As DPoint = Nothing
        Public BottomRightPointLatLong As DPoint = Nothing

        Public TopLeftPTxy As DPoint = Nothing
        Public BotRightPTxy As DPoint = Nothing


        Public SubwayLines As New List(Of SubwayAlignment)

        Public Shared ShowTriangulationDTM As Boolean


        ''' <summary>
        ''' -1 marks that no stage (and, for D3_CurrentLevel, no level) has been selected yet.
        ''' </summary>
        Public StageNumber As Int32 = -1 'Shows which stage is active
        Public D3_Levels() As Double
        Public D3_CurrentLevel As Integer = -1
        ''' <summary>
        ''' Cleared by ResetALLDesignSections whenever the calculated design sections are reset.
        ''' </summary>
        Public Frame3DisCalculated As Boolean = False
        Public FmaxSupports As Double
        Public MapRef As New MapReference
        Public GeoSections As New List(Of CrossSectionPlan)
        Public EmbankmentTemplates As New List(Of EmbankmentTemplate)
        Public EmbankmentLines As New List(Of UtilityNetwork)

        Public waleGenPOS As New List(Of WalerSupportPosList)
        Public tempLines As New List(Of LineSegment)
        Public UtilityLines As New List(Of SubwayAlignment)
        Public LineDisplacementResults As New List(Of LineResults3d)
        ''' <summary>
        ''' Defaults are in the project's length units at creation; ModifyUnits scales both by U.L
        ''' and rounds them to three decimals.
        ''' </summary>
        Public TunnelOffsetDX As Double = 10
        Public TunnelOffsetDL As Double = 30
        Public TunnelCostOptions As New TunnelCostEstimator
        Public ShowCost3D As Boolean

        Public BasementWalls As New List(Of BasementWall)

        Public HideExtrudedStructures As Boolean


        ''' <summary>
        ''' All state comes from the field initializers; the constructor adds nothing.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Treats the first surface in Surfaces3D as the initial ground model and returns Nothing
        ''' when there are no surfaces.
        ''' </summary>
        Public Function InitialSurface() As CalnotoCadMark2.Dtm.sDtmLite
            If Surfaces3D.Count > 0 Then
                Return Surfaces3D(0).SurfaceDtm
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Converts stored values with the factors in U. Items that own a conversion method are
        ''' delegated to it with DoRound, and surface elevations and tunnel offsets are multiplied
        ''' by U.L here. The array-backed and list members are checked for Nothing, but Surfaces3D
        ''' and ExtrudedStructures are iterated directly.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Dim ind As Int32
            If Not (Anchors3D Is Nothing) Then
                For ind = 0 To Anchors3D.Count - 1
                    Anchors3D.Item(ind).ModifyUnits(U, DoRound)
                Next
            End If
            If Not (Struts3D Is Nothing) Then
                For ind = 0 To Struts3D.Count - 1
                    Struts3D.Item(ind).Modify_Units(U, DoRound)
                Next
            End If
            If Not (WaleSegments Is Nothing) Then
                For ind = 0 To WaleSegments.Count - 1
                    WaleSegments.Item(ind).ModifyUnits(U, DoRound)
                Next
            End If

            If Not (NODES Is Nothing) Then
                For ind = 0 To NODES.GetUpperBound(0)
                    Node_ModifyUnits(NODES(ind), U, DoRound)
                Next
            End If
            If Not (NODES_VAR Is Nothing) Then
                For ind = 0 To NODES_VAR.GetUpperBound(0)
                    NodeVAR_ModifyUnits(NODES_VAR(ind), U, DoRound)
                Next
            End If

            If Not (WallPerimeters Is Nothing) Then
                For ind = 0 To WallPerimeters.Count - 1
                    WallPerimeters.Item(ind).Modify_Units(U, DoRound)
                Next
            End If

            ' Both the surface's Z value and its Zuser array are scaled by the length factor so
            ' they stay in the same units.
            For Each Surf In Surfaces3D
                Surf.Z *= U.L
                Array_Multiply(Surf.Zuser, U.L)
            Next

            For Each extstr In ExtrudedStructures

                extstr.ModifyUnits(U, DoRound)

            Next

            ' qMax is Shared, so it is scaled once per call, not once per structure. Running
            ' ModifyUnits on two instances would scale it twice.
            ExtrudedStructure.qMax *= U.S

            TunnelOffsetDL *= U.L
            TunnelOffsetDX *= U.L

            ' Rounding follows the scaling. For example, 10 × 3.28084 = 32.8084 becomes 32.808.
            TunnelOffsetDL = Math.Round(TunnelOffsetDL, 3)
            TunnelOffsetDX = Math.Round(TunnelOffsetDX, 3)

        End Sub

        ''' <summary>
        ''' Clears only the strut, anchor, slab and wale segment lists; nodes, perimeters, surfaces,
        ''' steel connections and counters are left as they are.
        ''' </summary>
        Public Sub EraseItems()
            Struts3D.Clear()
            Anchors3D.Clear()
            Slabs3D.Clear()
            WaleSegments.Clear()
        End Sub
        ''' <summary>
        ''' Returns the largest upper bound found among the per-stage arrays: NODES_VAR Z values and
        ''' the IsActive arrays of perimeters, anchors, struts, slabs and surfaces. It is an index,
        ''' not a count. For example, an anchor with IsActive(0..3) and a surface with
        ''' IsActive(0..6) give 6. With nothing to scan, the result stays at 0.
        ''' </summary>
        Public Function MaxNumberOfStages() As Int32
            Dim i, Ntot, Nline, Nloc, N1, N2, N3 As Int32
            Dim E As System.Exception

            ' Each group has its own Try, so a Nothing collection or array ends only that group's
            ' scan. The maximum found so far is kept.
            Try
                N1 = NODES_VAR.GetUpperBound(0)
                For i = 0 To N1
                    Ntot = Math.Max(Ntot, NODES_VAR(i).Z.GetUpperBound(0))
                Next
            Catch E
            End Try
            Try
                N2 = WallPerimeters.Count - 1
                For i = 0 To N2
                    Ntot = Math.Max(Ntot, WallPerimeters(i).IsActive.GetUpperBound(0))
                Next
            Catch E
            End Try
            Try
                Nloc = Anchors3D.Count - 1
                For i = 0 To Nloc
                    Ntot = Math.Max(Ntot, Anchors3D(i).IsActive.GetUpperBound(0))
                Next
            Catch E
            End Try
            Try
                Nline = Struts3D.Count - 1
                For i = 0 To Nline
                    Ntot = Math.Max(Ntot, Struts3D(i).IsActive.GetUpperBound(0))
                Next
            Catch E
            End Try

            Try
                For Each Slab In Slabs3D
                    Ntot = Math.Max(Ntot, Slab.IsActive.GetUpperBound(0))
                Next

            Catch E


            End Try
            Try
                N3 = Surfaces3D.Count - 1
                For i = 0 To N3
                    Ntot = Math.Max(Ntot, Surfaces3D(i).IsActive.GetUpperBound(0))
                Next
            Catch E
            End Try

            Return Ntot
        End Function

        ''' <summary>
        ''' Deletes item n of the kind selected by nType (0 and 1 nodes, 2 perimeter, 3 surface, 4
        ''' wall perimeter, 5 wale segment, 6 anchor, 7 strut, 8 slab, 10 basement wall). Any other
        ''' code deletes nothing. Original indexes are captured first so Examine3D_Items can relate
        ''' old and new positions afterwards. Exceptions are swallowed.
        ''' </summary>
        Public Sub ItemDelete(ByRef nType As Int32, ByRef n As Int32)
            Dim i As Int32
            Dim IndexP() As Int32, IndexL() As Int32, Index1() As Int32, Index2() As Int32, IndexStrength() As Int32, IndexPoly() As Int32
            Dim fl_UpdateDraw As Boolean = True
            Examine3D_PassOriginalIndexes(IndexP, IndexL, Index1, IndexStrength, Index2, IndexPoly)

            Try
                Select Case nType
                    ' Wall perimeter items attached to node n are removed while index n still
                    ' identifies that node, before Delete_Nodes3d removes it. Perimeters are then
                    ' checked against the deleted index.
                    Case 0 'delete Perimeter node
                        Dim WPtemp As New WallPerimeter(False, Nothing)
                        WPtemp.DeleteWallPerimeterItemsConnectedToNode(n, False, WallPerimeters, Me)
                        Delete_Nodes3d(NODES, n)


                        Perimeter3D.CheckForDeletedNode(n, False, Perimeters3D)

                        ' This branch refreshes through UpdateNodesInModel and UpdateAllInModel,
                        ' so the final Examine3D_Items pass is skipped.
                        fl_UpdateDraw = False
                        UpdateNodesInModel()

                        UpdateAllInModel(True)
                    ' Same sequence as case 0, with the True flag selecting NODES_VAR instead of
                    ' NODES.
                    Case 1 'delete Perimeter Nodevar

                        Dim WPtemp As New WallPerimeter(False, Nothing)
                        WPtemp.DeleteWallPerimeterItemsConnectedToNode(n, True, WallPerimeters, Me)

                        Delete_NodesVar3d(NODES_VAR, n)

                        Perimeter3D.CheckForDeletedNode(n, True, Perimeters3D)

                        fl_UpdateDraw = False

                        UpdateNodesInModel()

                        UpdateAllInModel(True)


                    Case 2 'delete Perimeter
                        Perimeter3D.Delete_Perimeter(Perimeters3D, n)

                    Case 3 'Delete Surface
                        ' An out-of-range n throws here; the outer Catch absorbs it and the redraw
                        ' still runs.
                        Surfaces3D.RemoveAt(n)


                    Case 4
                        'delete Wall Perimeter

                        Try
                            ' Removes items tied to each segment of this wall perimeter, then
                            ' prunes steel connections left without a strut or waler. The inner
                            ' Try lets the perimeter itself be deleted even if that cleanup fails.
                            Dim N_X As Integer = WallPerimeters(n).SEGS.Count - 1

                            For i = 0 To N_X

                                WallPerimeters(n).RemoveItemsRelatedToSegmentIndex(i, n, Me)

                            Next

                            RemoveNonConnectedSteelConnections()
                        Catch Err As Exception
                        End Try

                        Delete_WallPerimeter3D(WallPerimeters, n)

                        UpdateWallPerimetersInModel()

                    Case 5 'Delete WaleSegment

                        ' A throwaway WaleSegment exists only so that the instance method
                        ' Delete_WaleSegment3D can be called on the list.
                        Dim wals As New WaleSegment(False, 0, Me)


                        wals.Delete_WaleSegment3D(WaleSegments, n, False, Me)

                        ' Steel connections refer to wale segments by tag, so any left pointing at
                        ' the deleted segment are dropped.
                        RemoveNonConnectedSteelConnections()

                        fl_UpdateDraw = False

                        UpdateWaleSegmentsInModel()

                    ' Support deletions refresh through UpdateSupportsInModel(False) and leave
                    ' fl_UpdateDraw True, so Examine3D_Items also runs afterwards.
                    Case 6 'Delete Anchor
                        Delete_Anchor3D(Anchors3D, n)
                        UpdateSupportsInModel(False)

                    Case 7 'Delete Strut
                        Delete_Strut3D(Struts3D, n, False, Me, True)
                        UpdateSupportsInModel(False)


                    Case 8 'Delete Slab 
                        Delete_Slab3D(Slabs3D, n)
                        UpdateSupportsInModel(False)

                    Case 10 'Delete Basement Wall

                        BasementWalls.RemoveAt(n)

                End Select
            Catch Err As Exception
            End Try

            ' The redraw has its own Try, so a failure there does not surface after a successful
            ' delete.
            Try
                If fl_UpdateDraw Then
                    Examine3D_Items(NODES, NODES_VAR, IndexP, IndexL, Index1, Index2, IndexStrength, IndexPoly, Perimeters3D, Surfaces3D, Struts3D, WallPerimeters, WaleSegments, False, False)
                End If

            Catch Err As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Keeps only the steel connections whose tags still resolve. STRUT_TAG must match a strut
        ''' when STRUT_TAG_TYPE is 0, or a wale segment when it is 1; other type values skip that
        ''' check. WALER_TAG must always match a wale segment. Continue For stops a connection from
        ''' being listed twice.
        ''' </summary>
        Public Sub RemoveNonConnectedSteelConnections()

            If SteelConnections.Count = 0 Then Exit Sub

            Dim inds As New List(Of Integer)

            For i As Integer = 0 To SteelConnections.Count - 1

                Dim SC As SteelConnectionInstance = SteelConnections(i)

                Select Case SC.STRUT_TAG_TYPE
                    Case 0
                        Dim Str As Strut3DD = Strut3DD.ReturnFromTag(Struts3D, SC.STRUT_TAG)
                        If Str Is Nothing Then
                            inds.Add(i)
                            Continue For
                        End If
                    Case 1
                        Dim WS As WaleSegment = WaleSegment.ReturnFromTag(WaleSegments, SC.STRUT_TAG)
                        If WS Is Nothing Then
                            inds.Add(i)
                            Continue For
                        End If
                End Select


                Dim WAL As WaleSegment = WaleSegment.ReturnFromTag(WaleSegments, SC.WALER_TAG)

                If WAL Is Nothing Then
                    inds.Add(i)
                    Continue For
                End If
            Next

            If inds.Count > 0 Then

                ' Removal runs from the highest collected index downward, so earlier removals do
                ' not shift the positions still to be removed. For example, with indexes [1, 4], 4
                ' is removed first, then 1.
                For i As Integer = inds.Count - 1 To 0 Step -1
                    SteelConnections.RemoveAt(inds(i))

                Next


            End If


        End Sub


        Public Sub ResetALLDesignSections()
            '---------------------------------------------------------------
            ' Resets all calculated Wall Lagging and Wales and Braces
            ' Frame3DisCalculated is set to false
            '---------------------------------------------------------------
            Dim i As Integer
            ' DesignSections must already be assigned, since GetUpperBound on Nothing throws and
            ' there is no guard here.
            For i = 0 To DesignSections.GetUpperBound(0)
                ResetCalculatedDesignSection(DesignSections(i), False)
            Next i
            Frame3DisCalculated = False

        End Sub

    End Class

End Module
