' Builds station views, geotechnical sections and utility-crossing data along a subway alignment
' or any node path. For station views, the offset path is cut at inner-track station edges and
' kept only inside station footprints. The kept pieces are joined into continuous runs, and each
' run becomes one view item with a start and end station, the station base elevation and the
' ground elevation. Geotechnical sections reuse or create a CrossSectionPlan by tag, fill its path
' and fence diagram, and return the tag for the caller to store. Utility crossings are gathered
' segment by segment for every network not excluded, then turned into TunnelInstance objects
' placed by station along the path and switched on from their first active stage.
Option Explicit On

Imports VALRANO.MOD_Structures
Imports DeepEx2.MOD_RadiusConnector
Imports dxSectionTriangulator
Imports DeepEx2.MOD_DeepExLog
Imports netDxf
Imports netDxf.Tables
Imports netDxf.Entities
Imports DeepEx2.MOD_SoilProperties
Imports DeepExCloud
Imports System.IO
Imports System.IO.Path
Imports DevExpress.Utils.Extensions
Imports DeepEx2.MOD_ControlVariables
Imports ZedGraph
Imports ZedGraph.Border
Imports DeepEx2.MOD_Drawing
Imports System.Drawing.Imaging
Imports DeepEx2.MOD_DeepExLink
Imports DeepEx2.MOD_ProjectAreas
Imports DeepEx2.MOD_3D_Project
Imports CBIOS4NET.CBIOSInterop
Imports CBIOS4NET.CBIOS3DModel
Imports CBIOS4NET.CBIOSExtensionMethods
Imports DeepEx2.MOD_StructureDefinition
Imports DeepEx2.MOD_3D_Database
Imports DeepEx2.FRM_3D_Database
Imports DeepEx2.MOD_FormatDeepEx
Imports DeepEx2.MOD_FormatNode
Imports DeepEx2.MOD_FormatItemF
Imports DeepEx2.MOD_3D_PrimaryParametricObjects
Imports DeepEx2.FRM_3D_Section
Imports DeepEx2.FRM_3D_Database_List
Imports Microsoft.Extensions.Logging
Imports Microsoft.Extensions.Configuration
Imports Networker
Imports DeepEx2.MOD_ControlVariables.CONFIGURATION_SERVER
Imports VALRANO.FRM_3D_MeshGen
Imports DeepEx2.NET_5.YieldPointLink

Imports System.Drawing.Drawing2D
Imports DeepEx2.FRM_ZedGraph
Imports DeepEx2.FRM_DeepExCorrelation
Imports DeepEx2.MOD_CrossSectionPlan
Imports dxLINK
Imports System.Runtime.CompilerServices

