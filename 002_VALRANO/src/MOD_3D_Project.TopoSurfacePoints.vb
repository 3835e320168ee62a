' Samples ground elevations from the project's first triangulated topographic surface and writes
' them into design-section right-side surface profiles and into alignment nodes. When no topo
' points exist, it falls back to a flat or left-side elevation. The section generators build a
' plan line from the wall out to the right limit and ask GenerateTopoSectionPointElevationList for
' the terrain vertices along it. They turn plan distances into section X offsets and store the
' profile for each construction stage through SetSurfaceArrayFromList. The same partial class also
' handles project bookkeeping: appending nodes and slab sections, tag counters, nearest-boring
' lookup, and flagging extruded structures that lie within a search distance of wall perimeters or
' utility lines.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports CBIOS4NET
Imports DeepEx
Imports DeepExLink
Imports DevExpress.XtraPrinting
Imports ZedGraph
Imports dxSectionTriangulator
Imports CalnotoCadMark2
Imports VALRANO.calnotoCad.Dtm
Imports TopoMarkMapProjections
Imports DxfForNet
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting.Control
Imports System.Threading.Thread
Imports Microsoft.Extensions.Configuration
Imports YieldPointLink


Partial Module MOD_3D_Project


    Partial Public Class Project3D_Deep

        'Building Damage And Cost Profiles

        Public Shared Function GenerateTopoSectionPointElevationList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef P3 As Project3D_Deep, ByRef DX As Double) As List(Of NODE)
            ' Only the first entry of Surfaces3D is used; a missing surface, topo set or point
            ' array makes the caller receive Nothing instead of a list.
            If P3.Surfaces3D Is Nothing Then
                Return Nothing
            Else
                If P3.Surfaces3D(0).TopoPoints Is Nothing Then
                    Return Nothing
                Else
                    If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                        Return Nothing
                    End If
                End If
            End If

            Dim T_DTM As New sDtm
            Dim P1 As New sDtmVertexL With {.x = N1.X, .y = N1.Y, .z = N1.Z}
            Dim P2 As New sDtmVertexL With {.x = N2.X, .y = N2.Y, .z = N2.Z}
            T_DTM = P3.Surfaces3D(0).GetDtm()
            ' The vertices produced by SplitByLine along the line from P1 to P2 become the
            ' profile, kept in the order returned.
            Dim DtmLines As List(Of sDtmVertexL) = T_DTM.SplitByLine(P1, P2, True, True, False)
            Dim L As New List(Of NODE)
            If DtmLines IsNot Nothing Then
                For Each v In DtmLines
                    L.Add(New NODE With {.X = v.x, .y = v.y, .z = v.z})
                Next
            End If
            ' When the first vertex is not at N1 in plan, N1's elevation is interpolated in the
            ' first triangle found for it and prepended, so the profile starts at the requested
            ' point. If no triangle is found within VertexSearchRange, the profile starts at the
            ' first vertex instead. Lists with fewer than two vertices are left as they are.
            If L.Count > 1 Then
                If L.Item(0).X <> N1.X Or L.Item(0).Y <> N1.Y Then
                    Dim P = New sDtmVertexL With {.x = N1.X, .y = N1.Y}
                    Dim tr As List(Of sDtmTriangleL) = T_DTM.FindTriangleContainingPointInRange(P, True, T_DTM.VertexSearchRange)
                    If tr IsNot Nothing Then
                        If tr.Count > 0 Then
                            Dim Z As Double = T_DTM.InterpolatePointElevationInTriangle(P.x, P.y, tr.Item(0).id)
                            Dim NN As New NODE
                            NN = Nothing
                            NN.X = N1.X
                            NN.Y = N1.Y
                            NN.Z = Z
                            L.Insert(0, NN)
                        End If
                    End If
                End If
            End If
            ' Same completion for the far end: N2 is appended with its interpolated elevation when
            ' the last vertex differs from it in plan.
            If L.Count > 1 Then
                If L.Item(L.Count - 1).X <> N2.X Or L.Item(L.Count - 1).Y <> N2.Y Then
                    Dim P = New sDtmVertexL With {.x = N2.X, .y = N2.Y}
                    Dim tr As List(Of sDtmTriangleL) = T_DTM.FindTriangleContainingPointInRange(P, True, T_DTM.VertexSearchRange)
                    If tr IsNot Nothing Then
                        If tr.Count > 0 Then
                            Dim Z As Double = T_DTM.InterpolatePointElevationInTriangle(P.x, P.y, tr.Item(0).id)
                            Dim NN As New NODE
                            NN = Nothing
                            NN.X = N2.X
                            NN.Y = N2.Y
                            NN.Z = Z
                            L.Add(NN)
                        End If
                    End If
                End If
            End If
            ' The list is empty when SplitByLine gives Nothing; the section generators treat
            ' Nothing and an empty list alike.
            Return L
        End Function

        ''' <summary>
        ''' The elevation at (x, y) is interpolated in the first triangle that the first surface's
        ''' DTM returns for that point.
        ''' </summary>
        Public Shared Function GetInitialSurfaceElevationAtPoint(ByRef x As Double, ByRef y As Double, ByRef P3 As Project3D_Deep) As Double
            Dim myDEEP_CALC_MODE_ON As Boolean
            ' Without surfaces, without topo points, or when no triangle contains the point,
            ' control reaches LH1.
            If P3.Surfaces3D Is Nothing Then
            Else
                If P3.Surfaces3D(0).TopoPoints Is Nothing Then
                    GoTo LH1
                Else
                    If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                        GoTo LH1
                    End If
                End If
                Dim T_DTM As New sDtm
                T_DTM = P3.Surfaces3D(0).GetDtm()

                Dim P = New sDtmVertexL With {.x = x, .y = y}
                Dim tr As List(Of sDtmTriangleL) = T_DTM.FindTriangleContainingPointInRange(P, True, T_DTM.VertexSearchRange)
                If tr IsNot Nothing Then
                    If tr.Count > 0 Then
                        Dim Z As Double = T_DTM.InterpolatePointElevationInTriangle(P.x, P.y, tr.Item(0).id)
                        Return Z
                    End If
                End If
            End If
