' Turns a wale's distributed line load into point loads at pile positions, adds loads from
' adjoining wall segments and bracing lines at its ends, and gives bracing-line lookups and corner
' geometry tests between wales. A placement routine gets pile positions at elevation Z and passes
' them through the adjacent-wall wrapper into PlacePilePointLoadsBase, which integrates the wi/wj
' station loads with IntegrateWalerLineLoad. The totals are written into QL at each pile's
' station, and wi/wj are then zeroed. The methods share MyWaler.RES(MyN), the station positions
' MyWaler.l, WP_Index/WS_Index, Z and X_START/X_END. The order matters: wi/wj must be integrated
' before they are zeroed, and Z must be set before positions are read.
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_BracingLine3D
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_WallPerimeters
Imports VALRANO.MOD_Anchors3D
Imports VALRANO.MOD_Struts3D
Imports System.Runtime.InteropServices
Imports VALRANO.MOD_Wales3D
Imports VALRANO.Mod_2DFunctions

Partial Module MOD_Wales3D


    Partial Public Class WaleSegment




        ''' <summary>
        ''' Gives the load that an adjoining wall segment passes onto the wale at station i1. It
        ''' takes half the segment's plan length times the larger of wj and wi at that station, then
        ''' scales it by |cos| of the angle between segment and wale. Example: length 4 and load 10
        ''' give 20, and a 60° angle gives 20 × 0.5 = 10. Parallel segments pass on the full amount
        ''' and perpendicular ones pass on nothing.
        ''' </summary>
        Function CalculateLineLoadDueToAdjWallSeg(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef SEG1 As WallSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef i1 As Integer) As Double
            Dim MaxWaleLineLoad As Double
            MaxWaleLineLoad = Math.Max(MyWaler.RES(MyN).wj(i1), MyWaler.RES(MyN).wi(i1))
            Dim PileLength = SEG1.ReturnSegmentPlanLength(NN, NV)
            Dim TotalLoad = PileLength * MaxWaleLineLoad * 0.5
            Dim WalerAngle As Double = GetHorizontalAngleRAD(NN, NV, WP, False)
            Dim PileAngle As Double = SEG1.GetAngleFromXrad(NN, NV)
            Dim AngleActing As Double = Math.Abs(Math.Cos(PileAngle - WalerAngle))


            CalculateLineLoadDueToAdjWallSeg = TotalLoad * AngleActing
        End Function



        Sub PlacePilePointLoads(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                       ByRef P3 As Project3D_Deep)
            Dim PilePL = New List(Of Double)
            Dim RET = New List(Of Double)

            ' Mode 2 leaves the wale's line load untouched. Modes 0 and 1 differ only in the
            ' item-type list passed to GetPositionOfSingleWallItems.
            Select Case LoadAnalysisMode
                'Pile point loads
                Case 0
                    PilePL = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer) From {0, 3}, P3)

                    If PilePL.Count = 0 Then Exit Sub

                    'Sheetpile point loads
                Case 2
                    Exit Sub
                Case 1
                    PilePL = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer) From {}, P3)
                    If PilePL.Count = 0 Then Exit Sub

            End Select

            If PilePL.Count = 0 Then Exit Sub

            ' Sorting puts the positions in increasing order, which the midpoint split in
            ' PlacePilePointLoadsBase relies on.
            PilePL.Sort()

            ' Computed from wi/wj before the loop below clears them, so this call must stay ahead
            ' of that loop.
            RET = PlacePilePointLoadsWithAdjacentWalls(MyN, PilePL, WP, NN, NV)


            Dim Count As Integer
            Dim i As Integer

            ' Only the two end entries of QL are reset. Interior entries change only where a pile
            ' station is written below.
            MyWaler.RES(MyN).QL(0) = 0
            MyWaler.RES(MyN).QL(MyWaler.RES(MyN).QL.GetUpperBound(0)) = 0

            ' RET can be shorter than PilePL when piles fall off the wale, so the loop stops at
            ' the shorter list.
            For i = 0 To Math.Min(PilePL.Count - 1, RET.Count - 1)
                Count = Find_iAtX(PilePL(i))
                MyWaler.RES(MyN).QL(Count) = RET(i)
            Next

            ' Once the line load has been moved into QL, the distributed values are cleared so
            ' that the load is not counted twice.
            For i = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                MyWaler.RES(MyN).wi(i) = 0
                MyWaler.RES(MyN).wj(i) = 0
            Next



        End Sub

        Function PlacePilePointLoadsWithAdjacentWalls(ByRef MyN As Integer, ByRef LP As List(Of Double), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR) As List(Of Double)
            Dim RET As List(Of Double) = New List(Of Double)

            RET = PlacePilePointLoadsBase(MyN, LP)

            ' When StartWalerIndex is -3, the first pile also takes the load of wall segments
            ' joined at node N1, read at station 0. The Count test keeps an empty result from
            ' being indexed.
            If StartWalerIndex = -3 And RET.Count > 0 Then
                Dim AdjacentWallLL = CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N1, WP, NN, NV, 0)
                RET(0) += AdjacentWallLL
            End If

            ' The end case mirrors the start case: node N2, read at the last station, added to the
            ' last pile's entry.
            If EndWalerIndex = -3 And RET.Count > 0 Then
                Dim i = LP.Count - 1
                ' The last pile's load is at LP.Count - 1. The line load is read at the wale's
                ' last station.
                Dim iEnd As Integer = MyWaler.l.GetUpperBound(0)
                Dim AdjacentWallLL = CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N2, WP, NN, NV, iEnd)
                RET(i) += AdjacentWallLL
            End If

            Return RET

        End Function


        ''' <summary>
        ''' Same as PlacePilePointLoadsWithAdjacentWalls and used by the bracing-line placement. The
        ''' start and end contributions go into the first and last entries of RET.
        ''' </summary>
        Function PlacePilePointLoadsWithAdjacentWallsForBracingLine(ByRef MyN As Integer, ByRef LP As List(Of Double), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR) As List(Of Double)
            Dim RET As List(Of Double) = New List(Of Double)

            RET = PlacePilePointLoadsBase(MyN, LP)

            If StartWalerIndex = -3 And RET.Count > 0 Then
                Dim AdjacentWallLL = CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N1, WP, NN, NV, 0)
                RET(0) += AdjacentWallLL
            End If

            If EndWalerIndex = -3 And RET.Count > 0 Then
                Dim i = LP.Count - 1
                Dim AdjacentWallLL = CalculateLineLoadDueToAdjWallSegmentsPointLoad(MyN, N2, WP, NN, NV, MyWaler.l.GetUpperBound(0))
                RET(i) += AdjacentWallLL
            End If

            Return RET

        End Function


        ''' <summary>
        ''' Gives each pile the integrated line load over its tributary length. A pile's share runs
        ''' from the previous boundary to the midpoint with the next pile, capped at the wale
        ''' length, and the last pile takes everything up to the last station. Example: piles at 1,
        ''' 3 and 6 on an 8-long wale get 0–2, 2–4.5 and 4.5–8. An empty list returns Nothing.
        ''' </summary>
        Function PlacePilePointLoadsBase(ByRef MyN As Integer, ByRef LP As List(Of Double)) As List(Of Double)
            Dim RET As List(Of Double) = New List(Of Double)

            If LP.Count = 0 Then Return Nothing
            Dim i1 As Integer = 0
            Dim i2 As Integer
            Dim i As Integer
            Dim iX As Integer
            Dim MaxWaleLength = MyWaler.l(MyWaler.l.GetUpperBound(0))
            Dim MaxPosition As Double
            Dim TotalWalePayload As Double

            For i = 0 To LP.Count - 2
                iX = Find_iAtX(LP(i))
                ' A pile whose station lies outside the wale adds no entry and does not move i1,
                ' so its share goes to the next pile that is kept.
                If iX < 0 Or iX > MyWaler.l.GetUpperBound(0) Then Continue For

                MaxPosition = Math.Min(0.5 * (LP(i) + LP(i + 1)), MaxWaleLength)
                i2 = Find_iAtX(MaxPosition)
                TotalWalePayload = IntegrateWalerLineLoad(i1, i2, MyN)
                RET.Add(TotalWalePayload)
                i1 = i2
            Next

            ' The last pile is handled outside the loop because it has no next pile to form a
            ' midpoint with.
            i = LP.Count - 1
            iX = Find_iAtX(LP(i))
            If iX >= 0 And iX <= MyWaler.l.GetUpperBound(0) Then
                TotalWalePayload = IntegrateWalerLineLoad(i1, MyWaler.l.GetUpperBound(0), MyN)
                RET.Add(TotalWalePayload)
            End If

            Return RET
        End Function

        ''' <summary>
        ''' Sums the pass-on loads of every wall segment connected to node nodeEND1 on every active
        ''' perimeter.
        ''' </summary>
        Private Function CalculateLineLoadDueToAdjWallSegmentsPointLoad(ByRef MyN1 As Integer, ByRef nodeEND1 As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef i1 As Integer) As Double
            Dim MyN As Integer
            Dim CLL As Double
            For i = 0 To WP.Count - 1
                ' MyN is clamped to the perimeter's IsActive bounds, so a perimeter with fewer
                ' entries is checked at its own last entry.
                MyN = Math.Min(MyN1, WP(i).IsActive.GetUpperBound(0))
                If WP(i).IsActive(MyN) = False Then Continue For
                Dim Lst = New List(Of Integer)
                Lst = WP(i).GenerateListOfConnectedWallSegments(nodeEND1)

                If Lst.Count > 0 Then
                    For j = 0 To Lst.Count - 1
                        ' Skips this wale's own segment on its own perimeter so it is not added as
                        ' its own neighbour.
                        If i = WP_Index And Lst(j) = WS_Index Then Continue For
                        CLL += CalculateLineLoadDueToAdjWallSeg(MyN, WP, WP(i).SEGS(Lst(j)), NN, NV, i1)
                    Next
                End If

            Next

            CalculateLineLoadDueToAdjWallSegmentsPointLoad = CLL

        End Function
        Function IntegrateWalerLineLoad(ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyN As Integer) As Double
            Dim RET As Double

            ' Trapezoid rule from wj(i), right of station i, to wi(i + 1), left of the next. Stations at 0
            ' and 0.5 with 10 and 14 give 0.5 × 24 × 0.5 = 6. When i1 equals i2 the result is 0.
            For i = i1 To i2 - 1
                RET += 0.5 * (MyWaler.RES(MyN).wj(i) + MyWaler.RES(MyN).wi(i + 1)) * (MyWaler.l(i + 1) - MyWaler.l(i))

            Next

            IntegrateWalerLineLoad = RET


        End Function

        ''' <summary>
        ''' Works like PlacePilePointLoads, but in mode 2, and in mode 0 when there are no piles,
        ''' only the bracing-line loads are set in the two end QL entries. Those paths exit before
        ''' wi/wj are cleared.
        ''' </summary>
        Sub PlacePilePointLoadsForBracingLine(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                       ByRef BL3 As BracingLine3D, ByRef DS() As DesignSection, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment),
                       ByRef P3 As Project3D_Deep)
            Dim PilePL = New List(Of Double)
            Dim RET = New List(Of Double)

            Select Case LoadAnalysisMode
                'Pile point loads
                Case 0
                    PilePL = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer) From {0, 3}, P3)

                    If PilePL.Count = 0 Then
                        AddBracingLineLoadsBothEnds(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
                        Exit Sub
                    End If

                    'Sheetpile point loads
                Case 2
                    AddBracingLineLoadsBothEnds(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
                    Exit Sub
                Case 1
                    PilePL = WP(WP_Index).SEGS(WS_Index).GetPositionOfSingleWallItems(Z, New List(Of Integer) From {}, P3)
                    If PilePL.Count = 0 Then Exit Sub

            End Select

            If PilePL.Count = 0 Then Exit Sub

            ' Pile positions are measured from the wall segment's start node. Subtracting the plan
            ' distance from there to the wale's start node (LN(0)) puts them in wale coordinates.
            ' Example: a pile at 7 on a segment whose start lies 5 before the wale start moves to
            ' 2.
            Dim LN = GetStartEndNodes(NN, NV, WP)
            Dim STADJ = GetStartNodeIndex(WP(WP_Index).SEGS(WS_Index))


            Dim DL = Mod_Math.Node_DistancePlan(LN(0), NN(STADJ))

            For j = 0 To PilePL.Count - 1
                PilePL(j) += -DL
            Next
            ' only the piles along this waler load it; the loads come back one per pile kept, in order
            PilePL = PilePL.Where(Function(xp) Find_iAtX(xp) >= 0).ToList()
            If PilePL.Count = 0 Then Exit Sub
            Dim RP As New List(Of Double)
            RP = PlacePilePointLoadsWithAdjacentWallsForBracingLine(MyN, PilePL, WP, NN, NV)


            Dim Count As Integer
            Dim i As Integer

            MyWaler.RES(MyN).QL(0) = 0
            MyWaler.RES(MyN).QL(MyWaler.RES(MyN).QL.GetUpperBound(0)) = 0

            ' RP has one entry per pile that PlacePilePointLoadsBase kept, so the loop again stops
            ' at the shorter list.
            For i = 0 To Math.Min(PilePL.Count - 1, RP.Count - 1)
                Count = Find_iAtX(PilePL(i))
                If Count >= 0 Then
                    MyWaler.RES(MyN).QL(Count) = RP(i)
                End If
            Next

            ' Clears the distributed load after it has been moved into QL, as in
            ' PlacePilePointLoads.
            For i = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                MyWaler.RES(MyN).wi(i) = 0
                MyWaler.RES(MyN).wj(i) = 0
            Next


        End Sub

        Sub AddBracingLineLoadsBothEnds(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE,
                                        ByRef NV() As NODE_VAR, ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))

            ' Start first, then end. Each call overwrites one end entry of QL and does not add to
            ' it.
            AddBracingLineLoadForPreviousSection(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)
            AddBracingLineLoadForNextSection(MyN, DS, WP, NN, NV, BL3, A3, S3, WLS)

        End Sub

        Sub AddBracingLineLoadForPreviousSection(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE,
                                        ByRef NV() As NODE_VAR, ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))

            ' Puts half the bracing-line span back to the previous braced position into the wale's
            ' first QL entry.
            Dim LL As Double
            Dim PrevL As Double

            'for the start sec first
            MOD_3D_Project.Project3D_Utilities.BracingLineUtilities.BraceLineFindPreviousBracedPositionOnLine(MyN, BL3.Tag, X_START.X, WLS, A3, S3, PrevL, BL3.PT(0).X, True)

            ' The load is only set when a braced position lies before the wale start. Example:
            ' PrevL 2 and start 6 integrate the bracing line from 4 to 6.
            If PrevL < X_START.X Then

                LL = BL3.IntegrateLoad(DS, MyN, 0.5 * (PrevL + X_START.X), X_START.X)
                MyWaler.RES(MyN).QL(0) = LL

            End If


        End Sub
        ''' <summary>
        ''' Mirrors the previous-section case. The span from the wale end halfway to the next braced
        ''' position goes into the last QL entry. Example: end 10 and NextL 14 integrate 10 to 12.
        ''' </summary>
        Sub AddBracingLineLoadForNextSection(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE,
                                        ByRef NV() As NODE_VAR, ByRef BL3 As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WLS As List(Of WaleSegment))

            Dim LL As Double
            Dim NextL As Double
            Dim i As Integer
            MOD_3D_Project.Project3D_Utilities.BracingLineUtilities.BraceLineFindNextBracedPositionOnLine(MyN, BL3.Tag, BL3.PT(BL3.PT.Count - 1).X, X_END.X, WLS, A3, S3, NextL, True)

            If NextL > X_END.X Then
                LL = BL3.IntegrateLoad(DS, MyN, X_END.X, 0.5 * (NextL + X_END.X))
                i = MyWaler.RES(MyN).QL.GetUpperBound(0)
                MyWaler.RES(MyN).QL(i) = LL
            End If


        End Sub

        ''' <summary>
        ''' Searches every segment of every perimeter and returns the first bracing line whose tag
        ''' matches without regard to case, or Nothing.
        ''' </summary>
        Function GetBracingLineByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter)) As BracingLine3D

            If WP.Count > 0 Then

                For i = 0 To WP.Count - 1
                    If WP(i).SEGS.Count > 0 Then

                        For j = 0 To WP(i).SEGS.Count - 1
                            If WP(i).SEGS(j).BracingLines.Count > 0 Then
                                For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                                    If valTAG.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                        GetBracingLineByTag = WP(i).SEGS(j).BracingLines(k)
                                        Exit Function
                                    End If
                                Next
                            End If
                        Next

                    End If
                Next
            End If
            GetBracingLineByTag = Nothing
        End Function
        ''' <summary>
        ''' Returns this wale's own perimeter index, with WallSegIndx set to WS_Index. When
        ''' ConnectToBracingLine is set, it returns the first perimeter and segment holding the
        ''' bracing line tagged ConnectedBracingLineTag instead. WallSegIndx is always written, even
        ''' when nothing matches.
        ''' </summary>
        Function GetWallPerimeterIndex(ByRef WallSegIndx As Integer, ByRef WP As List(Of WallPerimeter)) As Integer
            Dim RET As Integer = WP_Index
            WallSegIndx = WS_Index
            If ConnectToBracingLine = True Then
                Dim BLT = ConnectedBracingLineTag

                For i = 0 To WP.Count - 1
                    If WP(i).SEGS.Count > 0 Then

                        For j = 0 To WP(i).SEGS.Count - 1
                            If WP(i).SEGS(j).BracingLines.Count > 0 Then
                                For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                                    If BLT.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                        GetWallPerimeterIndex = i
                                        WallSegIndx = j
                                        Exit Function
                                    End If
                                Next
                            End If
                        Next

                    End If
                Next
            End If
            GetWallPerimeterIndex = RET
        End Function

        ''' <summary>
        ''' Z is the mean of the end elevations, for example 10 and 12 give 11. The pile placement
        ''' routines read wall items at Z, so this must run before them.
        ''' </summary>
        Sub SetElevationFromBracingLine(ByRef B As BracingLine3D)

            X_START.Z = B.GetElevationAtL(X_START.X, True)
            X_END.Z = B.GetElevationAtL(X_END.X, True)
            Z = 0.5 * (X_END.Z + X_START.Z)

        End Sub
        ''' <summary>
        ''' Same case-insensitive first-match search as GetBracingLineByTag, limited to one
        ''' perimeter.
        ''' </summary>
        Function GetBracingLineByTagOnWallPerimeter(ByRef valTAG As String, ByRef WP As WallPerimeter) As BracingLine3D


            If WP.SEGS.Count > 0 Then

                For j = 0 To WP.SEGS.Count - 1
                    If WP.SEGS(j).BracingLines.Count > 0 Then
                        For k = 0 To WP.SEGS(j).BracingLines.Count - 1
                            If valTAG.ToUpper = WP.SEGS(j).BracingLines(k).Tag.ToUpper Then
                                GetBracingLineByTagOnWallPerimeter = WP.SEGS(j).BracingLines(k)
                                Exit Function
                            End If
                        Next
                    End If
                Next

            End If
            GetBracingLineByTagOnWallPerimeter = Nothing
        End Function

        ''' <summary>
        ''' Tests whether this wale and W2 share an end node and meet at about a right angle, then
        ''' whether a point just off the shared node along the mean of their angles lies outside the
        ''' perimeter. An outside point means a re-entrant corner. MatchedWaleNode is set to 1 when
        ''' W2's end node is the shared one and to 0 otherwise.
        ''' </summary>
        Function WallSegmentFormsReentrantCorner(ByRef W2 As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                                 ByRef P3 As Project3D_Deep, Optional ByRef MatchedWaleNode As Integer = -1) As Boolean


            Dim LN = New List(Of NODE)
            LN = GetStartEndNodes(NN, NV, WP)

            Dim LN2 = New List(Of NODE)
            LN2 = W2.GetStartEndNodes(NN, NV, WP)

            Dim NodeMatch As NODE
            NodeMatch = Nothing

            Dim Wale1MatchesAtStart As Boolean
            Dim Wale2MatchesAtStart As Boolean
            Dim MatchedNode As Boolean

            ' If several end nodes match, NodeMatch keeps the last one found.
            For i = 0 To LN2.Count - 1

                If LN.Contains(LN2(i)) = True Then
                    MOD_Draw2DPlan.Copy_Node3D(LN2(i), NodeMatch)
                    MatchedNode = True
                End If
            Next

            If MatchedNode = False Then
                WallSegmentFormsReentrantCorner = False
                Exit Function

            End If

            ' These flags choose the direction in which each wale's angle is taken from the shared
            ' node. When both end nodes coincide, both flags are set.
            If Mod_Math.NodesMatchPlan(LN(1), LN2(0), False) Then Wale1MatchesAtStart = True
            If Mod_Math.NodesMatchPlan(LN(0), LN2(1), False) Then Wale2MatchesAtStart = True
            If Mod_Math.NodesMatchPlan(LN2(1), LN(1), False) Then
                Wale1MatchesAtStart = True
                Wale2MatchesAtStart = True
            End If

            MatchedWaleNode = 0
            If Wale2MatchesAtStart = True Then MatchedWaleNode = 1

            Dim Angle1 As Double
            Dim Angle2 As Double

            Angle1 = GetHorizontalAngleRAD(NN, NV, WP, Wale1MatchesAtStart)
            Angle2 = W2.GetHorizontalAngleRAD(NN, NV, WP, Wale2MatchesAtStart)

            ' The angle difference is rounded to 0.1 rad and compared with sin(1.6). The test
            ' passes when the difference rounds to 1.6 or -1.6, which is within about 0.05 rad of
            ' a right angle either way.
            If Math.Abs(Math.Sin(Math.Round(Angle2 - Angle1, 1))) = Math.Abs(Math.Sin(Math.Round(Math.PI / 2, 1))) Then


                Dim xOFF As Double
                Dim yOFF As Double


                ' The mean of the two angles points between the wales, so the offset point falls
                ' inside the corner when the corner is convex.
                Dim OFFANG = (Angle1 + Angle2) / 2
                'Using an anchortendon, the NodeMatch is on the sheetpile wall, not the anchor line
                Dim AnchTendon As Double = 0.1

                xOFF = NodeMatch.X + AnchTendon * Math.Cos(OFFANG)
                yOFF = NodeMatch.Y + AnchTendon * Math.Sin(OFFANG)


                WallSegmentFormsReentrantCorner = Not P3.Perimeters3D(WP(WP_Index).PER_Index).PointIsWithinPerimeter(NN, NV, xOFF, yOFF)
            Else

                WallSegmentFormsReentrantCorner = False
            End If
        End Function

        ''' <summary>
        ''' Casts a ray from nL at angle angHOR against this wale. It returns the plan distance from
        ''' the wale's start node to the hit point, which is also returned in nInt, or -1 when the
        ''' ray misses.
        ''' </summary>
        Function LineWaleSegmentIntersectionFromStart(ByRef nL As NODE, ByRef angHOR As Double, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                                      ByRef nInt As NODE) As Double


            LineWaleSegmentIntersectionFromStart = -1
            Dim LN = New List(Of NODE)
            LN = GetStartEndNodes(NN, NV, WP)


            If Mod_Math.VectorLineSegmentIntersect(nL, angHOR, LN(0), LN(1), nInt, True) = True Then
                LineWaleSegmentIntersectionFromStart = Mod_Math.Node_DistancePlan(LN(0), nInt)
            End If

        End Function
        ''' <summary>
        ''' Finds which end nodes the two wales share and returns the angle at that node between
        ''' their far ends. End nodes match when X and Y agree after rounding to 3 decimals, for
        ''' example 1.0004 and 1.0001. The four end pairings are tried in a fixed order and the
        ''' first match wins. With no match the result is 0 and both flags keep their incoming
        ''' values.
        ''' </summary>
        Function GetAngleBetweenMatchingWales(ByRef W2 As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                              Optional ByRef W2matchesAtStart As Boolean = True, Optional ByRef W1MatchesAtStart As Boolean = False) As Double

            Dim LN = New List(Of NODE)
            LN = GetStartEndNodes(NN, NV, WP)
            Dim LN2 = New List(Of NODE)
            LN2 = W2.GetStartEndNodes(NN, NV, WP)

            If Math.Round(LN(1).X, 3) = Math.Round(LN2(0).X, 3) And Math.Round(LN(1).Y, 3) = Math.Round(LN2(0).Y, 3) Then
                GetAngleBetweenMatchingWales = Mod_Math.FindAngle_From3Points(LN(1), LN(0), LN2(1))
                W2matchesAtStart = True
                W1MatchesAtStart = False
            ElseIf Math.Round(LN(0).X, 3) = Math.Round(LN2(1).X, 3) And Math.Round(LN(0).Y, 3) = Math.Round(LN2(1).Y, 3) Then
                GetAngleBetweenMatchingWales = Mod_Math.FindAngle_From3Points(LN(0), LN(1), LN2(0))
                W2matchesAtStart = False
                W1MatchesAtStart = True
            ElseIf Math.Round(LN(0).X, 3) = Math.Round(LN2(0).X, 3) And Math.Round(LN(0).Y, 3) = Math.Round(LN2(0).Y, 3) Then
                GetAngleBetweenMatchingWales = Mod_Math.FindAngle_From3Points(LN(0), LN(1), LN2(1))
                W2matchesAtStart = True
                W1MatchesAtStart = True
            ElseIf Math.Round(LN(1).X, 3) = Math.Round(LN2(1).X, 3) And Math.Round(LN(1).Y, 3) = Math.Round(LN2(1).Y, 3) Then
                GetAngleBetweenMatchingWales = Mod_Math.FindAngle_From3Points(LN(1), LN(0), LN2(0))
                W2matchesAtStart = False
                W1MatchesAtStart = False

            End If

        End Function
    End Class


End Module