Partial Module MOD_3D_Wizard
Partial Class WizardDeepEX3D

    Public Shared Function GenerateVerticalCrossSectionStationItemsViewFromSubwayLine(ByRef U As SubwayAlignment, ByRef OffSet As Double, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep) As List(Of SubwayVerticalViewItem)

        ' V0 is the centerline at zero offset and is only the reference for projecting stations; V
        ' is the path at the requested offset that gets cut, filtered and measured.
        Dim V0 As New List(Of Node3D)
        V0 = U.GenerateFullPathPointListWithElevations(0)
        Dim V As New List(Of Node3D)
        V = U.GenerateFullPathPointListWithElevations(OffSet)


        '2021_11_20
        For Each ST In U.Stations
            ' Each edge of an inner-track station polygon is intersected with the path, and V is
            ' replaced by the returned path, so crossing points become vertices and later segments
            ' split exactly at station boundaries.
            If ST.RelationToTunnelingWorks = StationTemplate.StationTemplRelationToTunnelingWorks.innerTrack Then
                Dim VSt As List(Of Node3D) = ST.GenerateNodes
                If VSt IsNot Nothing Then
                    Dim V2 As New List(Of Node3D)
                    For kk = 0 To VSt.Count - 2
                        V = Path3D_Segment_Intersect_ListNewPath(V, VSt(kk), VSt(kk + 1), V2)
                    Next
                End If
            End If
        Next


        ' SctX holds one station per vertex of V, in the same index order; the first is 0 and the
        ' last is always the StationX of the alignment's final point, whatever the measured
        ' length.
        Dim SctX As New List(Of Double)
        SctX.Add(0)
        ' With an offset, inner vertices are projected onto the centerline so their stations
        ' follow centerline chainage. Without one, plan distances are summed, e.g. vertices (0,0),
        ' (3,4), (3,10) give 0, 5, then the alignment's end station.
        If OffSet <> 0 Then
            For i = 1 To V.Count - 2

                SctX.Add(U.GetNodeStationAtProjection(V(i), V0))

            Next
            SctX.Add(U.Points(U.Points.Count - 1).StationX)
        Else
            For i = 1 To V.Count - 2

                SctX.Add(SctX(i - 1) + Node_DistancePlan(V(i - 1), V(i)))

            Next
            SctX.Add(U.Points(U.Points.Count - 1).StationX)
        End If


        ' Each consecutive pair of V becomes a two-point path of cloned nodes, so Q(i) starts as
        ' segment i of V.
        Dim Q As New List(Of NodePath3D)
        For i = 0 To V.Count - 2
            Dim GbV As New List(Of Node3D)
            GbV.Add(V(i).Clone)
            GbV.Add(V(i + 1).Clone)
            Dim GbQ As New NodePath3D
            GbQ.PT.AddRange(GbV)
            Q.Add(GbQ)
        Next

        Dim ki As Integer
        Dim kj As Integer
        Dim lastIndex As Integer = Q.Count - 1
        'Given ListNodePath, make sure that every segment is included in a polygon
        For i = lastIndex To 0 Step -1
            Dim midPoint As New Node3D
            midPoint.X = 1 / 2 * (Q(i).PT(0).X + Q(i).PT(1).X)
            midPoint.Y = 1 / 2 * (Q(i).PT(0).Y + Q(i).PT(1).Y)
            Dim ISINSIDE As Boolean = False
            For Each SL In U.Stations
                Dim RWcoords As List(Of Node3D) = SL.GenerateNodes
                If PointInPolygon(RWcoords, midPoint.X, midPoint.Y) Then ISINSIDE = True
            Next
            If ISINSIDE = False Then
                Q.RemoveAt(i)
            End If
        Next

        ' ki marks the first segment of the run being built; lastIndex is -1 when nothing
        ' survived, and then no runs are produced.
        ki = 0
        kj = 0
        lastIndex = Q.Count - 1


        Dim Q2 As New List(Of NodePath3D)
        For i = 0 To lastIndex
            If i + 1 <= lastIndex Then
                ' Runs chain only while a segment's end equals the next start exactly in X and Y.
                ' Example: A-B, B-C, D-E give the runs A-B-C and D-E.
                If Q(i).PT(1).X = Q(i + 1).PT(0).X And Q(i).PT(1).Y = Q(i + 1).PT(0).Y Then
                    kj = i + 1
                Else
                    Dim runPath As New NodePath3D

                    runPath.PT.Add(Q(ki).PT(0).Clone)
                    kj = i
                    For ii = ki To kj
                        runPath.PT.Add(Q(ii).PT(1).Clone)
                    Next

                    Q2.Add(runPath)
                    ki = i + 1
                End If
            Else


                ' The last segment always closes the final run, built from Q(ki) to the end.
                Dim runPath As New NodePath3D

                runPath.PT.Add(Q(ki).PT(0).Clone)
                kj = i
                For ii = ki To kj
                    runPath.PT.Add(Q(ii).PT(1).Clone)
                Next

                Q2.Add(runPath)
                Exit For
            End If

        Next

        Dim VV As New List(Of SubwayVerticalViewItem)
        For Each qip In Q2


            ' The first segment midpoint found inside a station polygon decides the run's station;
            ' the GoTo then skips the rest of the run, so each run yields at most one item.
            If qip.PT.Count > 1 Then
                For i = 0 To qip.PT.Count - 2
                    Dim midPoint As New Node3D
                    midPoint.X = 1 / 2 * (qip.PT(i).X + qip.PT(i + 1).X)
                    midPoint.Y = 1 / 2 * (qip.PT(i).Y + qip.PT(i + 1).Y)
                    Dim STID As Integer = -1
                    For Each ST In U.Stations
                        ' STID counts every station in list order, so STATION_INDX is the
                        ' station's position in U.Stations.
                        STID = STID + 1
                        Dim RWcoords As List(Of Node3D) = ST.GenerateNodes
                        If PointInPolygon(RWcoords, midPoint.X, midPoint.Y) Then
                            Dim L1 As New List(Of Integer)
                            ' Each run vertex is mapped to the first V index that matches it in
                            ' plan with the argument 4; the first and last matches pick the run's
                            ' stations from SctX.
                            For j = 0 To qip.PT.Count - 1
                                For k1 = 0 To V.Count - 1
                                    If V(k1).NodeMatchesToPlan(qip.PT(j), 4) Then L1.Add(k1) : Exit For
                                Next
                            Next

                            If L1.Count > 0 Then
                                Dim I0 As New SubwayVerticalViewItem
                                I0.MyLine.PT.Add(qip.PT(0).Clone)
                                I0.MyLine.PT.Add(qip.PT(qip.PT.Count - 1).Clone)
                                ' Both line ends and both bottoms take the station base elevation,
                                ' so the item is flat at the station floor.
                                I0.MyLine.PT(0).Z = ST.EL_BASE
                                I0.MyLine.PT(1).Z = ST.EL_BASE

                                I0.BOTZ.Add(ST.EL_BASE)
                                I0.BOTZ.Add(ST.EL_BASE)
                                I0.Xpos.Add(SctX(L1(0)))

                                I0.Xpos.Add(SctX(L1(L1.Count - 1)))
                                ' Xpos is put in ascending order before the ground elevation is
                                ' read at each end.
                                If I0.Xpos(1) < I0.Xpos(0) Then Call SwapValues(I0.Xpos(1), I0.Xpos(0))
                                I0.TOPZ.Add(U.GetQuickGroundElevation(I0.Xpos(0)))
                                I0.TOPZ.Add(U.GetQuickGroundElevation(I0.Xpos(1)))
                                I0.TYPE = 1
                                I0.Name = "STATION " & ST.Name
                                I0.STATION_TAG = ST.Name
                                I0.STATION_INDX = STID
                                VV.Add(I0)
                                GoTo NextRname
                            End If

                        End If

                    Next
                Next
