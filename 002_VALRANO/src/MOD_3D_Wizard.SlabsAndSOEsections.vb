' Builds 3D wizard data from a project: tunnel instances where utility lines cross an alignment
' path, extruded structures crossed by a path, slabs taken from a design section's slab supports,
' and basement walls between slab levels on a wall perimeter. GenSlabs3DatWallPerimeter should run
' before AddBasementWallsToPerimeter, because the walls are spanned between the 3D slabs whose
' PER_Index matches the perimeter. SOEsectionTemporary derives and adjusts lists of support
' elevations, and their excavation levels, from ground and excavation elevations.
' WalerSupportPosList places support positions at offsets along a waler line and tests connecting
' segments against the other waler lines.
Option Explicit On
Imports VALRANO.ModMain
Imports VALRANO.MOD_ExtrudedStructure
Imports VALRANO.MOD_Surfaces3D
Imports VALRANO.MOD_Colors
Imports VALRANO.DEEPEX_CBIOS_EasyEnums
Imports VALRANO.Mesh3DF
Imports VALRANO.MOD_Polygon3D
Imports VALRANO.MOD_Draw2DSection.Draw2DSection

Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D
        ''' <summary>
        ''' Generates a list of all tunnel instances in a particular subway 
        ''' alignment path that intersect with utility sections
        ''' </summary>
        Public Shared Function GenerateTunnelInstancesForViewingAtCrossSection(ByRef ul As MOD_SubwayAlignment.SubwayAlignment, ByRef P3 As Project3D_Deep) As List(Of MOD_Tunnels.TunnelInstance)
            ' Returns Nothing rather than an empty list when there are no networks or no
            ' intersections, so callers must check for Nothing.
            If P3.UtilityNetworks Is Nothing Then Return Nothing
            If P3.UtilityNetworks.Count = 0 Then Return Nothing
            Dim Path As List(Of Node3D) = ul.GenerateFullPathPointListWithElevations(0.0)
            Dim Tunnels As New List(Of MOD_Tunnels.TunnelInstance)

            Dim UtilityIntersectionsAlongPath As New List(Of UtilityIntersectionTemp)   'List on utility intersections along path
            ' The same node path is used to find the intersections and, below, to project each
            ' intersection node back to a station.
            UtilityIntersectionsAlongPath = ListOfUtilityIntersectionsAlongNodePath(Path, P3, Nothing)
            If UtilityIntersectionsAlongPath Is Nothing Then Return Nothing
            If UtilityIntersectionsAlongPath.Count = 0 Then Return Nothing


            Dim XposPath As List(Of Double) = ul.GenerateXpos(Path)
            Dim MaxStageIndex As Integer = P3.MaxNumberOfStages

            For Each CateGoryItem As UtilityIntersectionTemp In UtilityIntersectionsAlongPath
                ' CateGoryItem.ItemIndex selects the network and Utilities_Index_itm.ItemIndex
                ' selects the line within it; N and Itms are read with the same iCounter, pairing
                ' each intersection node with its point index on that line.
                For Each Utilities_Index_itm As UtilityItemSegInter In CateGoryItem.Itms
                    If Utilities_Index_itm.N.Count > 0 Then
                        For iCounter As Integer = 0 To Utilities_Index_itm.N.Count - 1
                            Dim itmTemp As MOD_Tunnels.TunnelInstance = New MOD_Tunnels.TunnelInstance
                            ' Depth comes from the intersection node itself, and x is the station
                            ' along the path at that node's projection.
                            itmTemp.z = Utilities_Index_itm.N(iCounter).Z
                            itmTemp.x = ul.GetNodeStationAtProjection(Utilities_Index_itm.N(iCounter), Path)
                            itmTemp.SectionTag = P3.UtilityNetworks(CateGoryItem.ItemIndex).Items(Utilities_Index_itm.ItemIndex).GetSectionTagAtItemPoint(Utilities_Index_itm.Itms(iCounter))
                            Dim iFirstActiveStage As Integer = -1
                            Dim itm1 As ItemLinePoint = P3.UtilityNetworks(CateGoryItem.ItemIndex).Items(Utilities_Index_itm.ItemIndex).Items(Utilities_Index_itm.Itms(iCounter))
                            Dim SLine As ItemLineSegment = P3.UtilityNetworks(CateGoryItem.ItemIndex).Items(Utilities_Index_itm.ItemIndex)
                            'Find the Stage when Tunnel is First Active
                            For k As Integer = 0 To MaxStageIndex
                                ' Scans stages 0 through MaxStageIndex inclusive and takes the
                                ' first stage where the line is active and its general test passes
                                ' at this point. If no stage passes, iFirstActiveStage stays -1
                                ' and the instance keeps its default activation.
                                If SLine.IsActive(k) Then
                                    If SLine.IsActiveGeneral(k, itm1, itm1) Then
                                        itmTemp.ActivateFromStage(k, MaxStageIndex)
                                        iFirstActiveStage = k
                                        Exit For
                                    End If
                                End If
                            Next

                            'Deactivate all stages before the First Active Stage
                            If iFirstActiveStage > 0 Then
                                ' Runs only for a first active stage above 0. When the line is
                                ' active from stage 0, there is nothing to deactivate.
                                For j = 0 To iFirstActiveStage - 1
                                    itmTemp.DeactivateFullForStage(j)
                                Next
                            End If

                            'Regenerate Dimensions
                            DeepCommandCenter.RegenerateAndSetTunnelInstance(itmTemp, 0, P3.TunnelSections, P3.Linings, MaxStageIndex, P3.GeneralInfo)

                            'Find the Stage when Tunnel is First Active AFTER THE SECTION HAS CHANGED
                            For k As Integer = 0 To MaxStageIndex
                                ' The same search is repeated on the regenerated instance so that
                                ' its activation again starts at the line's first active stage.
                                ' SLine and itm1 are unchanged, so the stage found is the same as
                                ' before.
                                If SLine.IsActive(k) Then
                                    If SLine.IsActiveGeneral(k, itm1, itm1) Then
                                        itmTemp.ActivateFromStage(k, MaxStageIndex)
                                        iFirstActiveStage = k
                                        Exit For
                                    End If
                                End If
                            Next

                            'Deactivate all stages before the First Active Stage
                            If iFirstActiveStage > 0 Then
                                For j = 0 To iFirstActiveStage - 1
                                    itmTemp.DeactivateFullForStage(j)
                                Next
                            End If

                            ' One tunnel instance is added per intersection node, so a line
                            ' crossing the path twice gives two instances.
                            Tunnels.Add(itmTemp)
                        Next
                    End If

                Next

            Next

            ' Can be an empty list if every intersection item has no nodes.
            Return Tunnels

        End Function


        ''' <summary>
        ''' Generates a list of all structures as extrude3D and their 
        ''' </summary>
        Public Shared Function GenerateListOfExtrudedStructuresAlongPath(ByRef u As MOD_SubwayAlignment.SubwayAlignment,
                                                                         ByRef P3 As Project3D_Deep) As List(Of ExtrudedStructureViewItem)

            ' Overload that converts the alignment into a node path and delegates to the
            ' list-based version.
            Dim path As List(Of Node3D) = u.GenerateFullPathPointListWithElevations(0.0)

            Return GenerateListOfExtrudedStructuresAlongPath(path, P3)
        End Function

        ''' <summary>
        ''' Tests every path segment against every extruded structure. A structure crossing several
        ''' segments is listed once per segment, in segment order. Returns Nothing for no structures
        ''' or for a path with fewer than two nodes.
        ''' </summary>
        Public Shared Function GenerateListOfExtrudedStructuresAlongPath(ByRef v As List(Of Node3D), ByRef P3 As Project3D_Deep) As List(Of ExtrudedStructureViewItem)
            If P3.ExtrudedStructures Is Nothing Then Return Nothing
            If P3.ExtrudedStructures.Count = 0 Then Return Nothing

            If v Is Nothing Then Return Nothing
            If v.Count <= 1 Then Return Nothing

            Dim s0 As New List(Of Double)
            ' s0(k) is the cumulative distance from the first node to node k. For nodes (0,0),
            ' (3,4), (3,10), s0 is 0, 5, 11.
            s0.Add(0.0)
            For j As Integer = 1 To v.Count - 1
                s0.Add(s0(j - 1) + Node_DistancePlan(v(j - 1), v(j)))
            Next

            Dim ExtrudeStructures As New List(Of ExtrudedStructureViewItem)
            For k As Integer = 0 To v.Count - 2
                For i As Integer = 0 To P3.ExtrudedStructures.Count - 1
                    If P3.ExtrudedStructures(i).IntersectsWithCrossSectionLine(v(k), v(k + 1)) Then
                        Dim TempItm As New ExtrudedStructureViewItem
                        TempItm.Index = i
                        ' Position and Xpos refer to the start of the crossed segment, not to the
                        ' exact crossing point.
                        TempItm.POS = v(k).Clone
                        ' Angle of the segment direction measured from the X axis, in radians.
                        TempItm.THETArad = FindAnglefromX(v(k), v(k + 1))
                        TempItm.Xpos = s0(k)
                        ExtrudeStructures.Add(TempItm)
                    End If
                Next
            Next

            Return ExtrudeStructures
        End Function

        ''' <summary>
        ''' Generates a list of extrusion structures for a utility
        ''' </summary>
        ''' <param name="P3">DeepEX project</param>
        Public Shared Function GenerateListOfExtrudedStructuresAlongItemLineSegment(ByRef o As MOD_UtilityLines.ItemLineSegment,
                                                                                    ByRef P3 As Project3D_Deep) As List(Of ExtrudedStructureViewItem)
            Dim ItemNodes As New List(Of Node3D)
            For Each itm As MOD_UtilityLines.ItemLinePoint In o.Items
                ' Only N1 of each utility point is used to build the path.
                ItemNodes.Add(New Node3D With {.X = itm.N1.x, .Y = itm.N1.y, .Z = itm.N1.z})
            Next
            Return GenerateListOfExtrudedStructuresAlongPath(ItemNodes, P3)
        End Function

        Public Shared Sub GenSlabs3DatWallPerimeter(ByRef iWP As Integer, ByRef P3 As Project3D_Deep, Optional ByRef DS_Index As Integer = -1)
            ' Only negative indices are rejected; iWP must otherwise be a valid WallPerimeters
            ' index.
            If iWP < 0 Then Return

            Dim DSindex, PerID As Integer

            'Delete prior slabs on this wall perimeter
            For w As Integer = P3.Slabs3D.Count - 1 To 0 Step -1
                ' Walks backwards so that RemoveAt does not shift entries not yet visited. Slabs
                ' with a negative PER_Index belong to no perimeter and are kept.
                If P3.Slabs3D(w).PER_Index >= 0 Then
                    If P3.Slabs3D(w).PER_Index = P3.WallPerimeters(iWP).PER_Index Then
                        P3.Slabs3D.RemoveAt(w)
                    End If
                End If
            Next

            DSindex = P3.WallPerimeters(iWP).DS_Index
            PerID = P3.WallPerimeters(iWP).PER_Index
            ' A non-negative optional DS_Index overrides the perimeter's own design section.
            If DS_Index >= 0 Then DSindex = DS_Index

            Dim DS As DesignSection = P3.DesignSections(DSindex)
            ' The old slabs have already been removed at this point, so a section without supports
            ' leaves the perimeter with no slabs.
            If DS.Supports.Count = 0 Then Return


            For isp As Integer = 0 To DS.Supports.Count - 1
                If DS.Supports(isp).Type = MOD_Supports.SupportType.Slab Then
                    ' One 3D slab is created for each support of slab type, keyed by the support
                    ' index isp.
                    AddSlab3D(iWP, P3, DS, DSindex, PerID, isp, -1)
                End If
            Next

        End Sub

        Public Shared Sub AddSlab3D(ByRef iWP As Integer, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef iPER As Integer, ByRef iSP As Integer, ByRef iSUR As Integer)
            Dim T As Slab3D = New Slab3D(True, P3)
            Dim TOTSlablNDX As Integer

            With T
                TOTSlablNDX = P3.Slabs3D.Count
                ' Name holds the support index and its elevation rounded to 2 decimals; support 3
                ' at Z = -12.3456 gives "Slab: 3@ EL-12.35".
                .Name = "Slab: " & iSP & "@ EL" & Math.Round(DS.Supports(iSP).Z, 2)

                Call Project3D.SetNextSlab3DTag(T, Project3D.CounterNextSlab3D)

                .PER_Index = iPER

                .RelateToDS = True

                .DS_Index = DS_Index
                ' SL_Index is later used by AddBasementWallsToPerimeter to look up the slab's H in
                ' P3.Slabs.
                .SL_Index = DS.Supports(iSP).Index
                .UserActive = True

                .SP_Index = iSP
                .Type = 0
                .UserZ = True
                .SUR_Index = -1
                .AutoSupZ = True
                .Z = DS.Supports(iSP).Z

                ' The activity array is sized to the support's stage array and copied element by
                ' element, so the slab keeps its own per-stage flags.
                ReDim Preserve .IsActive(DS.Supports(iSP).IsActive.GetUpperBound(0))

                For i As Integer = 0 To DS.Supports(iSP).IsActive.GetUpperBound(0)
                    .IsActive(i) = DS.Supports(iSP).IsActive(i)
                Next
            End With

            P3.Slabs3D.Add(T)
        End Sub


        Public Shared Sub HandleAddingBasementWallsToPerimeters(ByRef iWP As Integer, ByRef P3 As Project3D_Deep)
            Dim TXT As String = "Would you like to generate the permanent basement walls where possible?"
            Dim reply As MsgBoxResult = MsgBox(TXT, MsgBoxStyle.YesNo, MyProgName & ": Generate Basement Walls?")
            ' Answering No to the first prompt leaves the project unchanged.
            If reply = vbNo Then Return

            ' -1 means no thickness was given, and AddBasementWallsToPerimeter then derives it
            ' from the design section.
            Dim NewWallThick As Double = -1.0
            TXT = "Would you like to define the basement wall thickness?"
            reply = MsgBox(TXT, MsgBoxStyle.YesNo, MyProgName & ": Generate Basement Walls?")
            If reply = vbYes Then
                Dim V As Double = 3.0
                ' Default is 3.0 for US units and 0.9 for unit systems ordered after US in the
                ' enum.
                If P3.GeneralInfo.UnitSystem > eUNIT_SYSTEM.US Then V = 0.9
                Dim Frm As FRM_GenericInput = New FRM_GenericInput(TXT, "Thick (" & P3.GeneralInfo.UnitL & ")", V)
                Frm.ShowDialog()
                V = Frm.getValue()
                Frm.Dispose()
                NewWallThick = V
            End If

            ' A negative iWP processes every perimeter. An index past the end does nothing.
            If iWP < 0 Then
                'All wall perimeters
                For i = 0 To P3.WallPerimeters.Count - 1
                    AddBasementWallsToPerimeter(i, P3, NewWallThick)
                Next
            ElseIf iWP <= P3.WallPerimeters.Count - 1 Then
                'add to a single wall perimeter
                AddBasementWallsToPerimeter(iWP, P3, NewWallThick)
            End If

        End Sub

        Public Shared Sub AddBasementWallsToPerimeter(ByRef iWP As Integer, ByRef P3 As Project3D_Deep, Optional ByRef TWALLBASE As Double = -1.0)

            'delete the prior basement walls on this wall perimeter
            For j As Integer = P3.BasementWalls.Count - 1 To 0 Step -1
                ' Walls are matched by the perimeter's list index iWP, not by its PER_Index. The
                ' loop walks backwards so removals do not skip entries.
                If P3.BasementWalls(j).ConnectedWallPerimeterIndex(P3) = iWP Then P3.BasementWalls.RemoveAt(j)
            Next

            Dim TWALL As Double = 3.0
            If P3.GeneralInfo.UnitSystem > eUNIT_SYSTEM.US Then TWALL = 0.9

            ' With no thickness given, uses the width of the wall section referenced by the first
            ' wall element whose PositionOption is not 0, or keeps the unit default if none
            ' qualifies.
            If TWALLBASE < 0.0 Then
                Dim DS As DesignSection = P3.DesignSections(P3.WallPerimeters(iWP).DS_Index)
                If DS.WallElements.Count > 0 Then
                    For i As Integer = 0 To DS.WallElements.Count - 1
                        If Not DS.WallElements(i).PositionOption = 0 Then
                            TWALL = P3.WallSections(DS.WallElements(i).WallProperty(0)).W
                            Exit For
                        End If
                    Next

                    ' Anchored tangent pile wall sections get no basement walls; the earlier walls
                    ' of this perimeter are already deleted at this point.
                    If DS.GetWallSection(0, P3).WallType = E_WallType.ANCHORED_TANGENT_PILE_WALL Then Return

                End If
            Else
                TWALL = TWALLBASE
            End If

            Dim Zss As New List(Of Double)
            Dim slabs As New List(Of Integer)
            For i = P3.Slabs3D.Count - 1 To 0 Step -1
                If P3.Slabs3D(i).PER_Index >= 0 Then
                    If P3.Slabs3D(i).PER_Index = P3.WallPerimeters(iWP).PER_Index Then

                        ' Level used is the slab Z plus half the slab thickness scaled by ConvDX;
                        ' Z = -10, H = 1 and ConvDX = 1 give -9.5.
                        Zss.Add(P3.Slabs3D(i).Z + 0.5 * P3.Slabs(P3.Slabs3D(i).SL_Index).H * P3.GeneralInfo.ConvDX)
                        slabs.Add(i)

                    End If
                End If
            Next

            ' At least two slab levels are needed to span a wall; otherwise the perimeter is left
            ' without basement walls.
            If Zss.Count <= 1 Then Return

            'sort
            For k As Integer = 0 To Zss.Count - 2
                For j As Integer = k + 1 To Zss.Count - 1
                    ' Sorts levels ascending and swaps slab indices alongside, so slabs(k) stays
                    ' paired with Zss(k).
                    If Zss(j) < Zss(k) Then
                        SwapValues(Zss(j), Zss(k))
                        SwapValues(slabs(j), slabs(k))
                    End If
                Next
            Next

            'generate walls
            For k As Integer = 1 To Zss.Count - 1
                ' Counter restarts for each level pair and numbers the segments in wall names,
                ' such as "BW 2-name-0".
                Dim icounter As Integer = -1
                For Each T In P3.WallPerimeters(iWP).SEGS
                    icounter += 1
                    Dim NewWall As BasementWall = New BasementWall
                    NewWall.TAG = P3.GetNextBasementWallTemplateTag()  'Get the next  Tag in line
                    NewWall.NAME = "BW " & iWP & "-" & T.Name & "-" & icounter
                    NewWall.NodeDefinitionMode = BW_NodeDefinitionMode.USE_BASEMENT_WALL_TEMPLATE
                    NewWall.WallSegmentTag = T.Tag
                    ' Each consecutive pair of levels gets one wall per perimeter segment; 3 slab
                    ' levels on a 4-segment perimeter give 2 × 4 = 8 walls.
                    NewWall.ZBASE = Zss(k - 1)
                    NewWall.ZTOP = Zss(k)
                    NewWall.THICK = TWALL
                    ' Wall activates at the first stage in which the upper slab of the pair is
                    ' active.
                    NewWall.StageActivate = MOD_Math.BooleanArrayReturnFirstTrue(P3.Slabs3D(slabs(k)).IsActive)
                    NewWall.StageRemove = -1
                    NewWall.SetDrawingNodes(P3)
                    P3.BasementWalls.Add(NewWall)
                Next

            Next


        End Sub

    End Class

    ''' <summary>
    ''' Holds ground and excavation elevations at a location, plus two parallel lists: support
    ''' elevations and the excavation level for each support. The methods that add or remove entries
    ''' change both lists together.
    ''' </summary>
    Public Class SOEsectionTemporary
        Public SUP_EL As List(Of Double)
        Public SUP_ELEXC As List(Of Double)
        Public EL_GROUND As Double
        Public EL_EXC As Double
        Public x As Double
        Public y As Double
        Public xLocal As Double
        Public yLocal As Double
        Public WallitemTag As String
        Public WallitemIndex As Integer

        Public Sub New()
            SUP_EL = New List(Of Double)
            SUP_ELEXC = New List(Of Double)
        End Sub
        ''' <summary>
        ''' Clears both lists, places the first support CANT_EXC below ground, raised by D_EXC, then
        ''' steps down by SUP_H. With ground 100, excavation 85, CANT_EXC 3, D_EXC 0.5 and SUP_H 4,
        ''' SUP_EL is 97.5, 93.5, 89.5 and SUP_ELEXC is 97, 93, 89.
        ''' </summary>
        Public Sub GenerateFromBasicInfo(ByRef CANT_EXC As Double, ByRef SUP_H As Double, ByRef D_EXC As Double)
            SUP_EL.Clear()
            SUP_ELEXC.Clear()

            ' No supports are generated when the total excavation depth does not exceed CANT_EXC;
            ' both lists stay empty.
            If EL_GROUND - EL_EXC <= CANT_EXC Then Exit Sub

            Dim ELsp As Double = Math.Round(EL_GROUND - CANT_EXC + D_EXC, 3)
            Dim Elexc As Double = Math.Round(EL_GROUND - CANT_EXC, 3)

            Call SUP_EL.Add(ELsp)
            Call SUP_ELEXC.Add(Elexc)

            ' Loop runs while the excavation level is at or above EL_EXC, but a level is added
            ' only when strictly above it, so a level equal to EL_EXC is not added.
            Do While Elexc >= EL_EXC
                Elexc += -SUP_H
                ELsp += -SUP_H
                If Elexc > EL_EXC Then
                    Call SUP_EL.Add(Math.Round(ELsp, 3))
                    Call SUP_ELEXC.Add(Math.Round(Elexc, 3))
                End If
            Loop

        End Sub
        ''' <summary>
        ''' Appends, without clearing, those levels of SOE that fit this section: at least
        ''' CANT_SUP_MIN below this ground and more than D_SUP_EXC_MIN above this excavation. With
        ''' ground 98 and CANT_SUP_MIN 2, a 97.5 level from the other section is skipped.
        ''' </summary>
        Public Sub GenerateLevelsFromPreferredElevations(ByRef SOE As SOEsectionTemporary, ByRef CANT_SUP_MIN As Double, ByRef D_SUP_EXC_MIN As Double)
            For isp As Integer = 0 To SOE.SUP_EL.Count - 1
                If Me.EL_GROUND - SOE.SUP_EL(isp) >= CANT_SUP_MIN Then
                    If SOE.SUP_EL(isp) - Me.EL_EXC > D_SUP_EXC_MIN Then
                        Call Me.SUP_EL.Add(SOE.SUP_EL(isp))
                        Call Me.SUP_ELEXC.Add(SOE.SUP_ELEXC(isp))
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Compares doubles for exact equality, which relies on both lists having been rounded the
        ''' same way.
        ''' </summary>
        Public Shared Function SectionSupportElevationsMatch(ByRef S1 As SOEsectionTemporary, ByRef S2 As SOEsectionTemporary) As Boolean
            If S1.SUP_EL.Count <> S2.SUP_EL.Count Then Return False
            For i As Integer = 0 To S1.SUP_EL.Count - 1
                If S1.SUP_EL(i) <> S2.SUP_EL(i) Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns the last index of the unbroken run after iStart whose elevations equal those at
        ''' iStart. For elevations A, A, A, B and iStart 0, the result is 2. It returns -1 if the
        ''' next entry differs, or if iStart is negative or is the last index.
        ''' </summary>
        Public Shared Function ReturnMatchingIndex(ByRef SL As List(Of SOEsectionTemporary), ByRef iStart As Integer) As Integer
            If SL Is Nothing Then Return -1
            If SL.Count = 0 Then Return -1
            Dim i2 As Integer = SL.Count - 1
            If iStart >= i2 Then Return -1
            If iStart < 0 Then Return -1
            Dim iMatch As Integer = -1
            For i As Integer = iStart + 1 To i2
                If Not SectionSupportElevationsMatch(SL(iStart), SL(i)) Then Return iMatch
                iMatch = i
            Next
            Return iMatch
        End Function
        Public Shared Function FindFirstItemWithSupports(ByRef SL As List(Of SOEsectionTemporary)) As Integer
            If SL Is Nothing Then Return -1
            If SL.Count = 0 Then Return -1
            For i As Integer = 0 To SL.Count - 1
                If SL(i).SUP_EL.Count > 0 Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Order matters: elevations are compared pairwise by position, and the counts must be
        ''' equal.
        ''' </summary>
        Public Function SupportElevationsMatchWithinTolerance(ByRef EL_SUP As List(Of Double), ByRef TOL_ELEV As Double) As Boolean
            If EL_SUP.Count <> SUP_EL.Count Then Return False
            For i As Integer = 0 To SUP_EL.Count - 1
                If Not VAL_IsWithinTolerance(EL_SUP(i), SUP_EL(i), TOL_ELEV) Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Inclusive range with no bounds checks. Ties keep the earliest index because only a
        ''' strictly higher ground replaces the maximum.
        ''' </summary>
        Public Shared Function ReturnSectionIndexWithMaxEL(ByRef SL As List(Of SOEsectionTemporary), ByRef i1 As Integer, ByRef i2 As Integer) As Integer
            Dim iMax As Integer = i1
            Dim MaxEL As Double = SL(i1).EL_GROUND
            For i As Integer = i1 To i2
                If SL(i).EL_GROUND > MaxEL Then
                    iMax = i
                    MaxEL = SL(i).EL_GROUND
                End If
            Next
            Return iMax
        End Function
        Public Shared Function ReturnSectionMaxGroundEL(ByRef SL As List(Of SOEsectionTemporary), ByRef i1 As Integer, ByRef i2 As Integer) As Double
            Dim iMax As Integer = ReturnSectionIndexWithMaxEL(SL, i1, i2)
            Return SL(iMax).EL_GROUND
        End Function

        ''' <summary>
        ''' Expects at least one support, since entry 0 of both lists is read. Exits when the
        ''' suggested level is within D_STEP of ground or the first excavation level is already at
        ''' or above it. Otherwise it moves, replaces or inserts the top support, always keeping its
        ''' excavation level D_STEP below the support unless a new support is inserted.
        ''' </summary>
        Public Sub AdjustForActualGroundElev(ByRef ELcantSuggest As Double, ByRef ELsp1st As Double, ByRef D_STEP As Double, ByRef CANTEXC As Double)

            If ELcantSuggest >= Me.EL_GROUND - D_STEP Then
                Exit Sub
            End If
            If SUP_ELEXC(0) >= ELcantSuggest Then
                Exit Sub
            End If

            'A new more restrictive condition has arisen
            'The ground slopes steeply 

            'ground inclines towards the section
            If SUP_EL(0) >= Me.EL_GROUND - D_STEP * 2.5 Then

                'Check if the first support is lower than the lowest support
                If SUP_EL.Count = 1 Then
                    'We can't compare
                    SUP_EL(0) = Me.EL_GROUND - D_STEP * 2.5
                    SUP_ELEXC(0) = SUP_EL(0) - D_STEP
                Else
                    ' When the second support already lies at or above the level CANTEXC plus
                    ' D_STEP below ground, the first is dropped and the second becomes the top
                    ' support.
                    If Me.EL_GROUND - CANTEXC - D_STEP <= SUP_EL(1) Then
                        SUP_EL.RemoveAt(0)
                        SUP_ELEXC.RemoveAt(0)

                        ' With ground 100, D_STEP 0.5 and ELcantSuggest 97, the cap is min(98.75,
                        ' 97.5) = 97.5; a new top support at 96 is raised to 97.5 with excavation
                        ' 97.
                        Dim MaxAllowedEL As Double = System.Math.Min(Me.EL_GROUND - D_STEP * 2.5, ELcantSuggest + D_STEP)
                        SUP_EL(0) = System.Math.Max(SUP_EL(0), MaxAllowedEL)
                        SUP_ELEXC(0) = SUP_EL(0) - D_STEP
                    Else
                        SUP_EL(0) = Me.EL_GROUND - D_STEP * 2.5
                        SUP_ELEXC(0) = SUP_EL(0) - D_STEP
                    End If
                End If

                Exit Sub
            End If

            If SUP_EL(0) >= ELsp1st Then
                Exit Sub
            End If

            ' A first support between ELcantSuggest - D_STEP and ELsp1st is raised to ELsp1st. A
            ' lower one stays, and a new top support is inserted above it with ELcantSuggest as
            ' its excavation level.
            If SUP_EL(0) <= ELsp1st And SUP_EL(0) >= ELcantSuggest - D_STEP Then
                SUP_EL(0) = ELsp1st
                SUP_ELEXC(0) = ELsp1st - D_STEP
            Else
                SUP_EL.Insert(0, ELsp1st)
                SUP_ELEXC.Insert(0, ELcantSuggest)
            End If


        End Sub

        ''' <summary>
        ''' Keeps the top support and the count, and respaces the rest evenly. For 97.5, 93.5, 89.5
        ''' with excavation 85, d = round(12.5 / 3, 2) = 4.17, giving 93.33 and 89.16, each with
        ''' excavation D_STEP lower.
        ''' </summary>
        Public Sub EvenOutSupportElevations(ByRef D_STEP As Double)
            If SUP_EL Is Nothing Then Exit Sub
            If SUP_EL.Count <= 1 Then Exit Sub

            Dim heightToExcavation As Double = SUP_EL(0) - EL_EXC
            Dim d As Double = Math.Round(heightToExcavation / SUP_EL.Count, 2)

            For isp As Integer = 1 To SUP_EL.Count - 1
                SUP_EL(isp) = Math.Round(SUP_EL(isp - 1) - d, 3)
                SUP_ELEXC(isp) = SUP_EL(isp) - D_STEP
            Next

        End Sub

    End Class

    ''' <summary>
    ''' A support position on a waler. Clone copies the node through Copy_Node3D into the clone's
    ''' own NODE and copies the connection lists into new lists, so editing the clone's lists leaves
    ''' the original unchanged.
    ''' </summary>
    Public Class WalerSupportPos
        Public WalerIndex As Integer
        Public WalerPosListIndex As Integer
        Public N As NODE = New NODE()
        Public Offset As Double
        Public MyIndex As Integer

        Public ConnectedWaler As List(Of Integer) = New List(Of Integer)
        Public ConnectedPosIndex As List(Of Integer) = New List(Of Integer)
        Public ConnectedWalerPosListIndex As List(Of Integer) = New List(Of Integer)

        Public Function Clone() As WalerSupportPos
            Dim C As WalerSupportPos = New WalerSupportPos
            C.WalerIndex = Me.WalerIndex
            C.WalerPosListIndex = Me.WalerPosListIndex
            Copy_Node3D(Me.N, C.N)
            C.Offset = Me.Offset
            C.MyIndex = Me.MyIndex

            C.ConnectedWaler.AddRange(Me.ConnectedWaler)
            C.ConnectedPosIndex.AddRange(Me.ConnectedPosIndex)
            C.ConnectedWalerPosListIndex.AddRange(Me.ConnectedWalerPosListIndex)
            Return C
        End Function

    End Class

    Partial Public Class WalerSupportPosList
        ''' <summary>
        ''' Support positions along one waler line from NA to NB, with an angle window derived from
        ''' the line direction.
        ''' </summary>
        Public POS As List(Of WalerSupportPos) = New List(Of WalerSupportPos)
        Public NA As NODE = New NODE
        Public NB As NODE = New NODE
        Public WalerIndex As Integer
        Public Alpha1, Alpha2 As Double
        Public IsReEntrant As Boolean

        ''' <summary>
        ''' Clears POS first; a Nothing offset array leaves POS empty and NA and NB unchanged. Each
        ''' position lies at fraction off(i) / L along the line from N1 to N2; N1 (0,0,0), N2
        ''' (10,0,-2) and offset 2.5 give (2.5, 0, -0.5). If Node_DistancePlan returns zero, the
        ''' division gives non-finite coordinates.
        ''' </summary>
        Public Sub GenerateFromOffsets(ByRef off() As Double, ByRef N1 As NODE, ByRef N2 As NODE, ByRef myWalerIndx As Integer)
            WalerIndex = myWalerIndx
            POS.Clear()

            If off Is Nothing Then Exit Sub

            Dim L As Double = Node_DistancePlan(N1, N2)
            Copy_Node3D(N1, NA)
            Copy_Node3D(N2, NB)

            For i As Integer = 0 To off.Length - 1
                Dim POSTEMP As WalerSupportPos = New WalerSupportPos
                POSTEMP.N.X = N1.X + (N2.X - N1.X) * off(i) / L
                POSTEMP.N.Y = N1.Y + (N2.Y - N1.Y) * off(i) / L
                POSTEMP.N.Z = N1.Z + (N2.Z - N1.Z) * off(i) / L
                POSTEMP.MyIndex = i
                POSTEMP.Offset = off(i)
                POS.Add(POSTEMP)
            Next

            Dim ThetaGL1 As Double = FindAnglefromX(NA, NB)
            Dim DTHETA As Double = RAD(65)

            ' Window of ±65 degrees around the direction 90 degrees clockwise from the waler; a
            ' waler along +X gives -155 to -25 degrees, stored in radians.
            Alpha1 = ThetaGL1 - Math.PI / 2 - DTHETA
            Alpha2 = ThetaGL1 - Math.PI / 2 + DTHETA

        End Sub

        ''' <summary>
        ''' Tests the segment from position iPOS1 on line iWL1 to position iPO2 on line iWL2 against
        ''' the NA-NB segment of every other line. A Nothing list counts as intersecting; with two
        ''' or fewer lines there is no other line, so the result is False.
        ''' </summary>
        Public Shared Function PositionCandidateIntersectsOtherLines(ByRef WL As List(Of WalerSupportPosList),
                                                                     ByRef iWL1 As Integer,
                                                                     ByRef iWL2 As Integer,
                                                                     ByRef iPOS1 As Integer,
                                                                     ByRef iPO2 As Integer) As Boolean
            If WL Is Nothing Then Return True
            If WL.Count <= 2 Then Return False

            Dim Pint As New NODE
            For i As Integer = 0 To WL.Count - 1
                ' Comparison binds tighter than Not, so this skips exactly the two lines being
                ' connected. The intersection point written to Pint is not used.
                If Not i = iWL1 And Not i = iWL2 Then
                    If LineSegmentsIntesect(WL(iWL1).POS(iPOS1).N, WL(iWL2).POS(iPO2).N, WL(i).NA, WL(i).NB, Pint) Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' No return type is declared, so the distance is returned as Object.
        ''' </summary>
        Public Function Length()
            Return Node_DistancePlan(NA, NB)
        End Function
    End Class

End Module
