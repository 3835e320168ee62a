' Runs the staged beam analysis of one wale segment. It lays nodes evenly along the straight line
' between the wale's start and end nodes, then moves or inserts nodes at strut and anchor
' connections, hydraulic pin joints and single wall items, sizes one result record per stage, and
' solves each active stage. Each stage builds line loads from design-section support forces or
' from a connected bracing line's patterns, adds adjacent-wall, pile and arching effects, scales
' them for a tilted section, and passes them to one of three FEM solvers. The methods share
' MyWaler's x, y and l arrays, nNodes and the per-stage RES records, so coordinates must be
' refined before results are sized and loads placed before solving.
Partial Module MOD_Wales3D


    Partial Public Class WaleSegment

        '----------------------------------------------------------
        Private Sub ResetWalerBeamStageResults()
            ' Sizes RES to one record per entry of IsActive and resets each to nNodes+1 node
            ' slots, so nNodes must already hold the refined node count.
            Dim i1 As Integer = IsActive.GetUpperBound(0)
            ReDim MyWaler.RES(i1)
            For i As Integer = 0 To i1
                ResetWalerBeamStageResults(MyWaler.RES(i), nNodes)
            Next
        End Sub
        ''' <summary>
        ''' Zeroes the four peak values and re-creates every per-node array with indices 0 to n,
        ''' discarding old data; ImaxM, ImaxV and the StressCheckMax values are left as they were.
        ''' Each node gets its own new MyXML_Result, so no entry is shared between nodes.
        ''' </summary>
        Public Sub ResetWalerBeamStageResults(ByRef W As WalerBeamStageResults, ByRef n As Integer)
            W.Mmax = 0
            W.Pmax = 0
            W.Vmax = 0
            W.Wmax = 0
            ReDim W.DYI(n), W.DYJ(n)
            ReDim W.MI(n), W.MJ(n), W.PI(n), W.PJ(n), W.QL(n)
            ReDim W.VI(n), W.VJ(n), W.wi(n), W.wj(n)
            ReDim W.McapL(n), W.McapR(n), W.VcapL(n), W.VcapR(n), W.StressCheck(n), W.StressCheckM(n), W.StressCheckV(n)
            ReDim W.MyXML(n), W.Lux(n), W.Luy(n), W.Lub(n), W.FS(n)
            For i As Integer = 0 To n
                W.MyXML(i) = New MyXML_Result
            Next
        End Sub
        ''' <summary>
        ''' Clears only the stress-check arrays and the per-node XML results, keeping computed
        ''' deflections, forces and loads; W.MyXML is not resized here, so it must already hold at
        ''' least n+1 entries.
        ''' </summary>
        Public Sub ResetWalerBeamStressChecks(ByRef W As WalerBeamStageResults, ByRef n As Integer)
            ReDim W.StressCheck(n), W.StressCheckM(n), W.StressCheckV(n)
            For i As Integer = 0 To n
                W.MyXML(i) = New MyXML_Result
            Next
        End Sub
        ''' <summary>
        ''' Applies the single-record reset to every stage record; a Nothing array is ignored.
        ''' </summary>
        Public Sub ResetWalerBeamStressChecks(ByRef W() As WalerBeamStageResults, ByRef n As Integer)
            If W Is Nothing Then Exit Sub
            Dim i0 As Integer = W.GetUpperBound(0)
            For i As Integer = 0 To i0
                ResetWalerBeamStressChecks(W(i), n)
            Next
        End Sub
        ''' <summary>
        ''' Spaces nodes evenly between the wale's start and end nodes and stores each node's
        ''' straight distance from the start in l. With n=4 from (0,0) to (10,0), x becomes 0, 2.5,
        ''' 5, 7.5, 10 and l matches. The node count comes from the existing x array, not from
        ''' nNodes, and l(0) is not written here.
        ''' </summary>
        Private Sub PassCoordinatesToPoints(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            Dim x0, y0, x1, y1 As Double
            Dim n As Integer = MyWaler.x.GetUpperBound(0)
            '----------------------------------------------------
            Dim L As List(Of NODE) = GetStartEndNodes(NN, NV, WP)
            x0 = L(0).X
            y0 = L(0).Y
            x1 = L(1).X
            y1 = L(1).Y
            '----------------------------------------------------
            MyWaler.x(0) = x0
            MyWaler.y(0) = y0
            For i As Integer = 1 To n
                MyWaler.x(i) = x0 + i * (x1 - x0) / n
                MyWaler.y(i) = y0 + i * (y1 - y0) / n
                MyWaler.l(i) = Math.Sqrt((MyWaler.x(i) - MyWaler.x(0)) ^ 2 + (MyWaler.y(i) - MyWaler.y(0)) ^ 2)
            Next
            ' The last node is set exactly to the end node so that round-off in the loop cannot
            ' leave a gap at the end.
            MyWaler.x(n) = x1
            MyWaler.y(n) = y1
        End Sub
        ''' <summary>
        ''' Plan distance between the same start and end nodes used to place the coordinates; only X
        ''' and Y are used.
        ''' </summary>
        Public Function ReturnLength(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter)) As Double
            Dim x0, y0, x1, y1 As Double
            Dim L As List(Of NODE) = GetStartEndNodes(NN, NV, WP)
            x0 = L(0).X
            y0 = L(0).Y
            x1 = L(1).X
            y1 = L(1).Y
            '----------------------------------------------------
            Return Math.Sqrt((x0 - x1) ^ 2 + (y0 - y1) ^ 2)
        End Function
        ''' <summary>
        ''' Copies the force, deflection, load, capacity and stress-check arrays plus the peak
        ''' values and their indices from W1 into W2; MyXML, Lux, Luy, Lub, FS and QLmax are not
        ''' copied, so W2 keeps its own.
        ''' </summary>
        Public Function CopyWalerBeamStageResults(ByRef W1 As WalerBeamStageResults, ByRef W2 As WalerBeamStageResults)
            Mod_Math.Array_Copy(W1.DYI, W2.DYI, -1)
            Mod_Math.Array_Copy(W1.DYJ, W2.DYJ, -1)
            Mod_Math.Array_Copy(W1.wi, W2.wi, -1)
            Mod_Math.Array_Copy(W1.wj, W2.wj, -1)
            Mod_Math.Array_Copy(W1.QL, W2.QL, -1)
            Mod_Math.Array_Copy(W1.MI, W2.MI, -1)
            Mod_Math.Array_Copy(W1.MJ, W2.MJ, -1)
            Mod_Math.Array_Copy(W1.VI, W2.VI, -1)
            Mod_Math.Array_Copy(W1.VJ, W2.VJ, -1)
            Mod_Math.Array_Copy(W1.PI, W2.PI, -1)
            Mod_Math.Array_Copy(W1.PJ, W2.PJ, -1)
            Mod_Math.Array_Copy(W1.McapL, W2.McapL, -1)
            Mod_Math.Array_Copy(W1.McapR, W2.McapR, -1)
            Mod_Math.Array_Copy(W1.VcapL, W2.VcapL, -1)
            Mod_Math.Array_Copy(W1.VcapR, W2.VcapR, -1)
            Mod_Math.Array_Copy(W1.StressCheck, W2.StressCheck, -1)
            Mod_Math.Array_Copy(W1.StressCheckM, W2.StressCheckM, -1)
            Mod_Math.Array_Copy(W1.StressCheckV, W2.StressCheckV, -1)
            W2.Mmax = W1.Mmax
            W2.ImaxM = W1.ImaxM
            W2.Vmax = W1.Vmax
            W2.ImaxV = W1.ImaxV
            W2.Pmax = W1.Pmax
            W2.Wmax = W1.Wmax
            W2.StressCheckMax = W1.StressCheckMax
            W2.StressCheckMaxM = W1.StressCheckMaxM
            W2.StressCheckMaxV = W1.StressCheckMaxV
        End Function
        ''' <summary>
        ''' Order matters: the node count is estimated, nodes are placed and refined, and only then
        ''' is nNodes read back from the refined l array so the result arrays match the final node
        ''' count. Stages whose IsActive flag is False keep their zeroed results. Any exception
        ''' stops the remaining stages and is shown in a message box.
        ''' </summary>
        Public Sub AnalyzeWalerAllStages(ByRef DS() As DesignSection, ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            '-----------------------------------------------------
            Try
                ResetResults()
                '------------------------------------------------------------
                ResetNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.GeneralInfo)
                PassCoordinatesToPoints(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                '-----------------------------------------------
                RefineCoordinatesForSupports(P3.Struts3D, P3.Anchors3D, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.HydraulicWalers)
                RefineCoordinatesSingleWallItems(P3.WallPerimeters, P3)
                ' Refinement may have inserted nodes, so nNodes is taken from the final length
                ' array rather than from ResetNodes.
                nNodes = MyWaler.l.GetUpperBound(0)
                ResetWalerBeamStageResults()
                '----------------------------------------------
                Dim MyXML As New MyXML_Result
                Dim n As Integer = IsActive.GetUpperBound(0)
                '----------------------------------------------
                For i As Integer = 0 To n
                    If IsActive(i) Then AnalyzeStage(i, DS, MyIndex, P3.WallPerimeters, P3)
                Next
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Sets nNodes from the wale length at a spacing of 0.5, or 0.25 when UnitSystem is above
        ''' 1, with a floor of 200. A length of 150 at spacing 0.5 gives 300; a length of 60 gives
        ''' 120, so 200 is used.
        ''' </summary>
        Private Sub ResetNodes(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim La As Double = ReturnLength(NN, NV, WP)
            Dim m As Double = 0.5
            If MyI.UnitSystem > 1 Then m = 0.25
            nNodes = Math.Max(200, La / m)
        End Sub
        ''' <summary>
        ''' Moves existing nodes onto support connection points so the FEM model has a node where
        ''' each support acts. k0 is a working copy of the node distances with k0(0)=0. It is passed
        ''' to every snapping call, so each later snap sees the nodes already moved. Hydraulic pin
        ''' joints are snapped first when the section type is 1.
        ''' </summary>
        Private Sub RefineCoordinatesForSupports(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByRef MyIndex As Integer, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef HydraulicWalers As List(Of HydraulicWale))
            Dim n As Integer = MyWaler.x.GetUpperBound(0), i As Integer
            Dim k0(n) As Double
            For i = 1 To n
                k0(i) = MyWaler.l(i)
            Next
            Dim La As Double = k0(n)
            If WalerSectionType = 1 Then RefineCoordinatesPThydWale(MyWaler, k0, HydraulicWalers)
            '---------------------------------------------------------
            Dim L3() As Double, L3i() As Integer, c As Integer = -1
            If S3 IsNot Nothing Then
                For i = 0 To S3.Count - 1
                    If S3(i).UseWaleN1 Then
                        If S3(i).WL1_Index = MyIndex Then
                            c = c + 1
                            ReDim Preserve L3(c), L3i(c)
                            L3i(c) = 0
                            L3(c) = S3(i).DistanceFromStartWaleNode(Me, True, NN, NV, WP)
                        End If
                    End If
                    If S3(i).GENERALTYPE = GT_.Strut Then
                        If S3(i).UseWaleN2 Then
                            If S3(i).WL2_Index = MyIndex Then
                                c = c + 1
                                ReDim Preserve L3(c), L3i(c)
                                L3i(c) = 0
                                L3(c) = S3(i).DistanceFromStartWaleNode(Me, False, NN, NV, WP)
                            End If
                        End If
                    End If
                Next i
            End If
            '-------------------------------------------------------------
            If Not L3 Is Nothing Then
                ' Each distance moves at most one node, and the node count does not change.
                For i = 0 To L3.GetUpperBound(0)
                    '-----------------------------------------------------------------
                    RefineCoordinatesPT(MyWaler, k0, L3(i))
                    '----------------------------------------------
                Next
            End If

        End Sub
        ''' <summary>
        ''' Snaps the node nearest to distance L3 onto L3, keeping the node count fixed. Nothing
        ''' happens if a node already lies exactly at L3 or if L3 is not strictly inside an
        ''' interval. The new point is interpolated along the straight start-to-end line using the
        ''' total length L1(n). For n of at least 2 the end nodes stay fixed: in the first interval
        ''' node 1 moves, and in the last interval node n-1 moves. With nodes at 0, 2.5, 5, 7.5, 10
        ''' and L3=3, the interval is 2.5–5 and ld=0.5 &lt; ldd=2, so node 1 moves to 3; L3=9 moves
        ''' node 3 to 9.
        ''' </summary>
        Private Sub RefineCoordinatesPT(ByRef W As WalerBeamResults, ByRef L1() As Double, ByRef L3 As Double)
            Dim n As Integer = W.x.GetUpperBound(0)
            '----------------------------------------------
            For i As Integer = 0 To n
                If L1(i) = L3 Then Exit Sub
            Next
            '-----------------------------------------------------------------
            Dim xiN As Double, yiN As Double, Li As Double
            Li = L1(n)
            xiN = W.x(0) + L3 * (W.x(n) - W.x(0)) / Li
            yiN = W.y(0) + L3 * (W.y(n) - W.y(0)) / Li
            '----------------------------------------------
            Dim ld, ldd As Double
            For i As Integer = 1 To n
                ' The strict comparisons keep the moved node between its neighbours, so l stays
                ' increasing.
                If (L3 > L1(i - 1)) And (L3 < L1(i)) Then
                    ld = L3 - L1(i - 1)
                    ldd = L1(i) - L3

                    If (i > 1) And (i < n) Then
                        If ld <= ldd Then
                            W.x(i - 1) = xiN
                            W.y(i - 1) = yiN
                            W.L(i - 1) = L3
                            L1(i - 1) = L3
                        Else
                            W.x(i) = xiN
                            W.y(i) = yiN
                            W.L(i) = L3
                            L1(i) = L3
                        End If
                    ElseIf i = 1 Then
                        W.x(1) = xiN
                        W.y(1) = yiN
                        W.L(i) = L3
                        L1(1) = L3
                    ElseIf i = n Then
                        W.x(n - 1) = xiN
                        W.y(n - 1) = yiN
                        W.L(n - 1) = L3
                        L1(n - 1) = L3
                    End If
                    Exit For
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Snaps a node onto each pin joint position of the hydraulic wale, using its LpinOffset
        ''' and the joint list returned by getJoints.
        ''' </summary>
        Private Sub RefineCoordinatesPThydWale(ByRef W As WalerBeamResults, ByRef L1() As Double, ByRef HydraulicWalers As List(Of HydraulicWale))
            If WalerSectionType <> 1 Then Exit Sub
            '---------------------------------------------------------
            Dim Lp As New List(Of Double)
            Dim X As Double = HydraulicWalers(WL_Index).LpinOffset
            Dim SplitByElement As Boolean = False
            Dim mySecIndex As List(Of Integer) = Nothing
            Dim myJointIndex As List(Of Integer) = Nothing
            '---------------------------------------------------------
            Lp = getJoints(X, SplitByElement, mySecIndex, myJointIndex)
            If Lp.Count > 0 Then
                For i As Integer = 0 To Lp.Count - 1
                    RefineCoordinatesPT(W, L1, Lp(i))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Unlike the support snapping, this inserts new nodes at single wall item positions, so
        ''' the arrays grow. Mode 0 asks for piles and temporary supports, mode 1 passes an empty
        ''' type list to GetPositionOfSingleWallItems, and mode 2 or any other value adds nothing.
        ''' </summary>
        Private Sub RefineCoordinatesSingleWallItems(ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim LP As New List(Of Double)
            Select Case LoadAnalysisMode
                Case 0
                    Dim WS As WallSegment = WP(WP_Index).SEGS(WS_Index)
                    Dim Types As New List(Of Integer) From {SingleWallItem.TYPE.Pile, SingleWallItem.TYPE.TempSupport}
                    LP = WS.GetPositionOfSingleWallItems(Z, Types, P3)
                    If LP.Count = 0 Then Exit Sub
                Case 2
                    Exit Sub
                Case 1
                    Dim WS As WallSegment = WP(WP_Index).SEGS(WS_Index)
                    Dim Types As New List(Of Integer)
                    LP = WS.GetPositionOfSingleWallItems(Z, Types, P3)
                    If LP.Count = 0 Then Exit Sub
            End Select

            Dim iAtX As Integer
            For j As Integer = 0 To LP.Count - 1
                iAtX = Find_iAtX(LP(j))
                If iAtX < 0 Then Continue For
                ' Positions are compared after rounding to two decimals. If the found node lies
                ' before the position, the insertion index moves to the next node, and no node is
                ' inserted when one already matches, for example 3.001 against a node at 3.00.
                If Math.Round(MyWaler.L(iAtX), 2) < Math.Round(LP(j), 2) Then iAtX = iAtX + 1
                If Math.Round(MyWaler.L(iAtX), 2) <> Math.Round(LP(j), 2) Then
                    InsertPointOnWalerNodes(iAtX, LP(j))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Inserts a node at index iIns with distance Ltemp, interpolating x and y linearly between
        ''' the nodes at iIns-1 and iIns as they were before insertion; an index of 0 uses the first
        ''' interval instead. With L values 2.5 and 5 and x values 2.5 and 5, Ltemp=3 gives x=3.
        ''' </summary>
        Private Sub InsertPointOnWalerNodes(ByRef iIns As Integer, ByRef Ltemp As Double)
            '--------------------------------------------------------------
            Dim N As Integer = MyWaler.L.GetUpperBound(0)
            Dim i1 As Integer = iIns - 1
            Dim i2 As Integer = iIns
            If i1 < 0 Then
                i1 = 0
                i2 = 1
            End If
            ' Lo and the interval length are read before L is shifted, and x and y are each
            ' interpolated before their own array is shifted, so every read refers to the old
            ' nodes.
            Dim l12 As Double = MyWaler.L(i2) - MyWaler.L(i1)
            Dim Lo As Double = MyWaler.L(i1)
            Dim W0 As Double
            '-------------------------------------------------------------
            Array_InsertPoint(MyWaler.L, Ltemp, iIns)
            W0 = (Ltemp - Lo) * (MyWaler.x(i2) - MyWaler.x(i1)) / l12 + MyWaler.x(i1)
            Array_InsertPoint(MyWaler.x, W0, iIns)
            W0 = (Ltemp - Lo) * (MyWaler.y(i2) - MyWaler.y(i1)) / l12 + MyWaler.y(i1)
            Array_InsertPoint(MyWaler.y, W0, iIns)
        End Sub
        ''' <summary>
        ''' Builds the line load for stage MyN and then solves it. Both load routes write into
        ''' RES(MyN).wi and wj. A connected bracing line supplies only its own patterns and pile
        ''' loads, so nodes outside its ranges keep the zeros from the reset. Otherwise the
        ''' segment's support load is spread over the full length first, and the load patterns then
        ''' overwrite their ranges. Arching and the section-angle scaling always follow once the
        ''' loads exist.
        ''' </summary>
        Private Sub AnalyzeStage(ByRef MyN As Integer, ByRef DS() As DesignSection, ByVal MyIndex As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            '------------------------------------------------------------------------------
            Dim MyXML As New MyXML_Result
            Dim SplitWalesAtCertainDistance As Boolean
            '------------------------------------------------------------------------------
            If ConnectToBracingLine Then
                Dim mySB As BracingLine3D = GetBracingLineByTag(ConnectedBracingLineTag, WP)
                If mySB IsNot Nothing Then
                    With mySB
                        PassLoadFromLoadPatternsClass(.LoadingPatterns, DS, MyN)
                        PlacePilePointLoadsForBracingLine(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, mySB, DS, P3.Anchors3D, P3.Struts3D, P3.WaleSegments, P3)
                    End With
                End If
            Else
                Dim WPI As Double = PassLoadFromSupport(P3.WallPerimeters(WP_Index), DS, MyN, P3)
                ' The uniform support load goes on both ends of every node slot before any pattern
                ' is applied, so patterns replace it rather than add to it.
                For i As Integer = 0 To MyWaler.RES(MyN).MI.GetUpperBound(0)
                    MyWaler.RES(MyN).wi(i) = WPI
                    MyWaler.RES(MyN).wj(i) = WPI
                Next
                PassLoadFromLoadPatterns(LoadingPatterns, DS, MyN)
                CalculateLineLoadsDueToAdjacentWallSegments(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR)
                PlacePilePointLoads(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, P3)
            End If
            '---------------------------------------------------------
            PerformArchingAnalysis(P3.WallPerimeters, MyN, P3.Surfaces3D, P3.NODES, P3.NODES_VAR)
            ''-----------------------------------------------------------
            AdjustLoadsForWalerCustomAngle(MyN, DS, WP, P3.WaleSections)
            '------------------------------------------------------------------------------
            Dim MultiFEM As Boolean = False, HydPinLocations As List(Of Double)
            ' More than one FEM segment is needed when pin joints split the wale. For hydraulic
            ' sections (type 1) this happens when pin locations exist, or when
            ' HYDpinJointLocationsnl returns any; that call is only made when JointCapMout_ALL is
            ' 0. For other sections it happens when MC_L has entries.
            If WalerSectionType = 1 Then
                HydPinLocations = New List(Of Double)
                HydPinLocations = HYDpinJointLocations()
                Dim HydPinLocationsNL As New List(Of Double)
                If P3.HydraulicWalers(WL_Index).JointCapMout_ALL = 0 Then
                    HydPinLocationsNL = HYDpinJointLocationsnl(HydPinLocations, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                End If
                If (HydPinLocations.Count > 0) Or (HydPinLocationsNL.Count > 0) Then MultiFEM = True
            Else
                If MC_L.Count > 0 Then MultiFEM = True
            End If
            '-------------------------------------------------------------------------------------
            Dim iA As Integer = StartWalerIndex
            Dim iE As Integer = EndWalerIndex
            If StartConnectionIsLoadedFromPreviousWaler Then iA = -3
            If EndConnectionIsLoadedFromPreviousWaler Then iE = -3
            If iA < 0 Or iE < 0 Then
                FEM_SolutionFreeEnds(MyN, SplitWalesAtCertainDistance, MyXML, MyIndex, iA, iE, MyWaler.RES(MyN), P3, False)
            Else
                If MultiFEM Then
                    FEM_SolutionWithPinJoints(MyN, SplitWalesAtCertainDistance, MyXML, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3)
                Else
                    FEM_Solution(MyN, SplitWalesAtCertainDistance, MyXML, MyIndex, P3)
                End If

            End If
            '-------------------------------------------------------------------------------
            SetMaxMomentShearStage(MyWaler.RES(MyN))
            ' Stage peaks are folded into the waler-wide envelope, so MyWaler keeps the largest
            ' moment, shear, load and QL over all analysed stages.
            MyWaler.MMax = Math.Max(MyWaler.MMax, MyWaler.RES(MyN).Mmax)
            MyWaler.Vmax = Math.Max(MyWaler.Vmax, MyWaler.RES(MyN).Vmax)
            MyWaler.Wmax = Math.Max(MyWaler.Wmax, MyWaler.RES(MyN).Wmax)
            MyWaler.QLmax = Math.Max(MyWaler.QLmax, MyWaler.RES(MyN).QLmax)
        End Sub
        ''' <summary>
        ''' Returns the support force of the segment's design section at stage MyN as a load per
        ''' unit length. SP_Index is clamped to the last support, and the stage to that support's
        ''' last stage. With no supports the result is 0, and an exception while reading leaves WPI
        ''' at 0 before the later steps run. With Fx=100, angle 30 and spacing S=2 the result is
        ''' 100×cos 30°/2 ≈ 43.3.
        ''' </summary>
        Private Function PassLoadFromSupport(ByRef WP As WallPerimeter, ByRef DS() As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim WPI As Double
            Dim si As Integer, id As Integer, isp As Integer
            Try
                If WP.SEGS(WS_Index).UseCustomDS Then id = WP.SEGS(WS_Index).DSindex Else id = WP.DS_Index
                isp = SP_Index
                If DS(id).Supports.Count = 0 Then GoTo JumpHere
                isp = Math.Min(isp, DS(id).Supports.Count - 1)
                If isp < 0 Then GoTo JumpHere
                si = Math.Min(MyN, DS(id).Supports(isp).IsActive.GetUpperBound(0))
                WPI = DS(id).Supports(isp).Fx(si)
            Catch ex As Exception
            End Try
            ' When the segment passes the worst linked load and more than one section is linked,
            ' the largest absolute Fx at the same support and stage index across the linked
            ' sections is used; a failure part way through keeps the maximum found so far.
            If WP.SEGS(WS_Index).LinkedDSpassWorstLoad Then
                Dim list As New List(Of Integer)
                list = DesignSection.ListOfLinkedDS(P3.DesignSections, id)
                If list.Count > 1 Then
                    Try
                        WPI = Math.Abs(WPI)
                        For Each a As Integer In list
                            WPI = Math.Max(WPI, Math.Abs(DS(a).Supports(isp).Fx(si)))
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If
            Try
                ' Projects the force with the support angle in degrees and divides by the spacing
                ' S, giving a positive load per unit length.
                WPI = WPI * Math.Cos(DS(id).Supports(isp).Angle * Math.PI / 180)
                WPI = Math.Abs(WPI / DS(id).Supports(isp).S)
            Catch
            End Try
JumpHere:
            Return WPI
        End Function
        ''' <summary>
        ''' Spreads the support load uniformly over every node slot of stage MyN, as the
        ''' non-bracing-line path of AnalyzeStage does; no value is returned.
        ''' </summary>
        Private Function DistributeLoad(ByRef WP As WallPerimeter, ByRef DS() As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            Dim WPI As Double = PassLoadFromSupport(WP, DS, MyN, P3)
            For i As Integer = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                MyWaler.RES(MyN).wi(i) = WPI : MyWaler.RES(MyN).wj(i) = WPI
            Next
        End Function
        ''' <summary>
        ''' Patterns are applied in list order, and each one assigns rather than adds, so where
        ''' ranges overlap the last pattern wins.
        ''' </summary>
        Private Sub PassLoadFromLoadPatterns(ByRef L As List(Of WaleLoadingPattern), ByRef DS() As DesignSection, ByRef MyN As Integer)
            If L Is Nothing Then Exit Sub
            For Each a As WaleLoadingPattern In L
                PassLoadFromLoadPattern(a, DS, MyN)
            Next
        End Sub
        ''' <summary>
        ''' Converts the pattern's start and end distances to node indices. Distances at or beyond
        ''' the wale length are clamped to the last node, a reversed range is swapped and negative
        ''' indices are raised to 0. The load comes from the pattern's own design section and
        ''' support, computed as in PassLoadFromSupport but without error trapping or the
        ''' linked-section worst case.
        ''' </summary>
        Private Sub PassLoadFromLoadPattern(ByRef L As WaleLoadingPattern, ByRef DS() As DesignSection, ByRef MyN As Integer)
            Dim n As Integer = MyWaler.l.GetUpperBound(0)
            Dim Li As Double = MyWaler.l(n)
            Dim i1 As Integer = Find_iAtX(L.L1)
            Dim i2 As Integer = Find_iAtX(L.L2)
            If L.L1 >= Li Then i1 = n
            If L.L2 >= Li Then i2 = n
            If i2 < i1 Then Call SwapValues(i1, i2)
            i1 = Math.Max(0, i1)
            i2 = Math.Max(0, i2)
            '--------------------------------------------------------------------
            Dim WPis As Double, WPi As Double
            Dim id As Integer = L.DSindex, i As Integer = MyN
            Dim isp As Integer = L.SPindex
            If DS(id).Supports.Count = 0 Then Exit Sub
            isp = Math.Min(isp, DS(id).Supports.Count - 1)
            Dim si As Integer = Math.Min(i, DS(id).Supports(isp).IsActive.GetUpperBound(0))
            WPis = DS(id).Supports(isp).Fx(si)
            WPi = WPis * Math.Cos(DS(id).Supports(isp).Angle * Math.PI / 180)
            WPi = Math.Abs(WPi / DS(id).Supports(isp).S)
            DistributeLoadCustom(WPi, i1, i2, MyN)
        End Sub
        ''' <summary>
        ''' Same as the structure-based pattern list, for the class-based patterns used by bracing
        ''' lines; later patterns overwrite overlapping ranges.
        ''' </summary>
        Private Sub PassLoadFromLoadPatternsClass(ByRef L As List(Of WaleLoadingPatternClass), ByRef DS() As DesignSection, ByRef MyN As Integer)
            If L Is Nothing Then Exit Sub
            For i As Integer = 0 To L.Count - 1
                PassLoadFromLoadPatternClass(L(i), DS, MyN)
            Next
        End Sub
        ''' <summary>
        ''' ApplyToFullLength covers nodes 0 to n directly; otherwise the range is mapped and
        ''' clamped as in PassLoadFromLoadPattern.
        ''' </summary>
        Private Sub PassLoadFromLoadPatternClass(ByRef L As WaleLoadingPatternClass, ByRef DS() As DesignSection, ByRef MyN As Integer)
            Dim n As Integer = MyWaler.l.GetUpperBound(0)
            Dim Li As Double = MyWaler.l(n)
            Dim i1, i2 As Integer
            If L.ApplyToFullLength Then
                i1 = 0
                i2 = n
            Else
                i1 = Find_iAtX(L.L1)
                i2 = Find_iAtX(L.L2)
                If L.L1 >= Li Then i1 = n
                If L.L2 >= Li Then i2 = n
                If i2 < i1 Then Call SwapValues(i1, i2)
                i1 = Math.Max(0, i1)
                i2 = Math.Max(0, i2)
            End If

            '--------------------------------------------------------------------
            Dim WPis As Double, WPi As Double
            Dim id As Integer = L.DSindex, i As Integer = MyN
            Dim isp As Integer = L.SPindex
            If DS(id).Supports.Count = 0 Then Exit Sub
            isp = Math.Min(isp, DS(id).Supports.Count - 1)
            Dim si As Integer = Math.Min(i, DS(id).Supports(isp).IsActive.GetUpperBound(0))
            WPis = DS(id).Supports(isp).Fx(si)
            WPi = WPis * Math.Cos(DS(id).Supports(isp).Angle * Math.PI / 180)
            WPi = Math.Abs(WPi / DS(id).Supports(isp).S)
            DistributeLoadCustom(WPi, i1, i2, MyN)
        End Sub
        ''' <summary>
        ''' Writes VAL over nodes i1 to i2: only wj at the first node, only wi at the last, and both
        ''' at the nodes between, so loads just outside the range keep their values. For i1=2 and
        ''' i2=5 it sets wj(2), wi and wj at 3 and 4, and wi(5); with i1=i2 only wj(i1) and wi(i1)
        ''' change. Nothing happens when i1 is at or past the last node.
        ''' </summary>
        Private Sub DistributeLoadCustom(ByRef VAL As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyN As Integer)
            If i1 >= MyWaler.x.GetUpperBound(0) Then Exit Sub
            MyWaler.RES(MyN).wj(i1) = VAL
            For i As Integer = i1 + 1 To i2 - 1
                MyWaler.RES(MyN).wi(i) = VAL
                MyWaler.RES(MyN).wj(i) = VAL
            Next
            MyWaler.RES(MyN).wi(i2) = VAL
        End Sub
        ''' <summary>
        ''' Scales wi, wj and QL by 1/|cos| of the section angle's departure from 90, so a section
        ''' at 90 is left untouched. With angles in degrees, a section angle of 60 gives a departure
        ''' of -30 and a factor of about 1.155. It runs after all stage loads are placed, so
        ''' pattern, pile and arching loads are all scaled.
        ''' </summary>
        Private Sub AdjustLoadsForWalerCustomAngle(ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSEC() As WaleSection)
            Dim ang As Double = Return_WalerSectionAngle(DS, WP, WSEC) - 90
            If ang = 0 Then Exit Sub
            '----------------------------------------------------
            Dim Coef As Double = 1 / Math.Abs(Math.Cos(RAD(ang)))
            For i As Integer = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                MyWaler.RES(MyN).wi(i) *= Coef
                MyWaler.RES(MyN).wj(i) *= Coef
                MyWaler.RES(MyN).QL(i) *= Coef
            Next

        End Sub
        ''' <summary>
        ''' Multiplies reactions by |cos| of the same departure, undoing the factor applied to
        ''' loads: a reaction of 115.5 at a departure of -30 becomes about 100. Nothing is done for
        ''' a zero departure or a Nothing array.
        ''' </summary>
        Private Sub AdjustReactionsToHorizontal(ByRef FX() As Double, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSEC() As WaleSection)
            Dim ang As Double = Return_WalerSectionAngle(DS, WP, WSEC) - 90
            If ang = 0 Then Exit Sub
            If FX Is Nothing Then Exit Sub
            Dim Coef As Double = Math.Abs(Math.Cos(RAD(ang)))
            For i As Integer = 0 To FX.GetUpperBound(0)
                FX(i) *= Coef
            Next
        End Sub

    End Class
End Module