NextRname:

            End If
        Next

        Return VV

    End Function

    ''' <summary>
    ''' The section always follows the zero-offset centerline, and the tag is written back only when
    ''' it changes, so a newly created section is found again on the next call.
    ''' </summary>
    Public Shared Sub GenerateGeotechSectionsAlongSubwayLine(ByRef U As SubwayAlignment, ByRef OffSet As Double, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep)

        Dim V As New List(Of Node3D)
        V = U.GenerateFullPathPointListWithElevations(0)
        Dim T As String
        T = GenerateGeotechSectionsAlongNodes(P3, V, U.GeoSectionTag, "Subway line: " & U.Name)

        If T <> U.GeoSectionTag Then U.GeoSectionTag = T


    End Sub

    'Given a list of Nodes3D, creates a geotechnical section along the path of nodes
    'CAUTION: This is the generic function that just requires a list of nodes - DO not confuse with the GenerateGeotechSectionsAlongSubwayLine that specifically works for a subway line
    'DOES NOT WORK IN THREADED MODE

    Public Shared Function GenerateGeotechSectionsAlongNodes(ByRef P3 As Project3D_Deep, ByRef V As List(Of Node3D), ByRef GeoSectionTag As String, Optional ByRef BaseDescribe As String = "Tunnel") As String

        '1) Create new cross section or generate cross section
        Dim C0 As CrossSectionPlan
        ' An existing section with this tag is reused; otherwise a new one takes the project's
        ' next tag and is marked new, so it is added to P3.GeoSections once, at the end.
        C0 = CrossSectionPlan.GetFromTag(GeoSectionTag, P3.GeoSections)
        Dim NEW_C0 As Boolean
        If C0 Is Nothing Then
            C0 = New CrossSectionPlan(P3.GetNextGeoSectionTag)
            NEW_C0 = True
        End If

        ' The path is rebuilt from scratch each call, so a reused section takes the new node list
        ' as an open path.
        C0.Path = New PointPerimeter
        C0.Path.Type = enumPerimeterType.GeoSectionPath
        C0.Name = "Long. Section " & BaseDescribe

        For Each v1 In V
            C0.Path.PT.Add(New sNodeCl With {.X = v1.X, .Y = v1.Y, .Z = v1.Z})
        Next
        C0.Path.IsOpen = True

        ' With no nodes nothing is regenerated or added, but the tag is still returned.
        If C0.Path.PT.Count > 0 Then
            If NEW_C0 Then
                Dim Frm_C0 As New FRM_CrossSectionPlan(C0)
            End If
            C0.Regen()
            C0.FenceDiagrambottomlength = 48
            C0.FenceDiagramtoplength = 52

            'Modif 2019_07_05
            Try
                C0.generate_fenced_diagramm = False
                C0.show_fencediagram = True
                C0.GenerateFenceDiagramItems(P3)
            Catch ex As Exception
                Dim T As Integer = 1
            End Try
            If NEW_C0 Then P3.GeoSections.Add(C0)
        End If

        Return C0.Tag

    End Function

    ''' <summary>
    ''' Every segment V(i)-V(i+1) is tested against each network; j is passed so results carry the
    ''' network index. Results come in segment-then-network order, and fewer than two nodes give an
    ''' empty list.
    ''' </summary>
    Public Shared Function ListOfUtilityIntersectionsAlongNodePath(ByRef V As List(Of Node3D), ByRef P3 As Project3D_Deep, Optional ExclusionList As List(Of Integer) = Nothing) As List(Of UtilityIntersectionTemp)

        '2023_02_20
        Dim L0 As New List(Of UtilityIntersectionTemp)
        If ExclusionList Is Nothing Then
            For i = 0 To V.Count - 2
                For j = 0 To P3.UtilityNetworks.Count - 1
                    Dim L1 As New List(Of UtilityIntersectionTemp)
                    L1 = P3.UtilityNetworks(j).ListOfIntersectionPointsWithLineWithItmlList(V(i), V(i + 1), j)
                    If L1.Count > 0 Then
                        L0.AddRange(L1)
                    End If
                Next
            Next

        Else
            For i = 0 To V.Count - 2
                For j = 0 To P3.UtilityNetworks.Count - 1
                    If Not ExclusionList.Contains(j) Then
                        Dim L1 As New List(Of UtilityIntersectionTemp)
                        L1 = P3.UtilityNetworks(j).ListOfIntersectionPointsWithLineWithItmlList(V(i), V(i + 1), j)
                        If L1.Count > 0 Then
                            L0.AddRange(L1)
                        End If
                    End If
                Next
            Next
        End If
        Return L0
    End Function

    Public Shared Function ListOfUtilityIntersectionsAlongNodePathWithIntersectionLimit(ByRef V As List(Of Node3D), ByRef P3 As Project3D_Deep, ByRef THETARAD_DIF_LIMIT As Double, Optional ExclusionList As List(Of Integer) = Nothing) As List(Of UtilityIntersectionTemp)

        Dim L0 As New List(Of UtilityIntersectionTemp)
        ' The same search, but THETARAD_DIF_LIMIT is passed to each network's intersection test.
        If ExclusionList Is Nothing Then
            For i = 0 To V.Count - 2
                For j = 0 To P3.UtilityNetworks.Count - 1
                    Dim L1 As New List(Of UtilityIntersectionTemp)
                    L1 = P3.UtilityNetworks(j).ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(V(i), V(i + 1), j, THETARAD_DIF_LIMIT)
                    If L1.Count > 0 Then
                        L0.AddRange(L1)
                    End If
                Next
            Next

        Else
            For i = 0 To V.Count - 2
                For j = 0 To P3.UtilityNetworks.Count - 1
                    If Not ExclusionList.Contains(j) Then
                        Dim L1 As New List(Of UtilityIntersectionTemp)
                        L1 = P3.UtilityNetworks(j).ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(V(i), V(i + 1), j, THETARAD_DIF_LIMIT)
                        If L1.Count > 0 Then
                            L0.AddRange(L1)
                        End If
                    End If
                Next
            Next
        End If
        Return L0
    End Function

    Public Shared Function GenerateTunnelInstancesForViewingAtCrossSection(ByRef O As ItemLineSegment, ByRef P3 As Project3D_Deep, ByRef ExclusionList As List(Of Integer), OptConsiderIntersectionLimits As Boolean) As List(Of TunnelInstance)
        Dim V As New List(Of Node3D)
        ' Converts the segment into its node list and uses the node-path overload.
        V = O.ReturnNodeList
        Return GenerateTunnelInstancesForViewingAtCrossSection(V, P3, ExclusionList, OptConsiderIntersectionLimits)
    End Function

    Public Shared Function GenerateTunnelInstancesForViewingAtCrossSection(ByRef V As List(Of Node3D), ByRef P3 As Project3D_Deep, ByRef ExclusionList As List(Of Integer), OptConsiderIntersectionLimits As Boolean) As List(Of TunnelInstance)

        Dim LTI As New List(Of TunnelInstance)

        '2023_02_20
        If P3.UtilityNetworks Is Nothing Then Return Nothing
        If P3.UtilityNetworks.Count = 0 Then Return Nothing

        Dim NEW_TI As TunnelInstance
        LTI = New List(Of TunnelInstance)

        '2023_02_20
        Dim L0 As New List(Of UtilityIntersectionTemp)
        If OptConsiderIntersectionLimits Then
            ' 0.5235987755982988 rad is π/6, i.e. 30 degrees.
            L0 = ListOfUtilityIntersectionsAlongNodePathWithIntersectionLimit(V, P3, 0.5235987755982988, ExclusionList)
        Else
            L0 = ListOfUtilityIntersectionsAlongNodePath(V, P3, ExclusionList)
        End If

        'End Modif 2023_02_20

        If L0 Is Nothing Then Return Nothing
        If L0.Count = 0 Then Return Nothing

        Dim ML As Integer
        Dim LS3D As New List(Of Double)
        LS3D.Add(0)
        For j = 1 To V.Count - 1
            LS3D.Add(LS3D(j - 1) + Node_DistancePlan(V(j - 1), V(j)))
        Next
        ML = P3.MaxNumberOfStages
        ' Each point in liss.N gives one instance at the point's Z. Its x is the point's station
        ' found by projection onto V, and its section tag is read at item point liss.Itms(i), so N
        ' and Itms are index-aligned.
        For Each L1 In L0
            For Each liss In L1.Itms
                If liss.N.Count > 0 Then
                    For i = 0 To liss.N.Count - 1
                        NEW_TI = New TunnelInstance
                        NEW_TI.z = liss.N(i).Z
                        NEW_TI.x = SubwayAlignment.GetNodeStationAtProjectionGeneral(Node3D.FromNode(liss.N(i)), V)
                        NEW_TI.SectionTag = P3.UtilityNetworks(L1.ItemIndex).Items(liss.ItemIndex).GetSectionTagAtItemPoint(liss.Itms(i))
                        Dim j0 As Integer

                        j0 = -1

                        Dim lip As ItemLinePoint = P3.UtilityNetworks(L1.ItemIndex).Items(liss.ItemIndex).Items(liss.Itms(i))
                        Dim lis1 As ItemLineSegment = P3.UtilityNetworks(L1.ItemIndex).Items(liss.ItemIndex)

                        ' Finds the first stage from 0 to ML where the segment is active and
                        ' active at this point. The instance is activated from that stage, and
                        ' earlier stages are switched off. If no stage qualifies, j0 stays -1 and
                        ' nothing changes; with j0 = 0 there is nothing to switch off.
                        For ksd = 0 To ML
                            If lis1.IsActive(ksd) Then

                                If lis1.IsActiveGeneral(ksd, lip, lip) Then
                                    NEW_TI.ActivateFromStage(ksd, ML)
                                    j0 = ksd
                                    Exit For
                                End If

                            End If
                        Next

                        If j0 > 0 Then
                            For ksd = 0 To j0 - 1
                                NEW_TI.DeactivateFullForStage(ksd)
                            Next
                        End If

                        ' Regeneration uses the project's tunnel sections, linings and general
                        ' info. The same stage search is then applied again, so the listed
                        ' instance carries the activation state after regeneration.
                        DeepCommandCenter.RegenerateAndSetTunnelInstance(NEW_TI, 0, P3.TunnelSections, P3.Linings, ML, P3.GeneralInfo)

                        For ksd = 0 To ML
                            If lis1.IsActive(ksd) Then
                                If lis1.IsActiveGeneral(ksd, lip, lip) Then
                                    NEW_TI.ActivateFromStage(ksd, ML)
                                    j0 = ksd
                                    Exit For
                                End If
                            End If
                        Next
                        If j0 > 0 Then
                            For ksd = 0 To j0 - 1
                                NEW_TI.DeactivateFullForStage(ksd)
                            Next
                        End If
                        LTI.Add(NEW_TI)
                    Next
                End If
            Next
        Next
        Return LTI

    End Function

End Class

End Module
