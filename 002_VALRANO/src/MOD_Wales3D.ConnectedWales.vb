' Finds and walks the chains of wale segments that meet end to end, and passes axial end forces
' between neighbouring wales for a construction stage. FindMatchingWaleIndex links wales by
' plan-coincident end nodes at a similar elevation. The ListOf… functions follow the
' StartWalerIndex/EndWalerIndex links from wale to wale. PassWalerAxialLoadToAdjacentWaler,
' ReAnalyzeEntrantWale and RedistributeAxialLoadFromMatchingStrutAtEdge then move end forces onto
' a receiving wale's stage results in MyWaler.RES. Nearly every routine clamps the stage index to
' the last entry of the wale's IsActive array, so later stages reuse the final stored stage.
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_Math

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        Public Function FindMatchingWaleIndex(ByRef W As List(Of WaleSegment),
                                              ByVal AtStartNode As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                              ByRef MatchesWalerAtEndB As Boolean, Optional MyN1 As Integer = -1) As Integer
            'Returns -1 if no match is found
            'Set AtStartNode = True to find matching waler AT start, AtStartNode = False to find matching waler at END
            'MatchesWalerAtEndB is returned as TRUE if the returned waler does/should connect to the END (Jnode) of the current waler, if it matches to its start
            FindMatchingWaleIndex = -1
            ' The first candidate in list order whose end meets the chosen end is returned, so the
            ' order of W decides ties. When -1 is returned, MatchesWalerAtEndB is left untouched.
            Dim FoundIndex As Integer = -1
            Dim THIS_WaleEnds As New List(Of NODE)
            ' Evaluates to 0.25 and is the tolerance handed to VAL_IsWithinTolerance for comparing
            ' elevations.
            Dim WZRelTol As Double = 1.0F / 4.0F
            Dim WUlist As List(Of NODE)

            ' Index 0 of the returned list is used as the start node and index 1 as the end node,
            ' here and for each candidate.
            THIS_WaleEnds = GetStartEndNodes(NN, NV, WP)

            Dim WalerNodeA As NODE = THIS_WaleEnds(0)
            If AtStartNode = False Then
                WalerNodeA = THIS_WaleEnds(1)
            End If

            ' A negative stage skips every activity check, so inactive wales can match. A stage of
            ' zero or more requires both this wale and the candidate to be active.
            If MyN1 < 0 Then
                For i = 0 To W.Count - 1
                    ' Comparing Tag excludes this wale itself and any other wale carrying the same
                    ' Tag.
                    If Tag <> W(i).Tag Then        ' is a different waler
                        If VAL_IsWithinTolerance(W(i).Z, Z, WZRelTol) = True Then      'same Z elevation
                            WUlist = New List(Of NODE)
                            WUlist = W(i).GetStartEndNodes(NN, NV, WP)

                            ' The candidate's start is tested before its end, so if both candidate
                            ' ends coincide with the node, the result reports a start match
                            ' (MatchesWalerAtEndB = False).
                            If MOD_Math.NodesMatchPlan(WalerNodeA, WUlist(0), True) = True Then
                                FoundIndex = i
                                MatchesWalerAtEndB = False
                                Return FoundIndex
                            ElseIf MOD_Math.NodesMatchPlan(WalerNodeA, WUlist(1), True) = True Then
                                FoundIndex = i
                                MatchesWalerAtEndB = True
                                Return FoundIndex
                            End If
                        End If
                    End If
                Next
            Else
                ' Clamps the stage to the last IsActive entry; for example, with four entries
                ' (upper bound 3) and MyN1 = 6, stage 3 is checked.
                Dim MyN2 As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
                If IsActive(MyN2) = False Then
                    Return -1
                End If

                Dim MyN3 As Integer

                For i = 0 To W.Count - 1
                    If Tag <> W(i).Tag Then        ' is a different waler
                        MyN3 = Math.Min(MyN1, W(i).IsActive.GetUpperBound(0))

                        If W(i).IsActive(MyN3) = False Then Continue For
                        If VAL_IsWithinTolerance(W(i).Z, Z, WZRelTol) = True Then      'same Z elevation
                            WUlist = New List(Of NODE)
                            WUlist = W(i).GetStartEndNodes(NN, NV, WP)

                            If MOD_Math.NodesMatchPlan(WalerNodeA, WUlist(0), True) = True Then
                                FoundIndex = i
                                MatchesWalerAtEndB = False
                                Return FoundIndex
                            ElseIf MOD_Math.NodesMatchPlan(WalerNodeA, WUlist(1), True) = True Then
                                FoundIndex = i
                                MatchesWalerAtEndB = True
                                Return FoundIndex
                            End If
                        End If
                    End If
                Next
            End If

        End Function 'FindMatchingWaleIndex
        ''' <summary>
        ''' Shared walk along the stored neighbour links; iSEG need not be the calling wale. Each
        ''' step follows StartWalerIndex or EndWalerIndex of the current wale, and
        ''' ConnectedWaleNextEndLookAtStart picks which end of the next wale to continue from.
        ''' </summary>
        Public Shared Function ListOfConnectedWalesFrom(ByRef iSEG As Integer, ByRef LookFromStart As Boolean,
                                                 ByRef W As List(Of WaleSegment),
                                                 ByRef MyN1 As Integer) As List(Of Integer)

            'Returns the list of walers connected to waler from the requested end
            Dim T1 As New List(Of Integer)
            ' With zero or one wale no chain can exist, so an empty list is returned.
            If W.Count <= 1 Then Return T1
            Dim LookedArrayInd As Integer = iSEG
            Dim iFirstSeg As Integer = iSEG
            Dim NextIndex As Integer
            Dim JustLookAtStart As Boolean = LookFromStart

            ' The walk ends at a missing link (-1), at an inactive wale, on returning to the first
            ' wale (a closed ring), or at a self-link. The first wale is never added.
            Do
                NextIndex = W(LookedArrayInd).GetNextConnectedWalerAt(JustLookAtStart)
                If NextIndex < 0 Then Exit Do
                Dim MyN2 As Integer = Math.Min(MyN1, W(NextIndex).IsActive.GetUpperBound(0))

                If W(NextIndex).IsActive(MyN2) = False Then Exit Do

                If NextIndex >= 0 Then
                    If NextIndex <> iFirstSeg And NextIndex <> LookedArrayInd Then
                        T1.Add(NextIndex)
                        ' The end flag is taken from the pair (current, next) before the current
                        ' index advances, so this order must be kept.
                        JustLookAtStart = W(LookedArrayInd).ConnectedWaleNextEndLookAtStart(W(NextIndex))
                        LookedArrayInd = NextIndex
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            Loop

            Return T1
        End Function
        ''' <summary>
        ''' Same walk as the shared overload, but it stops at the first joint that bends too far.
        ''' Unlike that overload, it returns Nothing rather than an empty list when W has one wale
        ''' or fewer.
        ''' </summary>
        Public Function ListOfConnectedWalesFrom(ByRef iSEG As Integer, ByRef LookFromStart As Boolean,
                                                ByRef W As List(Of WaleSegment),
                                                ByRef MyN1 As Integer, ByRef AngLimitRAD As Double,
                                                ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter)) As List(Of Integer)
            'Returns the list of walers connected to waler from the requested end and in smooth angle with the previous one
            Dim T1 As New List(Of Integer)
            If W.Count <= 1 Then Return Nothing
            Dim LookedArrayInd As Integer = iSEG
            Dim iFirstSeg As Integer = iSEG
            Dim NextIndex As Integer
            Dim JustLookAtStart As Boolean = LookFromStart
            Dim AngRad As Double
            Dim ConnectsToJNodeB As Boolean
            Do
                NextIndex = W(LookedArrayInd).GetNextConnectedWalerAt(JustLookAtStart)
                If NextIndex < 0 Then Exit Do

                Dim MyN2 As Integer = Math.Min(MyN1, W(NextIndex).IsActive.GetUpperBound(0))
                If W(NextIndex).IsActive(MyN2) = False Then Exit Do

                If NextIndex >= 0 Then
                    If NextIndex <> iFirstSeg And NextIndex <> LookedArrayInd Then
                        ConnectsToJNodeB = W(LookedArrayInd).ConnectedWaleNextEndLookAtStart(W(NextIndex))
                        ' The angle is measured at the joint between the current wale and the next
                        ' one, with the end flags fixed to True, False.
                        AngRad = W(LookedArrayInd).GetAngleBetweenMatchingWales(W(NextIndex), NN, NV, WP, True, False)    'Angle in Entrant Waler (1) edge
                        ' Comparing sines accepts joints that are nearly straight in either sense.
                        ' With a 10° limit (sin ≈ 0.174), a 5° joint (0.087) and a 175° joint
                        ' (0.087) both pass, while 30° (0.5) stops the walk.
                        If Math.Abs(Math.Sin(AngRad)) <= Math.Abs(Math.Sin(AngLimitRAD)) Then
                            JustLookAtStart = ConnectsToJNodeB
                            T1.Add(NextIndex)
                            LookedArrayInd = NextIndex
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            Loop

            Return T1
        End Function 'Function ListOfConnectedWalesFrom
        ''' <summary>
        ''' Walks from both ends of iSEG. If the chain is a closed ring, both walks reach the same
        ''' wales, which is why duplicates are removed afterwards.
        ''' </summary>
        Public Function ListOfConnectedWales(ByRef iSEG As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer,
                                             Optional AddIseg As Boolean = False) As List(Of Integer)
            'Returns the list of walers connected to wale (iSeg) - FROM BOTH SIDES (AT START AND END) - iSEG IS NOT INCLUDED IF AddIseg = FALSE
            Dim T1 As New List(Of Integer)
            ' Putting iSEG first keeps it at the head of the list, provided ListRemoveDuplicates
            ' keeps first occurrences.
            If AddIseg = True Then T1.Add(iSEG)

            T1.AddRange(ListOfConnectedWalesFrom(iSEG, True, W, MyN1))
            T1.AddRange(ListOfConnectedWalesFrom(iSEG, False, W, MyN1))
            Mod_Math.ListRemoveDuplicates(T1)
            Return T1
        End Function 'Function ListOfConnectedWales

        ''' <summary>
        ''' Returns the stored neighbour index at the requested end; -1 means nothing is linked
        ''' there, which the walkers above rely on.
        ''' </summary>
        Public Function GetNextConnectedWalerAt(ByRef LookAtStart As Boolean) As Integer
            If LookAtStart = True Then
                Return Me.StartWalerIndex
            Else
                Return Me.EndWalerIndex
            End If

        End Function
        ''' <summary>
        ''' Returns Nothing, not an empty list, for a null or empty W. Otherwise it lists the
        ''' indices of wales active at the clamped stage, in ascending order.
        ''' </summary>
        Public Shared Function ListOfActiveWales(ByRef W As List(Of WaleSegment), ByRef myN1 As Integer) As List(Of Integer)
            'gets the list of walers that are active at stage myN1 in list W
            If W Is Nothing Then Return Nothing
            If W.Count = 0 Then Return Nothing
            Dim T1 As List(Of Integer) = New List(Of Integer)
            Dim MyN2 As Integer
            For i = 0 To W.Count - 1
                MyN2 = Math.Min(myN1, W(i).IsActive.GetUpperBound(0))
                If W(i).IsActive(MyN2) = True Then
                    T1.Add(i)
                End If
            Next
            Return T1
        End Function 'ListOfActiveWales
        ''' <summary>
        ''' Adds to W2 the part of this wale's end axial force that W2's own end force does not
        ''' already carry. The amount is spread uniformly over every PI and PJ entry of W2's stage
        ''' results.
        ''' </summary>
        Public Sub PassWalerAxialLoadToAdjacentWaler(ByRef W2 As WaleSegment, ByRef MyN1 As Integer, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), Optional ByVal AdaptShearFrictionDirection As Boolean = False)
            'Satisfying Global Equilibrium
            Dim AngRad As Double
            ' Both end flags start as False and are handed to GetAngleBetweenMatchingWales. Their
            ' values after that call choose which end force of each wale is read.
            Dim AtStartJNODE As Boolean
            Dim BatStartJNODE As Boolean

            'If we connect the end of one waler to the end of the next will the load on the w1 be passed to the start of the other Waler (w2)?
            AngRad = GetAngleBetweenMatchingWales(W2, NN, NV, WP, BatStartJNODE, AtStartJNODE)

            'Inform the other waler on the axial load it needs to consider
            Dim AxialLoad1 As Double = Me.ReturnAxialEdgeForce(MyN1, AtStartJNODE)
            Dim AxialLoad2 As Double = W2.ReturnAxialEdgeForce(MyN1, BatStartJNODE)
            ' Projects this wale's end force onto W2 and subtracts what W2 already carries. For
            ' example, P1 = 100 at 30° gives 86.6; with P2 = 50, T2 = 36.6. If P2 is 86.6 or more,
            ' the floor below makes it zero.
            Dim T2 As Double = Math.Abs(AxialLoad1 * Math.Cos(AngRad)) - AxialLoad2
            T2 = Math.Max(T2, 0)

            'NOT EVERY WALE IS ACTIVE AT THIS STAGE
            Dim MyN2 As Integer = Math.Min(MyN1, W2.IsActive.GetUpperBound(0))

            'Check respect of positive PI
            Dim LastIndex As Integer = W2.MyWaler.RES(MyN2).PI.GetUpperBound(0)
            ' The orientation and the end forces are read before T2 is added, so the comparisons
            ' below use pre-transfer values.
            Dim OrientLikeFirstElem As Boolean = W2.AxialLoadingIsTowardsStart(MyN2)
            Dim W2_PI As Double = W2.MyWaler.RES(MyN2).PI(0)
            Dim W2_PJ As Double = W2.MyWaler.RES(MyN2).PJ(W2.MyWaler.RES(MyN2).PJ.GetUpperBound(0))
            ' In friction modes 2 and above, an exactly zero force at either end inverts the
            ' reported orientation.
            If W2.FrictionReductionMode >= 2 Then
                If W2_PI = 0.0R Or W2_PJ = 0.0R Then
                    OrientLikeFirstElem = Not (OrientLikeFirstElem)
                End If
            End If

            With W2.MyWaler.RES(MyN2)
                For i = 0 To LastIndex
                    .PI(i) += T2
                    .PJ(i) += T2
                Next
            End With
            ' Only mode exactly 2 reverses shear. Shear stays in its current direction when the
            ' new sign equals the (possibly inverted) orientation.
            If AdaptShearFrictionDirection = True Then
                If W2.FrictionReductionMode = 2 Then
                    'REVERSES DIRECTION OF RELATIVE TO WALER'S AXIAL LOAD
                    Dim WShear_NewDirectionEqSign As Boolean = True
                    ' Connected at its start, W2 gets the opposite sign when its raised start
                    ' force exceeds its end force. Connected at its end, it gets the opposite sign
                    ' when its raised end force is still below its start force.
                    If BatStartJNODE = True Then
                        If W2_PI + T2 > W2_PJ Then WShear_NewDirectionEqSign = False
                    Else
                        If W2_PJ + T2 < W2_PI Then WShear_NewDirectionEqSign = False
                    End If

                    If WShear_NewDirectionEqSign <> OrientLikeFirstElem Then
                        W2.ReverseShearAlongWaler(MyN1, WShear_NewDirectionEqSign)
                    End If
                End If
            End If
        End Sub



        ''' <summary>
        ''' Re-solves this wale with the end forces of the incoming wales applied as end loads, then
        ''' adds that solution to its stored results for stage MyN1. The lists iWL, MatchedWaleNode2
        ''' and IsAtStartNodeB are parallel and read by the same index i.
        ''' </summary>
        Public Sub ReAnalyzeEntrantWale(ByRef MyN1 As Integer,
                                        ByRef MyIndex As Integer,
                                        ByRef W2 As List(Of WaleSegment),
                                        ByRef iWL As List(Of Integer),
                                        ByRef MatchedWaleNode2 As List(Of Integer),
                                        ByRef IsAtStartNodeB As List(Of Boolean),
                                        ByRef P3 As Project3D_Deep)

            ' Entrant Waler (1)


            Dim R1 As WalerBeamStageResults = Nothing
            ' Starts from zeroed stage results sized to this wale's node count, so only the loads
            ' added below drive the solve.
            ResetWalerBeamStageResults(R1, Me.nNodes)

            For i = 0 To iWL.Count - 1
                Dim MyN2 As Integer = Math.Min(MyN1, W2(iWL(i)).IsActive.GetUpperBound(0))
                ' By default the incoming wale's first PJ is used; a MatchedWaleNode2 value of 1
                ' selects its last PI instead.
                Dim deltaP As Double = W2(iWL(i)).MyWaler.RES(MyN2).PJ(0)
                Dim LastIndex As Integer
                LastIndex = W2(iWL(i)).MyWaler.RES(MyN2).PI.GetUpperBound(0)
                If MatchedWaleNode2(i) = 1 Then
                    deltaP = W2(iWL(i)).MyWaler.RES(MyN2).PI(LastIndex)
                End If

                ' Index 0 is this wale's start and index nNodes its far end. Several incoming
                ' wales meeting at the same end add their loads together.
                If IsAtStartNodeB(i) = True Then
                    R1.QL(0) += deltaP
                Else
                    R1.QL(nNodes) += deltaP
                End If


            Next

            'ANALYZE
            Dim R As New MyXML_Result

            Dim SL As Integer = StartWalerIndex
            Dim SR As Integer = EndWalerIndex
            ' In place of the neighbour index, each end index becomes -3 when the start has a
            ' nonzero connection type or the end is loaded from the previous waler.
            If ConnectionTypeToStartWaler <> 0 Then SL = -3
            If EndConnectionIsLoadedFromPreviousWaler = True Then SR = -3
            FEM_SolutionFreeEnds(MyN1, False, R, MyIndex, SL, SR, R1, P3, True)

            ' Results are summed into RES(MyN1) using the unclamped stage, on top of whatever that
            ' stage already holds.
            AddWalerStageResultsToR1(MyWaler.RES(MyN1), R1)
        End Sub
        ''' <summary>
        ''' For each incoming wale, looks for a strut sitting at the matching edge of this wale.
        ''' When that strut's edge force, taken at right angles to the wale, exceeds the incoming
        ''' wale's end force, the surplus is added to the incoming wale's axial force.
        ''' </summary>
        Public Sub RedistributeAxialLoadFromMatchingStrutAtEdge(ByRef MyN1 As Integer,
                                                                ByRef MyIndex As Integer,
                                                                ByRef W2 As List(Of WaleSegment),
                                                                ByRef iWL As List(Of Integer),
                                                                ByRef MatchedWaleNode2 As List(Of Integer),
                                                                ByRef IsAtStartNodeB As List(Of Boolean),
                                                                ByRef P3 As Project3D_Deep)
            Dim MyN2 As Integer

            For i = 0 To iWL.Count - 1
                MyN2 = Math.Min(MyN1, W2(iWL(i)).IsActive.GetUpperBound(0))


                Dim BAxialLoadToTransfer As Double
                Dim LastILcoord As Integer
                LastILcoord = W2(iWL(i)).MyWaler.RES(MyN2).PI.GetUpperBound(0)


                Dim L2List As New List(Of Double)
                Dim iFirstMatch As Integer = -1
                Dim MaxS2 As Integer
                Dim WlkDirToEdge As Integer
                Dim StrutNodeB() As Integer, L2() As Double
                Dim SStart() As Integer, SEnd() As Integer
                Dim oSort() As Object
                Dim LenWC As Double = Me.MyWaler.l(MyWaler.l.GetUpperBound(0))


                ' Fills the strut positions along this wale (L2) and the parallel arrays SStart,
                ' SEnd and StrutNodeB. A Nothing L2 means no struts, and the wale is skipped.
                PositionStrutArrays(P3.Struts3D, MyN1, L2, SStart, SEnd, MyIndex, StrutNodeB,
                                                P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                If L2 Is Nothing Then GoTo NextW

                MaxS2 = L2.GetUpperBound(0)
                ReDim oSort(MaxS2)

                ' Exchange sort into ascending position that moves the three parallel arrays with
                ' L2, so index k keeps describing one strut. Equal positions are swapped as well.
                For s2 = 0 To L2.GetUpperBound(0) - 1
                    For S3 = s2 + 1 To L2.GetUpperBound(0)
                        If L2(S3) <= L2(s2) Then
                            SwapValues(L2(S3), L2(s2))
                            SwapValues(SStart(S3), SStart(s2))
                            SwapValues(SEnd(S3), SEnd(s2))
                            SwapValues(StrutNodeB(S3), StrutNodeB(s2))
                        End If

                    Next
                Next
                iFirstMatch = -1

                If MatchedWaleNode2(i) = 1 Then
                    ' Same end selection as in ReAnalyzeEntrantWale: last PI when MatchedWaleNode2
                    ' is 1, otherwise first PJ.
                    BAxialLoadToTransfer = W2(iWL(i)).MyWaler.RES(MyN2).PI(LastILcoord)
                Else
                    BAxialLoadToTransfer = W2(iWL(i)).MyWaler.RES(MyN2).PJ(0)
                End If
                If IsAtStartNodeB(i) = False Then
                    'Entrant Waler (1)
                    If L2(MaxS2) >= Me.MyWaler.l(MyWaler.l.GetUpperBound(0)) - 0.4 Then
                        iFirstMatch = StrutNodeB(MaxS2)
                        WlkDirToEdge = MaxS2
                    End If

                Else
                    If L2(0) <= 0.4 Then
                        iFirstMatch = StrutNodeB(0)
                        WlkDirToEdge = 0
                    End If
                End If

                If iFirstMatch < 0 Then GoTo NextW


                ' The strut's total force minus the force at the strut end that touches this wale
                ' (FxST when SEnd is 0, otherwise FxEND) is floored at zero.
                Dim EdgeStrutFX As Double = Math.Abs(P3.Struts3D(iFirstMatch).MySupport.Fx(MyN1))
                Dim NewAxAx As Double
                If SEnd(WlkDirToEdge) = 0 Then
                    NewAxAx = Math.Max(EdgeStrutFX - Math.Abs(P3.Struts3D(iFirstMatch).MySupport.FxST(MyN1)), 0.0R)
                Else
                    NewAxAx = Math.Max(EdgeStrutFX - Math.Abs(P3.Struts3D(iFirstMatch).MySupport.FxEND(MyN1)), 0.0R)
                End If

                ' The wale's horizontal angle is taken at the end opposite the connection flag and
                ' compared with the strut's horizontal angle.
                Dim MyHor2RAD As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Not (IsAtStartNodeB(i)))
                Dim MyAngRAD As Double

                MyAngRAD = P3.Struts3D(iFirstMatch).MyAngle(P3.NODES, W2, True, P3.WallPerimeters, P3) 'Horizontal Angle in Entrant Waler (1) edge
                MyAngRAD = MyHor2RAD - MyAngRAD
                ' Keeps only the component normal to the wale: a perpendicular strut passes its
                ' full force (sin = 1), and a strut parallel to the wale passes none.
                NewAxAx *= Math.Abs(Math.Sin(MyAngRAD))

                If NewAxAx > 0.0R Then
                    ' Only the surplus is passed on. For example, NewAxAx = 80 against an incoming
                    ' end force of 50 adds 30 at the receiving wale's J node; 40 against 50 adds
                    ' nothing.
                    If NewAxAx > BAxialLoadToTransfer Then
                        'Taken On Board by Receiving Waler

                        Dim RemanentAx As Double = NewAxAx - BAxialLoadToTransfer
                        W2(iWL(i)).AddForceToAxialFromJnode(MyN1, 0, RemanentAx)

                    End If
                End If

NextW:
            Next

        End Sub
        ''' <summary>
        ''' Adds R2 into R1 element by element over the index range of R2.MI. Each of R1's eleven
        ''' arrays must be at least that long.
        ''' </summary>
        Public Sub AddWalerStageResultsToR1(ByRef R1 As WalerBeamStageResults, ByRef R2 As WalerBeamStageResults)

            Dim myN As Integer = R2.MI.GetUpperBound(0)
            For j = 0 To R2.MI.GetUpperBound(0)
                With R1
                    .wi(j) += R2.wi(j)
                    .wj(j) += R2.wj(j)
                    .QL(j) += R2.QL(j)
                    .MI(j) += R2.MI(j)
                    .MJ(j) += R2.MJ(j)
                    .VI(j) += R2.VI(j)
                    .VJ(j) += R2.VJ(j)
                    .PI(j) += R2.PI(j)
                    .PJ(j) += R2.PJ(j)
                    .DYI(j) += R2.DYI(j)
                    .DYJ(j) += R2.DYJ(j)
                End With
            Next
        End Sub

        ''' <summary>
        ''' Larger of the start value (as an absolute value) and the last end value, for the clamped
        ''' stage.
        ''' </summary>
        Public Function ReturnMaxAxialEdgeForce(ByRef MyN1 As Integer) As Double
            Dim MyN2 As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Dim LastILcoord As Integer = MyWaler.RES(MyN2).PJ.GetUpperBound(0)
            ReturnMaxAxialEdgeForce = Math.Max(Math.Abs(MyWaler.RES(MyN2).PI(0)), MyWaler.RES(MyN2).PJ(LastILcoord))
        End Function 'ReturnMaxAxialEdgeForce
        ''' <summary>
        ''' Returns the signed axial force at the first start entry or the last end entry of the
        ''' clamped stage.
        ''' </summary>
        Public Function ReturnAxialEdgeForce(ByRef MyN1 As Integer, ByVal AtStart As Boolean) As Double
            Dim MyN2 As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            If AtStart = True Then
                Return (MyWaler.RES(MyN2).PI(0))
            Else
                Dim LastILcoord As Integer = MyWaler.RES(MyN2).PJ.GetUpperBound(0)
                Return MyWaler.RES(MyN2).PJ(LastILcoord)
            End If
        End Function 'ReturnAxialEdgeForce
        ''' <summary>
        ''' Uses the same comparison as ReturnMaxAxialEdgeForce. On a tie, for example 40 against
        ''' 40, it reports the end (False).
        ''' </summary>
        Public Function MaxAxialEdgeForceIsOnStart(ByRef MyN1 As Integer) As Boolean
            MaxAxialEdgeForceIsOnStart = False
            Dim MyN2 As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Dim LastILcoord As Integer = MyWaler.RES(MyN2).PJ.GetUpperBound(0)
            If Math.Abs(MyWaler.RES(MyN2).PI(0)) > MyWaler.RES(MyN2).PJ(LastILcoord) Then MaxAxialEdgeForceIsOnStart = True
        End Function
        ''' <summary>
        ''' Scales this wale's wi and wj distributions at stage MyN by per-node factors from
        ''' ArchingAnalysisWithSurfaces3D. It returns early when the wall indices are out of range,
        ''' there are no surfaces, arching is off, or either surface is missing.
        ''' </summary>
        Public Sub PerformArchingAnalysis(ByRef WP As List(Of WallPerimeter), ByRef MyN As Integer, ByRef SUR3D As List(Of Surface3D), ByRef NN() As NODE, ByRef NV() As NODE_VAR)
            'ArchMode
            If Me.WP_Index > WP.Count - 1 Then Exit Sub
            If Me.WS_Index > WP(Me.WP_Index).SEGS.Count - 1 Then Exit Sub
            If SUR3D.Count = 0 Then Exit Sub
            If WP(Me.WP_Index).SEGS(Me.WS_Index).ArchMode = ArchModes.No_Arching Then Exit Sub   'No arching analysis is performed

            Dim iPER As Integer = WP(Me.WP_Index).PER_Index
            Dim SurfShearIndex As Integer = -1
            Dim SurfPerimIndex As Integer = -1


            ' If several surfaces qualify, the last natural surface and the last perimeter-based
            ' excavation surface for this perimeter are the ones used.
            For j = 0 To SUR3D.Count - 1
                If SUR3D(j).Type = Surface3D.Type_Natural Then SurfShearIndex = j

                If SUR3D(j).UsePerimeter = True And SUR3D(j).Type = Surface3D.Type_Excavation Then
                    If SUR3D(j).iPER = iPER Then SurfPerimIndex = j
                End If
            Next

            If SurfShearIndex < 0 Then Exit Sub
            If SurfPerimIndex < 0 Then Exit Sub

            Dim W2D() As Double = ArchingAnalysisWithSurfaces3D(MyN, SUR3D(SurfShearIndex), SUR3D(SurfPerimIndex), WP(Me.WP_Index).SEGS(Me.WS_Index), NN, NV)
            If W2D IsNot Nothing Then

                ' Stage MyN is used without clamping, and W2D must have at least as many entries
                ' as wi.
                For j = 0 To MyWaler.RES(MyN).wi.GetUpperBound(0)
                    MyWaler.RES(MyN).wi(j) *= W2D(j)
                    MyWaler.RES(MyN).wj(j) *= W2D(j)
                Next

            End If
        End Sub

    End Class
End Module