LH1:
            ' myDEEP_CALC_MODE_ON is never assigned, so it holds False and the result is the left
            ' surface elevation of stage 0 of the first design section.
            If myDEEP_CALC_MODE_ON = False Then
                Return P3.DesignSections(0).Staging(0).S(0).GetSurfaceELleft
            End If
        End Function

        ''' <summary>
        ''' Replaces s with the X,Y pairs of SL in order. s is cleared first and stays Nothing when
        ''' SL is Nothing or has fewer than two points (one point gives ni = 0 and exits); e.g.
        ''' three points fill s(0) to s(2).
        ''' </summary>
        Public Shared Sub SetSurfaceArrayFromList(ByRef s() As Dpoint, ByRef SL As List(Of Dpoint))

            s = Nothing
            If SL Is Nothing Then Exit Sub
            Dim ni As Integer = SL.Count - 1
            If ni <= 0 Then Exit Sub
            ReDim s(ni)
            For i As Integer = 0 To ni
                s(i).X = SL.Item(i).X
                s(i).Y = SL.Item(i).Y
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the right-hand ground profile of wall iWall for every stage from the topo
        ''' surface, spanning from the wall's first right-surface point out to the right X limit.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoRight(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, Optional iWall As Integer = 0)
            Dim T_NODE As New NODE
            Dim R_NODE As New NODE
            Dim XOFF As Double
            Dim YOFF As Double
            Dim Theta As Double
            Dim DN As Double
            Dim DT As Double
            Dim Ln As Double
            Dim SecLength As Double
            Dim i As Integer
            Dim R_SeclList As List(Of NODE)
            Dim T_List As List(Of Dpoint)
            Dim DIMN As Integer
            Dim Dk As Double
            Dim Ak As Double

            'order of numerical operations
            '1)Find the X,Y coordinates on the TF wall corresponding to the lateral limit of the design section right edge
            '2)Find the point stepping back a length of DL back from the XY point, where DL=(distance between current right edge and right limit of design section)

            With P3
                T_NODE = Nothing
                With T_NODE
                    ' The plan start uses the wall of stage 0, while the offsets below are
                    ' measured against the wall of iWall.
                    .X = DS.Staging(0).MyWall.X
                    .Y = DS.Staging(0).MyWall.Y

                End With
                Theta = DS.AngleFromY
                ' XOFF is the section distance from the wall to the first right-surface point; DT
                ' keeps that point's section X so plan distances can be turned back into section
                ' X.
                XOFF = DS.Staging(iWall).S(0).SurfaceR(0).X - DS.Staging(iWall).MyWall.X

                DT = DS.Staging(iWall).S(0).SurfaceR(0).X
                R_NODE = Nothing

                ' DN is the section length still to cover up to the right limit; e.g. a first
                ' point at X = 2 and a limit of 30 give DN = 28.
                DN = DS.Staging(iWall).S(0).GetRightXLimit - DS.Staging(iWall).S(0).SurfaceR(0).X
                '1.)
                Mod_Math.OffSetNode(T_NODE, XOFF, Theta, 0)
                ' R_NODE starts as a copy of the shifted T_NODE and is offset DN further along
                ' Theta, so T_NODE to R_NODE is the plan image of the right span.
                MOD_Draw2DPlan.Copy_Node3D(T_NODE, R_NODE)
                With R_NODE
                    Mod_Math.OffSetNode(R_NODE, DN, Theta, 0)
                End With
                '2)
                Dk = 1.5
                ' Dk is 1.5, or 5.0 when UnitSystem is 1, and is passed as DX; the same variable
                ' is reused below for the computed section X.
                If DS.ProjectInfo.UnitSystem = 1 Then
                    Dk = 5.0
                End If

                R_SeclList = GenerateTopoSectionPointElevationList(T_NODE, R_NODE, P3, Dk)

                '4.)
                If R_SeclList Is Nothing Then
                    Exit Sub
                Else
                    ' With no profile, the existing surfaces are left untouched.
                    If R_SeclList.Count = 0 Then Exit Sub
                End If
            End With
            '
            T_List = New List(Of Dpoint)
            For i = 0 To R_SeclList.Count - 1
                ' Each vertex's section X is its plan distance from T_NODE plus DT; e.g. DT = 2
                ' and a vertex 6.5 away give X = 8.5. Elevations are rounded to three decimals.
                Ak = Mod_Math.Node_DistancePlan(R_SeclList.Item(i), T_NODE)
                Dk = Ak + DT
                T_List.Add(New Dpoint With {.X = Dk, .Y = Math.Round(R_SeclList(i).Z, 3)})
            Next

            ' A plan distance is not negative, so this holds only when the first vertex sits on
            ' T_NODE. The inserted copy at DT then matches the next X, and the check below drops
            ' the original, leaving one point at DT.
            If T_List(0).X <= DT Then
                Dim N As New Dpoint
                N = Nothing
                N.X = DT
                N.Y = Math.Round(T_List(0).Y, 3)
                T_List.Insert(0, N)
            End If
            DIMN = T_List.Count - 1
            If T_List.Count > 1 Then
                If T_List.Item(0).X = T_List(1).X Then
                    T_List.RemoveAt(1)
                End If
            End If

            ' A single profile point means flat ground: every right-surface point of stage 0 and
            ' of stages 1 to GetNumberOfStages takes that elevation, keeping the existing X
            ' positions.
            If T_List.Count = 1 Then
                For j = 0 To DS.Staging(iWall).S(0).SurfaceR.GetUpperBound(0)
                    DS.Staging(iWall).S(0).SurfaceR(j).Y = T_List(0).Y
                Next
                For i = 1 To DS.GetNumberOfStages()
                    For j = 0 To DS.Staging(iWall).S(i).SurfaceR.GetUpperBound(0)
                        DS.Staging(iWall).S(i).SurfaceR(j).Y = T_List(0).Y
                    Next
                Next
            Else
                ' Stage 0 takes the topo profile as is.
                SetSurfaceArrayFromList(DS.Staging(iWall).S(0).SurfaceR, T_List)
                ' Later stages keep the same X positions, with elevations capped at the stage's
                ' current first right-surface elevation; e.g. topo 12.4 against a stage value of
                ' 10.0 stores 10.0.
                For iiStage = 1 To DS.GetNumberOfStages
                    Dim sl As List(Of Dpoint) = New List(Of Dpoint)
                    Dim y As Double
                    y = DS.Staging(iWall).S(iiStage).SurfaceR(0).Y
                    For jj = 0 To T_List.Count - 1
                        sl.Add(New Dpoint With {.X = T_List(jj).X, .Y = Math.Min(T_List(jj).Y, y)})
                    Next
                    SetSurfaceArrayFromList(DS.Staging(iWall).S(iiStage).SurfaceR, sl)
                Next
            End If
            ' The first right point of stage 0 is set to the left surface elevation of wall 0 at
            ' stage 0, and the first points of later stages are only lowered to that value, never
            ' raised.
            Dim LL As Double = DS.Staging(0).S(0).GetSurfaceELleft
            DS.Staging(iWall).S(0).SurfaceR(0).Y = LL
            For i = 1 To DS.GetNumberOfStages
                DS.Staging(iWall).S(i).SurfaceR(0).Y = Math.Min(DS.Staging(iWall).S(i).SurfaceR(0).Y, LL)
            Next
        End Sub

        ''' <summary>
        ''' Writes the topo profile without rounding and without capping to stage elevations, either
        ''' for every stage (iStage &lt; 0) or for one stage. It then hands the result to the next
        ''' wall as its left surface.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoRightNoExcavation(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef iStage As Integer, Optional iWall As Integer = 0)
            Dim T_NODE As New NODE
            Dim R_NODE As New NODE
            Dim XOFF As Double
            Dim YOFF As Double
            Dim Theta As Double
            Dim DN As Double
            Dim DT As Double
            Dim Ln As Double
            Dim SecLength As Double
            Dim i As Integer
            Dim R_SeclList As List(Of NODE)
            Dim T_List As List(Of Dpoint)
            Dim DIMN As Integer
            Dim Dk As Double
            Dim Ak As Double
            'order of numerical operations
            '1)Find the X,Y coordinates on the TF wall corresponding to the lateral limit of the design section right edge
            '2)Find the point stepping back a length of DL back from the XY point, where DL=(distance between current right edge and right limit of design section)

            With P3
                T_NODE = Nothing
                With T_NODE
                    .X = DS.Staging(0).MyWall.X
                    .Y = DS.Staging(0).MyWall.Y

                End With
                Theta = DS.AngleFromY
                XOFF = DS.Staging(iWall).S(0).SurfaceR(0).X - DS.Staging(iWall).MyWall.X

                DT = DS.Staging(iWall).S(0).SurfaceR(0).X
                R_NODE = Nothing

                ' Same geometry as GenerateSurfacePointsDSfromTopoRight: XOFF and DN place T_NODE
                ' and R_NODE at the two ends of the right span.
                DN = DS.Staging(iWall).S(0).GetRightXLimit - DS.Staging(iWall).S(0).SurfaceR(0).X
                '1.)
                Mod_Math.OffSetNode(T_NODE, XOFF, Theta, 0)
                MOD_Draw2DPlan.Copy_Node3D(T_NODE, R_NODE)
                With R_NODE
                    Mod_Math.OffSetNode(R_NODE, DN, Theta, 0)
                End With
                '2)
                Dk = 1.5
                If DS.ProjectInfo.UnitSystem = 1 Then
                    Dk = 5.0
                End If

                R_SeclList = GenerateTopoSectionPointElevationList(T_NODE, R_NODE, P3, Dk)

                '4.)
                If R_SeclList Is Nothing Then
                    Exit Sub
                Else
                    If R_SeclList.Count = 0 Then Exit Sub
                End If
            End With
            '
            T_List = New List(Of Dpoint)
            For i = 0 To R_SeclList.Count - 1
                Ak = Mod_Math.Node_DistancePlan(R_SeclList.Item(i), T_NODE)
                Dk = Ak + DT
                T_List.Add(New Dpoint With {.X = Dk, .Y = R_SeclList(i).Z})
            Next

            ' Same first-point normalization as in the excavation variant, leaving one point at X
            ' = DT.
            If T_List(0).X <= DT Then
                Dim N As New Dpoint
                N = Nothing
                N.X = DT
                N.Y = T_List(0).Y
                T_List.Insert(0, N)
            End If
            DIMN = T_List.Count - 1
            If T_List.Count > 1 Then
                If T_List.Item(0).X = T_List(1).X Then
                    T_List.RemoveAt(1)
                End If
            End If
            ' A negative iStage means every stage from 0 to GetNumberOfStages gets an identical
            ' copy of the topo profile.
            If iStage < 0 Then
                SetSurfaceArrayFromList(DS.Staging(iWall).S(0).SurfaceR, T_List)
                For iiStage = 1 To DS.GetNumberOfStages
                    Dim sl As List(Of Dpoint) = New List(Of Dpoint)
                    For jj = 0 To T_List.Count - 1
                        sl.Add(New Dpoint With {.X = T_List(jj).X, .Y = T_List(jj).Y})
                    Next
                    SetSurfaceArrayFromList(DS.Staging(iWall).S(iiStage).SurfaceR, sl)
                Next
                ' Stage 0's first point is set to the left surface elevation of wall 0, and the
                ' other stages are capped at it.
                Dim LL As Double = DS.Staging(0).S(0).GetSurfaceELleft
                DS.Staging(iWall).S(0).SurfaceR(0).Y = LL
                For i = 1 To DS.GetNumberOfStages
                    DS.Staging(iWall).S(i).SurfaceR(0).Y = Math.Min(DS.Staging(iWall).S(i).SurfaceR(0).Y, LL)
                Next
                '...copy surface on left of next wall WALL (iWall+1)
                If iWall < DS.GetNumberOfWalls Then
                    ' When a next wall exists, each stage's right surface is copied onto that
                    ' wall's left surface, so the ground between two walls is shared.
                    For i = 0 To DS.GetNumberOfStages
                        MOD_Stages.Copy_Surface(DS.Staging(iWall).S(i).SurfaceR, DS.Staging(iWall + 1).S(i).SurfaceL)
                    Next
                End If
            Else
                ' A non-negative iStage updates only that stage's right surface.
                SetSurfaceArrayFromList(DS.Staging(iWall).S(iStage).SurfaceR, T_List)
                With DS
                    Dim i1 As Integer = iStage
                    Dim sl As List(Of Dpoint) = New List(Of Dpoint)

                    For jj = 0 To T_List.Count - 1
                        sl.Add(New Dpoint With {.X = T_List(jj).X, .Y = T_List(jj).Y})
                    Next
                    SetSurfaceArrayFromList(DS.Staging(iWall).S(i1).SurfaceR, sl)
                End With
                Dim LL As Double = DS.Staging(0).S(0).GetSurfaceELleft
                ' Stage 0's first point is still reset to LL even when another stage was chosen.
                DS.Staging(iWall).S(0).SurfaceR(0).Y = LL

                DS.Staging(iWall).S(iStage).SurfaceR(0).Y = Math.Min(DS.Staging(iWall).S(iStage).SurfaceR(0).Y, LL)
                If iWall < DS.GetNumberOfWalls Then
                    ' Only the chosen stage is copied to the next wall's left surface.
                    MOD_Stages.Copy_Surface(DS.Staging(iWall).S(iStage).SurfaceR, DS.Staging(iWall + 1).S(iStage).SurfaceL)
                End If

            End If


        End Sub

        ''' <summary>
        ''' Sets GroundEL on each alignment node from the first surface.
        ''' </summary>
        Public Shared Sub SetTopoElevationsOnAlignmentNodeList(ByRef L As List(Of AlignmentNode), ByRef P3 As Project3D_Deep)
            ' Without surfaces, the nodes are left unchanged.
            If P3.Surfaces3D Is Nothing Then
                Exit Sub
            Else
                ' Without topo points, every node gets the surface's flat Z.
                If P3.Surfaces3D(0).TopoPoints Is Nothing Then
                    For Each AN As AlignmentNode In L
                        AN.GroundEL = P3.Surfaces3D(0).Z
                    Next
                    Exit Sub
                Else
                    If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                        For Each AN As AlignmentNode In L
                            AN.GroundEL = P3.Surfaces3D(0).Z
                        Next
                        Exit Sub
                    Else
                        ' A new DTM is built and triangulated from the raw topo points on each
                        ' call, instead of using GetDtm as the methods above do.
                        Dim T_DTM As sDtm = New sDtm
                        T_DTM.Initialize()
                        T_DTM.importFromTopoPoints(P3.Surfaces3D(0).TopoPoints.Points)
                        T_DTM.Triangulate()
                        If L.Count > 0 Then
                            ' Nodes outside every triangle within VertexSearchRange keep their
                            ' previous GroundEL.
                            For Each AN As AlignmentNode In L
                                Dim P = New sDtmVertexL With {.x = AN.Point.X, .y = AN.Point.Y}
                                Dim tr As List(Of sDtmTriangleL) = T_DTM.FindTriangleContainingPointInRange(P, True, T_DTM.VertexSearchRange)
                                If tr IsNot Nothing Then
                                    If tr.Count > 0 Then
                                        Dim Z As Double = T_DTM.InterpolatePointElevationInTriangle(P.x, P.y, tr.Item(0).id)
                                        AN.GroundEL = Z
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends a copy of the node's coordinates and name to NODES, growing the array by one.
        ''' Starting ni at -1 puts the first node at index 0 when NODES is Nothing. ReDim Preserve
        ''' copies the whole array on each call.
        ''' </summary>
        Public Sub AddNode(ByRef MyNode3D As NODE)

            Dim ni As Integer = -1
            If NODES Is Nothing = False Then
                ni = NODES.GetUpperBound(0)
            End If
            ni = ni + 1
            ReDim Preserve NODES(ni)
            With NODES(ni)
                .X = MyNode3D.X
                .Y = MyNode3D.Y
                .Z = MyNode3D.Z
                .Name = MyNode3D.Name
            End With


        End Sub

        ''' <summary>
        ''' Same append for a Node3D source.
        ''' </summary>
        Public Sub AddNode(ByRef MyNode3D As Node3D)

            Dim ni As Integer = -1
            If NODES Is Nothing = False Then
                ni = NODES.GetUpperBound(0)
            End If
            ni = ni + 1
            ReDim Preserve NODES(ni)
            With NODES(ni)
                .X = MyNode3D.X
                .Y = MyNode3D.Y
                .Z = MyNode3D.Z
                .Name = MyNode3D.Name
            End With


        End Sub

        ''' <summary>
        ''' Returns True as soon as any footing, building, extruded structure, area surcharge,
        ''' vehicle or point load exists. The three lists are read without a Nothing check, while
        ''' the three arrays may be Nothing.
        ''' </summary>
        Public Function Has3Ditems() As Boolean
            If Footings.Count > 0 Then
                Return True
            End If
            If Buildings.Count > 0 Then
                Return True
            End If

            If UniformAreaSurcharges Is Nothing = False Then
                ' GetUpperBound(0) >= 0 means the array holds at least one element.
                If UniformAreaSurcharges.GetUpperBound(0) >= 0 Then
                    Return True
                End If
            End If
            If Vehicles Is Nothing = False Then
                If Vehicles.GetUpperBound(0) >= 0 Then
                    Return True
                End If
            End If
            If PointLoads Is Nothing = False Then
                If PointLoads.GetUpperBound(0) >= 0 Then
                    Return True
                End If
            End If
            If ExtrudedStructures.Count > 0 Then
                Return True
            End If


            Return False
        End Function

        Public Function SetNextTagBuildingDamageCostProfile() As String
            ' The shared helper builds the tag from this project's building damage cost profile
            ' counter.
            Return BuildingDamageCostProfile.SetNextTagBuildingDamageCostProfile(Me.CounterNextBuildingDamageCostProfile)
        End Function

        ''' <summary>
        ''' A linear search returns the first profile whose TAG equals TagToMatch, or Nothing when
        ''' none does.
        ''' </summary>
        Public Function GetBuildingDamageCostProfileByTag(ByRef TagToMatch As String) As BuildingDamageCostProfile
            For Each B In Me.BuildingDamageCostProfiles
                If B.TAG = TagToMatch Then Return B
            Next
            Return Nothing
        End Function

        Public Sub SetExtrudedStructuresWithinSearchDistance(ByRef LSEARCH As Double)
            ' Every structure is first reset to IGNORE, so a structure now out of range loses an
            ' earlier assessment mode.
            For Each S In Me.ExtrudedStructures
                S.DamageAnalysisMode = CbeExtrudedStructureDamageAnalysisMode.IGNORE
            Next
            ' A structure is assessed when its average location or any wall foot lies within
            ' LSEARCH of a wall perimeter or utility line; the first qualifying foot ends the
            ' scan.
            For Each S In Me.ExtrudedStructures
                If PointIsWithinDistanceFromWallTunnels(S.AveLocation, LSEARCH) = True Then
                    S.DamageAnalysisMode = CbeExtrudedStructureDamageAnalysisMode.ASSESS_TWO_CRITERIA
                Else
                    For Each W In S.Walls
                        Dim P As New NODE With {.X = W.Foot.x, .Y = W.Foot.y}
                        If PointIsWithinDistanceFromWallTunnels(P, LSEARCH) = True Then
                            S.DamageAnalysisMode = CbeExtrudedStructureDamageAnalysisMode.ASSESS_TWO_CRITERIA
                            Exit For
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Distances are measured in plan only. The projection test counts as a hit when P projects
        ''' onto the segment within LSEARCH of it. Utility polylines join the N1 points of
        ''' consecutive items, and entries with a single item are skipped.
        ''' </summary>
        Public Function PointIsWithinDistanceFromWallTunnels(ByRef P As NODE, ByRef LSEARCH As Double) As Boolean
            For Each PER In Me.WallPerimeters
                For Each S In PER.SEGS
                    ' Segment end points are resolved against NODES and NODES_VAR. Either end
                    ' within LSEARCH already counts, which covers points lying beyond the
                    ' segment's ends.
                    Dim N1 = S.GetStartVertexDX(Me.NODES, Me.NODES_VAR)
                    Dim N2 = S.GetEndVertexDX(Me.NODES, Me.NODES_VAR)
                    If Node_DistancePlan(N1, P) <= LSEARCH Then
                        Return True
                    End If
                    If Node_DistancePlan(N2, P) <= LSEARCH Then
                        Return True
                    End If
                    ' A negative D from the projection helper is not counted as a hit.
                    Dim D As Double = PointIntersectionWithinLineDistanceProjection(N1, N2, P)
                    If D >= 0 AndAlso D <= LSEARCH Then
                        Return True
                    End If
                Next
            Next
            For Each U In Me.UtilityNetworks
                For Each S In U.Items
                    If S.Items.Count > 1 Then
                        ' Consecutive item pairs form the polyline legs; e.g. four items give legs
                        ' 0–1, 1–2 and 2–3.
                        For I = 0 To S.Items.Count - 2
                            Dim N1 = New NODE With {.X = S.Items(I).N1.x, .Y = S.Items(I).N1.y}
                            Dim N2 = New NODE With {.X = S.Items(I + 1).N1.x, .Y = S.Items(I + 1).N1.y}
                            If Node_DistancePlan(N1, P) <= LSEARCH Then
                                Return True
                            End If
                            If Node_DistancePlan(N2, P) <= LSEARCH Then
                                Return True
                            End If
                            Dim D As Double = PointIntersectionWithinLineDistanceProjection(N1, N2, P)
                            If D >= 0 AndAlso D <= LSEARCH Then
                                Return True
                            End If
                        Next
                    End If
                Next
            Next
            Return False
        End Function

        Public Function GetNextEmbankmentTemplateTag() As String
            ' The counter is incremented before use, so a zero counter gives EMBKT_1, then EMBKT_2
            ' and so on; the count lives on the project instance.
            CounterNextEmbankmentTemplate += 1
            Return "EMBKT_" & CounterNextEmbankmentTemplate
        End Function

        Public Function GetNextSubwayLineTemplateTag() As String
            ' The subway, quick utility and basement wall tags follow the same
            ' increment-then-format pattern, each with its own counter and prefix.
            CounterNextSubwayLine += 1
            Return "SUBW_" & CounterNextSubwayLine
        End Function

        Public Function GetNextUtilityQuickTemplateTag() As String
            CounterNextUtilityQuick += 1
            Return "UTLQ_" & CounterNextUtilityQuick
        End Function

        Public Function GetNextBasementWallTemplateTag() As String
            CounterNextBasementWall += 1
            Return "BWALL_" & CounterNextBasementWall
        End Function


        ''' <summary>
        ''' Returns indices into Borings, nearest first, with at most LimitSize of them (3 by
        ''' default).
        ''' </summary>
        Public Function GetBoringListClosest(ByRef x As Double, ByRef y As Double, Optional ByRef LimitSize As Integer = 3) As List(Of Integer)
            Dim L As New List(Of Integer)
            Dim LD As New List(Of Double)
            Dim Dmin As Double
            ' Candidates start at index 1, so Borings(0) is never returned.
            For I = 1 To Borings.Count - 1
                LD.Add(Math.Sqrt((x - Borings.Item(I).X) ^ 2 + (y - Borings.Item(I).Y) ^ 2))
                L.Add(I)
            Next
            If L.Count > 0 Then Dmin = L.Item(0)
            ' An exchange sort orders the candidates ascending by distance, swapping indices and
            ' distances together; e.g. distances 8, 3, 5 and 1 for borings 1 to 4 give the order
            ' 4, 2, 3, 1.
            For I = 0 To L.Count - 2
                For J = I + 1 To L.Count - 1
                    If LD.Item(J) < LD.Item(I) Then
                        SwapValues(L.Item(I), L.Item(J))
                        SwapValues(LD.Item(I), LD.Item(J))
                    End If
                Next
            Next
            ' Truncation keeps the LimitSize nearest; when there are fewer candidates, all are
            ' returned.
            If L.Count > LimitSize Then
                L.RemoveRange(LimitSize, L.Count - LimitSize)
            End If
            Return L
        End Function

        ''' <summary>
        ''' Gives every wall perimeter item whose Tag is a single space a name built from its
        ''' segment tag and 1-based position; e.g. the third item of segment W2 becomes W2_ITEM_3.
        ''' Items with any other tag keep it.
        ''' </summary>
        Public Sub UpdateWallPerimeterItemTags()
            If WallPerimeters Is Nothing = False Then
                For I = 0 To WallPerimeters.Count - 1
                    For J = 0 To WallPerimeters(I).SEGS.Count - 1

                        For K = 0 To WallPerimeters(I).SEGS(J).Items.ItemList.Count - 1
                            If WallPerimeters(I).SEGS(J).Items.ItemList(K).Tag = " " Then
                                WallPerimeters(I).SEGS(J).Items.ItemList(K).Tag = WallPerimeters(I).SEGS(J).Tag & "_ITEM_" & CStr(K + 1)
                            End If
                        Next
                    Next
                Next
            End If

        End Sub

        ''' <summary>
        ''' Appends a slab section of thickness tDX based on the current last slab. The new element
        ''' is filled through Copy from the previous last one, then H, area A = Bf × H, Ixx and the
        ''' name are recomputed. Slabs must already hold at least one slab. E.g. Bf = 1.0 and tDX =
        ''' 0.4567 give A = 0.4567 and a name with 0.457 followed by GeneralInfo.UnitD.
        ''' </summary>
        Public Sub AddNewSlabSection(ByRef tDX As Double)
            Dim ni As Integer = Me.Slabs.GetUpperBound(0)
            ni = ni + 1
            ReDim Preserve Me.Slabs(ni)
            Me.Slabs(ni - 1).Copy(Me.Slabs(ni))
            Me.Slabs(ni).H = tDX
            Me.Slabs(ni).A = Me.Slabs(ni).Bf * Me.Slabs(ni).H
            Me.Slabs(ni).Ixx = Me.Slabs(ni).RectBeam_Ixx()
            Me.Slabs(ni).Name = "Slab " & Math.Round(tDX, 3) & " " & Me.GeneralInfo.UnitD

        End Sub


    End Class

End Module
