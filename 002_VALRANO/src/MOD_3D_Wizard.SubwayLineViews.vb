' Turns a subway alignment into tunnel geometry in two ways. One function builds a utility network
' of item-line segments for the centre line and for the two side lines of double tunnels. The
' other builds vertical view items that carry station positions and top and bottom levels. Both
' first run the same preparation: build a path for OffSet, cut it at the outlines of stations
' whose relation to tunnelling is 0, and give each node a station value. They then split that path
' into two-node pieces, drop pieces inside any station outline and rejoin the rest into continuous
' runs. Each run is then divided wherever the applicable construction section changes.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports vb = Microsoft.VisualBasic

Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D

        'Cast iron lining initial(vertical irrelevant) offsets
        Public Shared Function GenerateTunnelItemLinesFromSubwayLine(ByRef u As SubwayAlignment, ByRef OffSet As Double, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep) As UtilityNetwork

            'TR1
            Dim A As Double = 0

            ' The path built with 0 is used only as the reference for projecting nodes to stations
            ' when OffSet is nonzero; jackNodes is the path that is cut, split and turned into
            ' items.
            Dim HORIZON_NODES = u.GenerateFullPathPointListWithElevations(A)
            Dim jackNodes = New List(Of Node3D)
            jackNodes = u.GenerateFullPathPointListWithElevations(OffSet)

            'Separate Stations
            For Each s In u.Stations
                ' Only stations whose RelationToTunnelingWorks is 0 cut the path here, while the
                ' midpoint test further down checks every station regardless of that value.
                If s.RelationToTunnelingWorks = 0 Then
                    Dim stNds = s.GenerateNodes()
                    If stNds IsNot Nothing Then
                        Dim STINT As New List(Of Node3D)
                        For s1 = 0 To stNds.Count - 2
                            ' Each outline edge is intersected with the current path and the
                            ' returned path replaces jackNodes, so later edges work on the already
                            ' cut path; STINT is the same list for all edges of one station.
                            Dim newSTINT = Path3D_Segment_Intersect_ListNewPath(jackNodes, stNds(s1), stNds(s1 + 1), STINT)
                            jackNodes = newSTINT
                        Next
                    End If
                End If
            Next

            'The station at the jacknode
            Dim JACK_STA As Double
            Dim JACK_NODE_STA As New List(Of Double)
            ' JACK_NODE_STA is kept aligned with jackNodes by index: entry i is the station of
            ' node i, starting at 0 for the first node and ending with the StationX of the
            ' alignment's last point.
            JACK_NODE_STA.Add(0)


            ' With a nonzero offset the nodes lie off the reference path, so each interior node's
            ' station comes from projecting it onto HORIZON_NODES.
            If OffSet <> 0 Then
                For i = 1 To jackNodes.Count - 2
                    JACK_STA = u.GetNodeStationAtProjection(jackNodes(i), HORIZON_NODES)
                    JACK_NODE_STA.Add(JACK_STA)
                Next
                JACK_NODE_STA.Add(u.Points(u.Points.Count - 1).StationX)
            Else
                'ROUGHLY THE SAME
                For i = 1 To jackNodes.Count - 2
                    ' With no offset the station accumulates plan distance between consecutive
                    ' nodes, e.g. nodes 12 m and then 8 m apart give 0, 12, 20; the end is still
                    ' forced to the alignment's last StationX.
                    JACK_NODE_STA.Add(JACK_NODE_STA(i - 1) + Node_DistancePlan(jackNodes(i - 1), jackNodes(i)))
                Next
                JACK_NODE_STA.Add(u.Points(u.Points.Count - 1).StationX)
            End If


            'Separate the Local Paths
            Dim ChainagePaths = New List(Of NodePath3D)
            ' Every consecutive pair of nodes becomes its own two-node path of clones, so removing
            ' pieces below never touches jackNodes, which is still needed for the index lookups.
            For i = 0 To jackNodes.Count - 2
                Dim lns = New List(Of Node3D)
                lns.Add(jackNodes(i).Clone)
                lns.Add(jackNodes(i + 1).Clone)
                Dim p As New NodePath3D
                p.PT.AddRange(lns)
                ChainagePaths.Add(p)
            Next

            'REMOVE INSIDE STATIONS
            Dim MY_LAST_INDEX = ChainagePaths.Count - 1
            ' Walks backwards so RemoveAt does not shift pieces still to be visited; a piece is
            ' dropped when its plan midpoint lies inside any station outline, and Exit For stops
            ' at the first matching station so the piece is removed only once.
            For i = MY_LAST_INDEX To 0 Step -1
                Dim Joint = New Node3D
                Joint.X = 0.5 * (ChainagePaths(i).PT(0).X + ChainagePaths(i).PT(1).X)
                Joint.Y = 0.5 * (ChainagePaths(i).PT(0).Y + ChainagePaths(i).PT(1).Y)
                For Each st In u.Stations
                    Dim ExcavationPoly = st.GenerateNodes()
                    If PointInPolygon(ExcavationPoly, Joint.X, Joint.Y) = True Then
                        ChainagePaths.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next

            Dim start_index = 0
            Dim end_index = 0

            MY_LAST_INDEX = ChainagePaths.Count - 1


            'the map of the segments is here
            Dim tempChainagePaths = New List(Of NodePath3D)
            For i = 0 To MY_LAST_INDEX
                'Empty path
                If i + 1 <= MY_LAST_INDEX Then
                    ' Pieces join when the end of one and the start of the next have exactly equal
                    ' X and Y; the gap left by a removed piece breaks the run.
                    If ChainagePaths(i).PT(1).X = ChainagePaths(i + 1).PT(0).X And ChainagePaths(i).PT(1).Y = ChainagePaths(i + 1).PT(0).Y Then
                        end_index = i + 1
                    Else
                        ' Closes the current run: the start node of piece start_index followed by
                        ' the end node of every piece up to i. E.g. with pieces a-b, b-c, d-e the
                        ' run at i=1 is a,b,c and start_index moves to 2.
                        Dim lnpath As New NodePath3D
                        lnpath.PT.Add(ChainagePaths(start_index).PT(0).Clone)
                        end_index = i
                        For j = start_index To end_index
                            lnpath.PT.Add(ChainagePaths(j).PT(1).Clone)
                        Next

                        'For LPF
                        tempChainagePaths.Add(lnpath)
                        start_index = i + 1
                    End If
                Else
                    ' The last piece closes whatever run is still open, giving d,e in the example
                    ' above; with no pieces left the loop never runs and no runs are produced.
                    Dim lnpath As New NodePath3D
                    lnpath.PT.Add(ChainagePaths(start_index).PT(0).Clone)

                    end_index = i
                    For j = start_index To end_index
                        lnpath.PT.Add(ChainagePaths(j).PT(1).Clone)
                    Next

                    'For LPF
                    tempChainagePaths.Add(lnpath)
                    Exit For
                End If
            Next


            ' Every segment built in both passes below is added to this one network, which is
            ' returned.
            Dim X As UtilityNetwork = New UtilityNetwork(True)

            'The cast iron with SIDE OFFSETS ONLY VIA LPF
            'LPF
            Dim TunnelConstructionSequence = New List(Of Integer)
            ' Sequence 0 selects the sections for the centre-line pass; the list is passed with
            ' every section query in this pass.
            TunnelConstructionSequence.Add(0)

            ' PatternNumber is shared by both passes and never reset, so point names stay distinct
            ' within the returned network.
            Dim PatternNumber As Integer = -1

            For Each segP In tempChainagePaths
                If segP.PT.Count > 1 Then
                    'HARMONIZATION
                    'Refer to Station at
                    Dim IndexAtStation = New List(Of Integer)
                    ' Maps each run point back to the first jackNodes index that matches it in
                    ' plan (NodeMatchesToPlan is given 4), so the point's station can be read from
                    ' JACK_NODE_STA.
                    For s = 0 To segP.PT.Count - 1
                        For myS = 0 To jackNodes.Count - 1
                            If jackNodes(myS).NodeMatchesToPlan(segP.PT(s), 4) = True Then
                                IndexAtStation.Add(myS)
                                Exit For
                            End If
                        Next
                    Next

                    Dim APPLICABLE_SECTION = New List(Of Integer)
                    For n = 0 To IndexAtStation.Count - 1
                        APPLICABLE_SECTION.Add(SubwayConstructionSection.ReturnApplicableIndexAtStation(JACK_NODE_STA(IndexAtStation(n)), u.ConstructionSections, TunnelConstructionSequence))
                    Next

                    MY_LAST_INDEX = IndexAtStation.Count - 1

                    For s = 0 To MY_LAST_INDEX - 1
                        ' Sections are probed 0.1 past this node and 0.1 before the following
                        ' ones, so a node lying exactly on a section boundary is judged by the
                        ' interval on each side and not by the boundary itself.
                        Dim stationAfter = JACK_NODE_STA(IndexAtStation(s)) + 0.1
                        Dim ap1 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationAfter, u.ConstructionSections, TunnelConstructionSequence)

                        ' A node whose forward probe finds no section starts no run; the loop
                        ' simply moves on to the next node.
                        If ap1 >= 0 Then
                            Dim last_s = -1
                            ' Extends the run while the probe before node k gives the same section
                            ' as ap1; a different or negative result ends it. E.g. stations 0, 10,
                            ' 20, 30 with section A over 0–20 and B over 20–30: from s=0, 9.9 and
                            ' 19.9 give A and 29.9 gives B, so last_s=2.
                            For k = s + 1 To MY_LAST_INDEX
                                Dim stationBefore = JACK_NODE_STA(IndexAtStation(k)) - 0.1
                                Dim ap2 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationBefore, u.ConstructionSections, TunnelConstructionSequence)

                                If ap2 >= 0 Then
                                    If ap2 = ap1 Then
                                        last_s = k
                                    Else
                                        Exit For
                                    End If
                                Else
                                    'We will see there
                                    Exit For
                                End If
                            Next

                            'PATTERN
                            If last_s > s Then
                                ' A run needs at least two nodes; the segment is named by its
                                ' first and last stations rounded to three decimals, and each
                                ' point gets the section's tag, scale 1 and a running P number.
                                Dim S1 = New ItemLineSegment(True)
                                S1.NAME = "ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(s)), 3) & "-" & Math.Round(JACK_NODE_STA(IndexAtStation(last_s)), 3)
                                S1.UseSameSection = True
                                S1.SECTION_TAG = u.ConstructionSections(ap1).TUNNEL_SECTION_TAG
                                For myk = s To last_s
                                    PatternNumber += 1
                                    Dim p1 = New ItemLinePoint(True)
                                    p1.SCLX = 1
                                    p1.SCLY = 1
                                    p1.SECTION_TAG = S1.SECTION_TAG
                                    p1.Name = "P" & (PatternNumber).ToString & ", ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(myk)), 3)
                                    p1.N1.x = segP.PT(myk).X
                                    p1.N1.y = segP.PT(myk).Y
                                    p1.N1.z = segP.PT(myk).Z
                                    S1.Items.Add(p1)
                                Next
                                X.Items.Add(S1)
                                ' Setting s to last_s-1 lets Next move to last_s, so the next run
                                ' starts on the node that ended this one; in the example the
                                ' second run covers nodes 2 to 3 with section B.
                                s = last_s - 1
                            End If
                        End If
                    Next
                End If
            Next

            'SIDE LINES OF THE DOUBLE TUNNELS
            TunnelConstructionSequence.Clear()
            ' The second pass considers only sections with sequence 1 and places two lines beside
            ' the run instead of on it.
            TunnelConstructionSequence.Add(1)

            For Each segP In tempChainagePaths
                If segP.PT.Count > 1 Then
                    'Refer to Station at
                    Dim IndexAtStation = New List(Of Integer)
                    For s = 0 To segP.PT.Count - 1
                        For myS = 0 To jackNodes.Count - 1
                            If jackNodes(myS).NodeMatchesToPlan(segP.PT(s), 4) = True Then
                                IndexAtStation.Add(myS)
                                Exit For
                            End If
                        Next
                    Next

                    Dim APPLICABLE_SECTION = New List(Of Integer)
                    For n = 0 To IndexAtStation.Count - 1
                        APPLICABLE_SECTION.Add(SubwayConstructionSection.ReturnApplicableIndexAtStation(JACK_NODE_STA(IndexAtStation(n)), u.ConstructionSections, TunnelConstructionSequence))
                    Next

                    MY_LAST_INDEX = IndexAtStation.Count - 1

                    For s = 0 To MY_LAST_INDEX - 1
                        Dim stationAfter = JACK_NODE_STA(IndexAtStation(s)) + 0.1
                        Dim ap1 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationAfter, u.ConstructionSections, TunnelConstructionSequence)

                        If ap1 >= 0 Then
                            Dim last_s = -1
                            For k = s + 1 To MY_LAST_INDEX
                                Dim stationBefore = JACK_NODE_STA(IndexAtStation(k)) - 0.1
                                Dim ap2 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationBefore, u.ConstructionSections, TunnelConstructionSequence)

                                If ap2 >= 0 Then
                                    If ap2 = ap1 Then
                                        last_s = k
                                    Else
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Next

                            'PATTERN
                            If last_s > s Then
                                Dim LeftPath = New List(Of Node3D)
                                Dim RightPath = New List(Of Node3D)
                                ' The section tag is turned into a tunnel instance whose regions
                                ' give the left and right side offsets; half of the section's
                                ' double-tunnel clearance is added to each side.
                                Dim TS As TunnelSection = TunnelSection.ReturnBasedOnTag(u.ConstructionSections(ap1).TUNNEL_SECTION_TAG, P3.TunnelSections)
                                Dim TI As New TunnelInstance()
                                TI.GenerateRegions(TS, P3.GeneralInfo, P3.Linings)
                                Dim LeftOffset As Double = TI.GetLeftSideXoffset() + u.ConstructionSections(ap1).ClearananceDoubleTunnels / 2
                                Dim RightOffset As Double = TI.GetRightSideXoffset() + u.ConstructionSections(ap1).ClearananceDoubleTunnels / 2
                                ' The whole run is offset once each way in the XY plane, left with
                                ' a negative distance and right with a positive one, and nodes s
                                ' to last_s are then read from those paths by the same index as
                                ' the run.
                                LeftPath = Offset_NodePathXYplane(segP.PT, -LeftOffset, True)
                                RightPath = Offset_NodePathXYplane(segP.PT, RightOffset, True)

                                ' LN1 takes its points from the left path and names them PL, LN2
                                ' from the right path with PR names; both share one station range
                                ' and section tag.
                                Dim S1 = New ItemLineSegment(True)
                                S1.NAME = "LN1 ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(s)), 3) & "-" & Math.Round(JACK_NODE_STA(IndexAtStation(last_s)), 3)
                                S1.UseSameSection = True
                                S1.SECTION_TAG = u.ConstructionSections(ap1).TUNNEL_SECTION_TAG
                                For myk = s To last_s
                                    PatternNumber += 1
                                    Dim p1 = New ItemLinePoint(True)
                                    p1.SCLX = 1
                                    p1.SCLY = 1
                                    p1.SECTION_TAG = S1.SECTION_TAG
                                    p1.Name = "PL" & (PatternNumber).ToString & ", ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(myk)), 3)
                                    p1.N1.x = LeftPath(myk).X
                                    p1.N1.y = LeftPath(myk).Y
                                    p1.N1.z = LeftPath(myk).Z
                                    S1.Items.Add(p1)
                                Next
                                X.Items.Add(S1)

                                Dim S2 = New ItemLineSegment(True)
                                S2.NAME = "LN2 ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(s)), 3) & "-" & Math.Round(JACK_NODE_STA(IndexAtStation(last_s)), 3)
                                S2.UseSameSection = True
                                S2.SECTION_TAG = u.ConstructionSections(ap1).TUNNEL_SECTION_TAG
                                For myk = s To last_s
                                    PatternNumber += 1
                                    Dim p2 = New ItemLinePoint(True)
                                    p2.SCLX = 1
                                    p2.SCLY = 1
                                    p2.SECTION_TAG = S1.SECTION_TAG
                                    p2.Name = "PR" & (PatternNumber).ToString & ", ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(myk)), 3)
                                    p2.N1.x = RightPath(myk).X
                                    p2.N1.y = RightPath(myk).Y
                                    p2.N1.z = RightPath(myk).Z
                                    S2.Items.Add(p2)
                                Next
                                X.Items.Add(S2)
                                ' Same hand-back as in the first pass, so adjacent side-line runs
                                ' share their boundary node.
                                s = last_s - 1
                            End If
                        End If
                    Next
                End If
            Next


            X.NAME = u.Name
            If X.NAME = "" Then
                X.NAME = "Line " & P3.UtilityNetworks.Count + 1
            End If
            Return X
        End Function

        ''' <summary>
        ''' Builds the same runs as GenerateTunnelItemLinesFromSubwayLine but returns one vertical
        ''' view item per run, holding station positions, the node path and top and bottom levels
        ''' instead of item lines.
        ''' </summary>
        Public Shared Function GenerateVerticalCrossSectionViewFromSubwayLine(ByRef u As SubwayAlignment, ByRef OffSet As Double, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep) As List(Of SubwayVerticalViewItem)

            'TR1
            Dim A As Double = 0

            Dim HORIZON_NODES = u.GenerateFullPathPointListWithElevations(A)
            Dim jackNodes = New List(Of Node3D)
            jackNodes = u.GenerateFullPathPointListWithElevations(OffSet)

            'Separate Stations
            For Each s In u.Stations
                ' The preparation from here to the run merging repeats the first function step for
                ' step, so a change to one should be mirrored in the other to keep both outputs on
                ' the same runs.
                If s.RelationToTunnelingWorks = 0 Then
                    Dim stNds = s.GenerateNodes()
                    If stNds IsNot Nothing Then
                        Dim STINT As New List(Of Node3D)
                        For s1 = 0 To stNds.Count - 2
                            Dim newSTINT = Path3D_Segment_Intersect_ListNewPath(jackNodes, stNds(s1), stNds(s1 + 1), STINT)
                            jackNodes = newSTINT
                        Next
                    End If
                End If
            Next

            Dim JACK_STA As Double
            Dim JACK_NODE_STA As New List(Of Double)
            JACK_NODE_STA.Add(0)

            If OffSet <> 0 Then
                For i = 1 To jackNodes.Count - 2
                    JACK_STA = u.GetNodeStationAtProjection(jackNodes(i), HORIZON_NODES)
                    JACK_NODE_STA.Add(JACK_STA)
                Next
                JACK_NODE_STA.Add(u.Points(u.Points.Count - 1).StationX)
            Else
                'ROUGHLY THE SAME
                For i = 1 To jackNodes.Count - 2
                    JACK_NODE_STA.Add(JACK_NODE_STA(i - 1) + Node_DistancePlan(jackNodes(i - 1), jackNodes(i)))
                Next
                JACK_NODE_STA.Add(u.Points(u.Points.Count - 1).StationX)
            End If

            'Separate the Local Paths
            Dim ChainagePaths = New List(Of NodePath3D)
            For i = 0 To jackNodes.Count - 2
                Dim lns = New List(Of Node3D)
                lns.Add(jackNodes(i).Clone)
                lns.Add(jackNodes(i + 1).Clone)
                Dim p As New NodePath3D
                p.PT.AddRange(lns)
                ChainagePaths.Add(p)
            Next

            'REMOVE INSIDE STATIONS
            Dim MY_LAST_INDEX = ChainagePaths.Count - 1
            For i = MY_LAST_INDEX To 0 Step -1
                Dim Joint = New Node3D
                Joint.X = 0.5 * (ChainagePaths(i).PT(0).X + ChainagePaths(i).PT(1).X)
                Joint.Y = 0.5 * (ChainagePaths(i).PT(0).Y + ChainagePaths(i).PT(1).Y)
                For Each st In u.Stations
                    Dim ExcavationPoly = st.GenerateNodes()
                    If PointInPolygon(ExcavationPoly, Joint.X, Joint.Y) = True Then
                        ChainagePaths.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next

            Dim start_index = 0
            Dim end_index = 0

            MY_LAST_INDEX = ChainagePaths.Count - 1


            'the map of the segments is here
            Dim tempChainagePaths = New List(Of NodePath3D)
            For i = 0 To MY_LAST_INDEX
                'Empty path
                If i + 1 <= MY_LAST_INDEX Then
                    If ChainagePaths(i).PT(1).X = ChainagePaths(i + 1).PT(0).X And ChainagePaths(i).PT(1).Y = ChainagePaths(i + 1).PT(0).Y Then
                        end_index = i + 1
                    Else
                        Dim lnpath As New NodePath3D
                        lnpath.PT.Add(ChainagePaths(start_index).PT(0).Clone)
                        end_index = i
                        For j = start_index To end_index
                            lnpath.PT.Add(ChainagePaths(j).PT(1).Clone)
                        Next

                        'For LPF
                        tempChainagePaths.Add(lnpath)
                        start_index = i + 1
                    End If
                Else
                    Dim lnpath As New NodePath3D
                    lnpath.PT.Add(ChainagePaths(start_index).PT(0).Clone)

                    end_index = i
                    For j = start_index To end_index
                        lnpath.PT.Add(ChainagePaths(j).PT(1).Clone)
                    Next

                    'For LPF
                    tempChainagePaths.Add(lnpath)
                    Exit For
                End If
            Next

            Dim VIEW As New List(Of SubwayVerticalViewItem)

            'LPF
            Dim TunnelConstructionSequence = New List(Of Integer)
            ' Both sequence values are accepted here, so centre-line and double-tunnel sections
            ' appear in one list, and a run continues only while the same section index is
            ' returned.
            TunnelConstructionSequence.Add(0)
            TunnelConstructionSequence.Add(1)

            Dim PatternNumber As Integer = -1

            For Each segP In tempChainagePaths
                If segP.PT.Count > 1 Then
                    'HARMONIZATION
                    'Refer to Station at
                    Dim IndexAtStation = New List(Of Integer)
                    For s = 0 To segP.PT.Count - 1
                        For myS = 0 To jackNodes.Count - 1
                            If jackNodes(myS).NodeMatchesToPlan(segP.PT(s), 4) = True Then
                                IndexAtStation.Add(myS)
                                Exit For
                            End If
                        Next
                    Next

                    Dim APPLICABLE_SECTION = New List(Of Integer)
                    For n = 0 To IndexAtStation.Count - 1
                        APPLICABLE_SECTION.Add(SubwayConstructionSection.ReturnApplicableIndexAtStation(JACK_NODE_STA(IndexAtStation(n)), u.ConstructionSections, TunnelConstructionSequence))
                    Next

                    MY_LAST_INDEX = IndexAtStation.Count - 1

                    For s = 0 To MY_LAST_INDEX - 1
                        Dim stationAfter = JACK_NODE_STA(IndexAtStation(s)) + 0.1
                        ' As in the first function, the forward and backward 0.1 probes decide the
                        ' section on each side of a node that sits on a boundary.
                        Dim ap1 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationAfter, u.ConstructionSections, TunnelConstructionSequence)

                        If ap1 >= 0 Then
                            Dim last_s = -1
                            For k = s + 1 To MY_LAST_INDEX
                                Dim stationBefore = JACK_NODE_STA(IndexAtStation(k)) - 0.1
                                Dim ap2 = SubwayConstructionSection.ReturnApplicableIndexAtStation(stationBefore, u.ConstructionSections, TunnelConstructionSequence)

                                If ap2 >= 0 Then
                                    If ap2 = ap1 Then
                                        last_s = k
                                    Else
                                        Exit For
                                    End If
                                Else
                                    'We will see there
                                    Exit For
                                End If
                            Next

                            'PATTERN
                            If last_s > s Then
                                Dim V1 As New SubwayVerticalViewItem()
                                V1.TUNNEL_TAG = u.ConstructionSections(ap1).TUNNEL_SECTION_TAG

                                Dim T As TunnelSection = TunnelSection.ReturnBasedOnTag(V1.TUNNEL_TAG, P3.TunnelSections)

                                ' Without a matching tunnel section the band defaults to 1 above
                                ' and 1 below each node level.
                                Dim DeltaTop As Double = 1
                                Dim DeltaBot As Double = 1
                                If T IsNot Nothing Then
                                    Dim G As New TunnelInstance()
                                    G.GenerateRegions(T, P3.GeneralInfo, P3.Linings)
                                    ' The band comes from the first model's outer boundary: its
                                    ' max Y minus G.z above the node, and G.z minus its min Y
                                    ' below it.
                                    DeltaTop = G.Models.Item(0).outer.GetMaxY - G.z
                                    DeltaBot = G.z - G.Models.Item(0).outer.GetMinY
                                End If


                                V1.MyLine = New NodePath3D()


                                V1.Name = "ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(s)), 3) & "-" & Math.Round(JACK_NODE_STA(IndexAtStation(last_s)), 3)

                                Dim myLineCounter As Integer = -1
                                For myk = s To last_s
                                    myLineCounter += 1
                                    PatternNumber += 1

                                    ' Xpos, MyLine, TOPZ and BOTZ are filled in step, one entry
                                    ' per node, so they keep the same length; e.g. node Z -20 with
                                    ' DeltaTop 3 and DeltaBot 2.5 gives TOPZ -17 and BOTZ -22.5.
                                    V1.Xpos.Add(JACK_NODE_STA(IndexAtStation(myk)))
                                    V1.MyLine.PT.Add(segP.PT(myk).Clone)
                                    ' myLineCounter indexes the node just added to MyLine, which
                                    ' starts empty for each item, so the name is set on the clone
                                    ' and segP's own node is left unchanged.
                                    V1.MyLine.PT(myLineCounter).Name = "P" & (PatternNumber).ToString & ", ST: " & Math.Round(JACK_NODE_STA(IndexAtStation(myk)), 3)

                                    V1.TOPZ.Add(segP.PT(myk).Z + DeltaTop)
                                    V1.BOTZ.Add(segP.PT(myk).Z - DeltaBot)
                                Next
                                VIEW.Add(V1)

                                ' Handing back to last_s makes consecutive view items share their
                                ' boundary station and node.
                                s = last_s - 1
                            End If
                        End If
                    Next
                End If
            Next
            ' Runs whose forward probe finds no section, or that would hold a single node, add
            ' nothing, so the list can be empty.
            Return VIEW
        End Function
    End Class


End Module
