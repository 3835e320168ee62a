' Solves the waler beam for one stage as a finite-element beam with pin joints and writes the
' results back into the waler's per-station arrays. Support positions from struts, anchors and the
' waler ends are gathered, sorted, and merged where several fall on one station. Joint points are
' then inserted between supports, and every span is halved by a midpoint node. The waler's
' distributed and point loads for stage MyN are mapped onto these elements, the model is solved,
' and shear, moment and deflection are read back at each station, after which support reactions
' are adjusted and handed on to the struts and anchors.
Imports System.Data.SqlClient
Imports VALRANO.MOD_WallPerimeters
Imports VALRANO.MOD_SectionDefinition
Imports VALRANO.frmSectionDefinition

Partial Module MOD_Wales3D

    Partial Class WaleSegment
        Private Sub FEM_SolutionWithPinJoints(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef wp As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim TypeofAnalysis = True
            'TypeofAnalysis = 1 -> Uniform Soil Pressure Analysis
            'TypeofAnalysis = 2 -> Variable Active Pressure w soil reactions (trapezoidal load)
            Dim lP() As Double
            Dim pC(,) As Double
            Dim i As Integer, It As Integer
            Dim i2 As Integer
            Dim FlagWale As Boolean
            Dim MC_L As List(Of Double) = New List(Of Double)
            ' Joint locations come from HYDpinJointLocations for section type 1; other section
            ' types start from the positions held in the field.
            If Me.WalerSectionType = 1 Then
                MC_L = HYDpinJointLocations()
            Else
                ' This takes a copy of the field's list, so the points added below do not
                ' land in Me.MC_L.
                MC_L = New List(Of Double)(Me.MC_L)
                'add nonlinear model point markers
            End If
            Dim MC_L_duplicate As List(Of Double)
            MC_L_duplicate = New List(Of Double)

            ' Extra points from HYDpinJointLocationsnl are added only when JointCapMout_ALL is
            ' zero. They are merged into MC_L and also kept apart in MC_L_duplicate, which later
            ' switches the model to plastic and marks the elements that start at them.
            If P3.HydraulicWalers(Me.WL_Index).JointCapMout_ALL <> 0 Then
                ' yield point at connection
            Else
                MC_L_duplicate = HYDpinJointLocationsnl(MC_L, NN, NV, wp)
                For dc = 0 To MC_L_duplicate.Count - 1
                    MC_L.Add(MC_L_duplicate(dc))
                Next
                MC_L.Sort()
                MC_L_duplicate.Sort()
            End If

            Dim K As Integer = -1
            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If
            Dim II() As Integer
            Dim pII(,) As Integer
            Dim A() As Integer
            Dim pA(,) As Integer
            Dim C() As Integer
            Dim iV() As Integer
            Dim XLast As Double
            Dim T As Integer
            ' lP, II, A and C are parallel arrays with one entry per support, and every swap and
            ' resize below moves all four together. A start support is seeded as entry 0, with lP
            ' left at 0 and II = 2.
            If Me.StartWalerIndex >= 0 Then
                ReDim lP(0)
                ReDim II(0)
                ReDim A(0)
                ReDim C(0)
                II(0) = 2
            End If
            XLast = MyWaler.l(MyWaler.l.GetUpperBound(0))
            PositionStrutArrays(P3.Struts3D, MyN, lP, II, A, MyIndex, C, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            PositionAnchorArrays(P3.Anchors3D, MyN, lP, II, A, MyIndex, C, XLast, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            ' An end support at the last waler station is added with II = 2. Either way, K ends up
            ' as the index of the last support.
            If Me.EndWalerIndex >= 0 Then
                K = lP.GetUpperBound(0) + 1
                ReDim Preserve lP(K), II(K), A(K), C(K)
                lP(K) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                II(K) = 2
            Else
                K = lP.GetUpperBound(0)
            End If

            ReDim iV(K)
            ' Exchange sort by position that carries II, A and C along. Equal positions are
            ' swapped too, so their relative order is not kept.
            For i = 0 To lP.GetUpperBound(0) - 1
                For It = i + 1 To lP.GetUpperBound(0)
                    If lP(It) <= lP(i) Then SwapValues(lP(It), lP(i)) : SwapValues(II(It), II(i)) : SwapValues(A(It), A(i)) : SwapValues(C(It), C(i))
                Next
            Next

            ' iV maps each support position to its station index through Find_iAtX.
            For i = 0 To K
                iV(i) = Find_iAtX(lP(i))
            Next
            i = K
            iV(i) = Find_iAtX(lP(i))
            'Rearrange to get a sweap to the right
            Dim iReduced() As Integer
            Dim iSection() As Integer
            ReDim iReduced(K)
            For i = 0 To K
                iReduced(i) = iV(i)
            Next
' Removes repeated station indices from iReduced by shifting the tail left and shrinking the array
' by one. The scan restarts after every removal, so for iV = {0, 5, 5, 9} the result is {0, 5, 9}.
Jump21:
            It = iReduced.GetUpperBound(0)
            For i = 0 To It - 1
                For i2 = i + 1 To It
                    If iReduced(i) = iReduced(i2) Then
                        For j = i2 To It - 1
                            iReduced(j) = iReduced(j + 1)
                        Next
                        ReDim Preserve iReduced(It - 1)
                        GoTo Jump21
                    End If
                Next
            Next
            'A Reduced index is achieved. Organise it if necessary
            It = iReduced.GetUpperBound(0)
            ' For each unique station, iSection counts how many further supports share it: it
            ' starts at -1 and gains one per match, so {0, 5, 5, 9} gives {0, 1, 0}. When no
            ' station repeats, the block below is skipped and iSection stays all -1.
            ReDim iSection(It)
            For i = 0 To It
                iSection(i) = -1
            Next
            If It < K Then
                For i = 0 To It
                    For i2 = 0 To K
                        If iReduced(i) = iV(i2) Then iSection(i) += 1
                    Next
                Next
                ' Ms1 is the largest extra count and sets the column bound of pC, pII and pA. Row
                ' i holds the C, II and A values of every support on unique station i, in sorted
                ' order.
                Dim Ms1 As Integer = 0
                For i = 0 To It
                    If iSection(i) > Ms1 Then Ms1 = iSection(i)
                Next
                ReDim pC(It, Ms1), pII(It, Ms1), pA(It, Ms1)
                Dim lPr(It) As Double
                For i = 0 To It
                    T = 0
                    For i2 = 0 To K
                        If iReduced(i) = iV(i2) Then
                            ' The position of a group is taken from its first support.
                            If T = 0 Then lPr(i) = lP(i2)
                            pC(i, T) = C(i2) : pII(i, T) = II(i2) : pA(i, T) = A(i2)
                            T = T + 1
                        End If
                    Next
                Next
                ' The one-dimensional arrays keep only the first support of each group, while the
                ' full groups stay in pC, pII and pA for PassLoadToSupports. K now indexes unique
                ' stations.
                ReDim iV(It), C(It), II(It), A(It)
                For i = 0 To It
                    iV(i) = iReduced(i)
                    C(i) = CInt(pC(i, 0))
                    II(i) = pII(i, 0)
                    A(i) = pA(i, 0)
                Next
                lP = lPr
                K = It
            End If
            Dim lV() As Double
            Dim qV() As Double
            Dim lVN() As Double
            Dim qVN() As Double
            Dim M1D() As Double
            Dim M2D() As Double
            Dim V1D() As Double
            Dim V2D() As Double
            Dim V1DN() As Double
            Dim V2DN() As Double
            Dim M As Integer
            Dim TT As Integer
            Dim NS1 As Integer = 0
            ' Per-station work arrays are sized from MyWaler.x, and lVN and qVN take the stage's
            ' wi and wj values.
            Dim NS2 As Integer = MyWaler.x.GetUpperBound(0)
            ReDim lV(NS2)
            ReDim qV(NS2)
            ReDim lVN(NS2)
            ReDim qVN(NS2)
            ReDim M1D(NS2)
            ReDim M2D(NS2)
            ReDim V1D(NS2)
            ReDim V2D(NS2)
            ReDim V1DN(NS2)
            ReDim V2DN(NS2)
            For i = 0 To NS2
                lVN(i) = MyWaler.RES(MyN).wi(i)
                qVN(i) = MyWaler.RES(MyN).wj(i)
            Next

            ' M keeps the final support index and later sizes the reaction array.
            M = K
            NS1 = 1
            Dim ML As New List(Of Double)
            Dim MLU As New List(Of Double)
            Dim bnewboundary As New List(Of Boolean)
            Dim ML_reducedboundary As New List(Of Boolean) ' yield point at connection
            Dim MLU_reducedboundary As New List(Of Boolean)  ' yield point at connection
            Dim bpinjointelements As New List(Of Boolean)
            ' The beam start is a node at x = 0, fixed only when the first support lies there.
            ' Supports are then taken from the reduced lP list.
            ML.Add(0) : ML_reducedboundary.Add(lP(0) = 0) : bnewboundary.Add(False) ' yield point at connection
            ' A first support away from x = 0 becomes a fixed node, flagged as a joint when it
            ' coincides with an MC_L point.
            If lP(0) > 0 Then ML.Add(lP(0)) : ML_reducedboundary.Add(True) : bnewboundary.Add(MC_L.Contains(lP(0)))
            ' Between each pair of neighbouring supports, every MC_L point strictly inside the gap
            ' becomes a free node flagged as a joint, and a point equal to the support flags the
            ' support node instead. Points before lP(0) or beyond the last support are not added.
            ' With lP = {0, 10} and MC_L = {4}, this gives ML = {0, 4, 10}, fixed = {True, False,
            ' True} and joint = {False, True, False}.
            For i = 1 To lP.Length - 1
                FlagWale = False
                For TT = 1 To MC_L.Count
                    If MC_L(TT - 1) < lP(i) And MC_L(TT - 1) > lP(i - 1) Then
                        'add boundary to list because soil plastic node inside the element
                        ML.Add(MC_L(TT - 1)) : ML_reducedboundary.Add(False) : bnewboundary.Add(True) ' yield point at connection
                    ElseIf MC_L(TT - 1) = lP(i) Then
                        FlagWale = True
                    End If
                Next
                If FlagWale Then
                    ML.Add(lP(i)) : ML_reducedboundary.Add(True) : bnewboundary.Add(True)  ' yield point at connection
                Else
                    ML.Add(lP(i)) : ML_reducedboundary.Add(True) : bnewboundary.Add(False) ' yield point at connection
                End If
            Next

            ' calculate middle element boundaries
            For i = 1 To ML.Count - 1
                ' A midpoint splits each ML span into two elements; the midpoint is never fixed or
                ' jointed. The example above becomes MLU = {0, 2, 4, 7, 10}, with only the node at
                ' 4 jointed.
                MLU.Add(ML(i - 1))
                MLU_reducedboundary.Add(ML_reducedboundary(i - 1))
                bpinjointelements.Add(bnewboundary(i - 1))
                MLU.Add((ML(i - 1) + ML(i)) / 2)
                MLU_reducedboundary.Add(False)
                bpinjointelements.Add(False)
            Next
            MLU.Add(ML(ML.Count - 1))
            MLU_reducedboundary.Add(ML_reducedboundary(ML.Count - 1))
            bpinjointelements.Add(bnewboundary(ML.Count - 1))

            ' create element boundaries and update new model

            Dim WaleBeam As New FEManalysis
            ' yield point at connection
            If MC_L_duplicate.Count > 0 Then
                ' The model is marked plastic whenever nonlinear joint points were found.
                WaleBeam.isplastic = True
            End If
            ' Nodes are numbered from 1 in MLU order along y = 0. Fixed nodes get the first two
            ' FixNode flags set and the third left False.
            For i = 1 To MLU.Count
                WaleBeam.AddNewNode(MLU(i - 1), 0, i)
                If MLU_reducedboundary(i - 1) Then WaleBeam.FixNode(i, True, True, False)
            Next

            Dim pflag As Boolean
            ' Element i runs from node i to node i + 1, so a joint flag on node i lands on the
            ' element to its right. The last argument is set for a jointed element whose start
            ' matches a nonlinear point to seven decimals.
            For i = 1 To MLU.Count - 1
                If bpinjointelements(i - 1) Then
                    pflag = True
                    ' yield point at connection
                    For jj = 0 To MC_L_duplicate.Count - 1
                        If Math.Round(MLU(i - 1), 7) = Math.Round(MC_L_duplicate(jj), 7) Then
                            pflag = False
                        End If
                    Next
                    ' yield point at connection
                    If pflag Then
                        WaleBeam.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), True, False, False)
                    Else
                        WaleBeam.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), True, False, True)
                    End If
                Else
                    WaleBeam.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
                End If
            Next

            ' assign loads
            For i = 0 To Me.MyWaler.l.GetUpperBound(0) - 1
                For TT = 1 To MLU.Count - 1
                    ' A station segment lying wholly inside an element is loaded linearly, from wj
                    ' at its start to wi at its end. The load uses element-local coordinates and
                    ' reversed sign.
                    If MyWaler.l(i) >= MLU(TT - 1) And MyWaler.l(i + 1) <= MLU(TT) Then
                        WaleBeam.elementlist(TT - 1).inputDistributedLoad((MyWaler.l(i) - MLU(TT - 1)), (MyWaler.l(i + 1) - MLU(TT - 1)), -MyWaler.RES(MyN).wj(i), -MyWaler.RES(MyN).wi(i + 1))
                        Exit For
                    ElseIf MyWaler.l(i) >= MLU(TT - 1) And MyWaler.l(i) * 1.0001 < MLU(TT) And MyWaler.l(i + 1) > MLU(TT) Then
                        ' A segment that runs past the element end is split there, with the load
                        ' at the cut interpolated linearly: for wj = 2 and wi = 6 over 0 to 4,
                        ' with the cut at 1, ndl = 2 + 4 * 1 / 4 = 3. The tail starts 0.0001 into
                        ' the next element, and the 1.0001 factor stops a segment that begins
                        ' right at the element end from being split.
                        Dim ndl As Object
                        ndl = MyWaler.RES(MyN).wj(i) + (MyWaler.RES(MyN).wi(i + 1) - MyWaler.RES(MyN).wj(i)) * (MLU(TT) - MyWaler.l(i)) / (MyWaler.l(i + 1) - MyWaler.l(i))
                        WaleBeam.elementlist(TT - 1).inputDistributedLoad((MyWaler.l(i) - MLU(TT - 1)), (MLU(TT) - MLU(TT - 1)), -MyWaler.RES(MyN).wj(i), -ndl)
                        WaleBeam.elementlist(TT).inputDistributedLoad(0.0001, (MyWaler.l(i + 1) - MLU(TT)), -ndl, -MyWaler.RES(MyN).wi(i + 1))
                        Exit For
                    End If
                Next
            Next
            ' Each nonzero point load QL goes to the first element whose closed range holds its
            ' station, so a load on a node goes to the element on its left.
            For i = 0 To Me.MyWaler.l.GetUpperBound(0)
                For TT = 1 To MLU.Count - 1
                    If MyWaler.l(i) >= MLU(TT - 1) And MyWaler.l(i) <= MLU(TT) Then
                        If MyWaler.RES(MyN).QL(i) <> 0 Then WaleBeam.elementlist(TT - 1).inputPointLoad((MyWaler.l(i) - MLU(TT - 1)), -MyWaler.RES(MyN).QL(i))
                        Exit For
                    End If
                Next
            Next

            ' When solve reports failure, nothing is written back and no reactions are passed on.
            Dim FlagSolve As Boolean = WaleBeam.solve()
            If FlagSolve Then
                Dim ConvDX As Single = P3.GeneralInfo.ConvDX
                For i = 0 To V1D.GetUpperBound(0)
                    For TT = 1 To MLU.Count - 1
                        Dim nodalforcesleft(,) As Single
                        Dim nodalforcesright(,) As Single
                        ' A station strictly inside an element takes its I-side shear from GetNQMi
                        ' and its J-side shear from GetNQM, reading row 2 as shear and row 3 as
                        ' moment. Both moments come from the GetNQMi result, and deflection is
                        ' divided by ConvDX.
                        If MyWaler.l(i) > MLU(TT - 1) And MyWaler.l(i) < MLU(TT) Then
                            nodalforcesleft = WaleBeam.elementlist(TT - 1).GetNQMi((MyWaler.l(i) - MLU(TT - 1)))
                            MyWaler.RES(MyN).VI(i) = nodalforcesleft(2, 1)

                            nodalforcesright = WaleBeam.elementlist(TT - 1).GetNQM((MyWaler.l(i) - MLU(TT - 1)))
                            MyWaler.RES(MyN).VJ(i) = nodalforcesright(2, 1)

                            MyWaler.RES(MyN).MI(i) = nodalforcesleft(3, 1)
                            MyWaler.RES(MyN).MJ(i) = nodalforcesleft(3, 1)
                            MyWaler.RES(MyN).DYI(i) = WaleBeam.elementlist(TT - 1).GetU((MyWaler.l(i) - MLU(TT - 1))) / ConvDX
                            MyWaler.RES(MyN).DYJ(i) = MyWaler.RES(MyN).DYI(i)
                        Else
                            ' A station on an element's start node takes its J-side values just
                            ' past the node, at 0.0001.
                            If MyWaler.l(i) = MLU(TT - 1) Then
                                Dim nodalforcesS(,) As Single = WaleBeam.elementlist(TT - 1).GetNQM(0.0001)
                                MyWaler.RES(MyN).VJ(i) = nodalforcesS(2, 1)
                                MyWaler.RES(MyN).MJ(i) = nodalforcesS(3, 1)
                                MyWaler.RES(MyN).DYJ(i) = WaleBeam.elementlist(TT - 1).GetU(0.0001) / ConvDX
                            End If
                            If MyWaler.l(i) = MLU(TT) Then
                                Dim nodalforcesi(,) As Single
                                nodalforcesi = WaleBeam.elementlist(TT - 1).GetNQM(0.999 * (MyWaler.l(i) - MLU(TT - 1)))
                                MyWaler.RES(MyN).VI(i) = nodalforcesi(2, 1)
                                MyWaler.RES(MyN).MI(i) = nodalforcesi(3, 1)
                                MyWaler.RES(MyN).DYI(i) = WaleBeam.elementlist(TT - 1).GetU((MyWaler.l(i) - MLU(TT - 1))) / ConvDX
                            End If
                        End If
                    Next
                Next

                'Find reaction forces from total reaction imbalance assuming flat wales
                Dim Rf() As Double
                ' Support i reads its reaction from row 2 * i + 2 of the array returned by
                ' ReturnReactions, with one entry per unique support station.
                ReDim Rf(M)
                Dim ReactF2(,) As Single
                ReactF2 = WaleBeam.ReturnReactions()
                For i = 0 To M
                    Rf(i) = ReactF2(2 * i + 2, 1)
                Next

                'adjust forces in case of Horizontal wales, with outer and inner elevations  perpendicular to the walls
                AdjustReactionsToHorizontal(Rf, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)

                'Pass reactions to supports
                PassLoadToSupports(MyN, C, II, A, iSection, pC, pII, pA, P3.Struts3D, Rf, P3.Anchors3D, P3, False)
            Else
                ' On this path MyWaler.RES keeps whatever shear, moment and deflection values it
                ' already held, and the supports receive no load.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical)
            End If
        End Sub

    End Class


End Module
