' Builds lists of candidate strut positions along walers and adds struts, including struts at
' re-entrant corners between walers, then generates wall items, bracing lines and ground anchors
' for wall perimeters. Candidate positions come from a length and a horizontal spacing. They are
' either laid out from an edge offset or filled in around existing positions, toward both edges
' and inside wide interior gaps. Re-entrant corners are found by testing every pair of the given
' walers plus the last-to-first pair. Each hit either places one strut per waler, positioned from
' the other waler's horizontal angle, or marks the meeting wale ends with -3. For walls, the
' model's wall sections and perimeters are refreshed before segment items are built, anchors are
' added afterwards and items are renamed last.
Imports DeepExLink

Partial Module MOD_3D_Project
    Partial Public Class Project3D_Utilities
#Region "Struts Generation Improved"
        Partial Public Class StrutSmartGeneration
            ''' <summary>
            ''' Lays out positions from 0 to Lmax at spacing Shor with equal edge offsets (or sInit
            ''' when positive), then drops any that fall near an interior ValP entry. Returns
            ''' Nothing when Lmax does not exceed Shor or a positive Smin. Example with Lmax 10,
            ''' Shor 3 and sInit 2: the offset is 2, n is 2 and the inner gap is 3, giving 2, 5 and
            ''' 8, and the far edge 8 is not repeated.
            ''' </summary>
            Public Shared Function GenInitialListOfPossibleStrutPos(ByRef ValP As List(Of Double), ByRef Lmax As Double, ByRef Shor As Double, ByRef sInit As Double, Optional Smin As Double = -1) As List(Of Double)
                Dim cand As New List(Of Double)
                If Smin > 0 Then
                    If Lmax <= Smin Then
                        Return Nothing
                    End If
                End If
                If Lmax <= Shor Then
                    Return Nothing
                End If
                ' n full spacings fit in Lmax, and the leftover is split equally so the layout is
                ' centred. For example, Lmax 5 and Shor 3 leave 2, which gives an offset of 1.
                Dim n As Integer = Int(Lmax / Shor)

                Dim MySel2 As Double = Math.Round((Lmax - n * Shor) / 2, 3)
                Dim sGap As Double = Shor
                If sInit > 0 Then
                    MySel2 = Math.Round(sInit, 3)
                End If

                ' Recounted because a user offset may have replaced the centred one. With sInit 4
                ' on Lmax 10 and Shor 3 this gives 0, so only 4 and the far edge 6 are produced.
                n = Int((Lmax - 2 * MySel2) / Shor)

                Dim x As Double = MySel2
                cand.Add(MySel2)
                If n > 0 Then
                    ' With a single spacing the only interior point is the midpoint: Lmax 5 and
                    ' Shor 3 give 1, 2.5 and then the far edge 4.
                    If n = 1 Then
                        cand.Add(Lmax / 2)
                        GoTo 1000
                    End If

                    ' sGap is what is left after n-2 full spacings, halved, so the two spans next
                    ' to the edge offsets share the remainder equally.
                    sGap = Math.Round((Lmax - 2 * MySel2 - (n - 2) * Shor) / 2, 3)
                    If sGap > 0 Then
                        x += sGap
                        cand.Add(x)

                        ' n is recounted for the span between the two inner gaps. In the example
                        ' this is (10 - 1 - 6) / 3 = 1 step, which gives 0.5, 3.5, 6.5 and 9.5
                        ' with 9.5 as the last position.
                        n = Int((Lmax - 2 * MySel2 - 2 * sGap) / Shor)
                        For i As Integer = 1 To n
                            x += Shor
                            cand.Add(x)
                        Next
                        x += sGap
                        cand.Add(x)
                    Else
                        n = Int((Lmax - 2 * MySel2) / Shor)

                        For i As Integer = 1 To n
                            x += Shor
                            cand.Add(x)
                        Next
                    End If

1000:
                End If

                '--------------------------------------------------
                x = Lmax - MySel2
                ' The far edge is not added again when the last position already lies on it (to
                ' the 3 decimals sGap is rounded to).
                If Math.Abs(x - cand(cand.Count - 1)) > 0.001 Then cand.Add(x)   ' add the last position

                '-------------------------------------------------------------
                If cand.Count > 0 Then
                    ' Only values between the first and last ValP entries are compared, so the
                    ' ends of ValP never remove a candidate. Candidates are walked from the back
                    ' so RemoveAt does not shift those not yet visited, and Exit For removes each
                    ' at most once.
                    If ValP.Count > 2 Then
                        ' check if this position matches an existing position;
                        ' if so then remove it from the list
                        For jpr As Integer = cand.Count - 1 To 0 Step -1
                            For i As Integer = ValP.Count - 2 To 1 Step -1
                                ' The tolerance handed to VAL_IsWithinTolerance is half the
                                ' spacing, for example 1.5 when Shor is 3.
                                If Mod_Math.VAL_IsWithinTolerance(cand(jpr), ValP(i), 0.5 * Shor) Then
                                    cand.RemoveAt(jpr)
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End If

                Return cand
            End Function

            ''' <summary>
            ''' Linear search returning the index in PosL of the first entry whose WaleIndex equals
            ''' WaleIndex. Returns -1 when PosL is Nothing, empty or has no match.
            ''' </summary>
            Public Shared Function GetMatchingIndexForWaler(ByRef WaleIndex As Integer, ByRef PosL As List(Of RelStrutPositionList)) As Integer
                If PosL Is Nothing Then Return -1
                If PosL.Count = 0 Then Return -1
                For i As Integer = 0 To PosL.Count - 1
                    If PosL(i).WaleIndex = WaleIndex Then
                        Return i
                    End If
                Next
                Return -1
            End Function
            ''' <summary>
            ''' Creates one Strut3DD from a relative position and appends it to S3. The first end
            ''' always uses the N1 node of waler WaleIndex1, and STRpos.x1 and x2 become the end
            ''' offsets.
            ''' </summary>
            Public Shared Sub AddStrutFromSTRpos(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef STRpos As RelPositionFromStart, ByRef WL As List(Of WaleSegment), ByRef IsActive As Boolean(), ByRef S3 As List(Of Strut3DD), ByRef SEC_INDX As Integer, ByRef nST As Integer, UseHydraulicStrutB As Boolean, Optional NewStrutName As String = "")
                Dim s3d1 As New Strut3DD(True, P3)
                s3d1.UseWaleN1 = True
                s3d1.N1 = WL.Item(STRpos.WaleIndex1).N1
                ' A negative WaleIndex2 leaves the second end without a waler node, so N2 and
                ' UseWaleN2 keep whatever the new Strut3DD set them to.
                If STRpos.WaleIndex2 >= 0 Then
                    s3d1.N2 = WL.Item(STRpos.WaleIndex2).N1
                    s3d1.UseWaleN2 = True
                End If
                s3d1.UserActive = True
                s3d1.OFFset1 = STRpos.x1
                s3d1.OFFset2 = STRpos.x2
                s3d1.WL1_Index = STRpos.WaleIndex1
                s3d1.WL2_Index = STRpos.WaleIndex2

                ' In Visual Basic, CInt of a Boolean gives -1 for True and 0 for False, so these
                ' are the only two section type values set here.
                s3d1.StrutSectionType = CInt(UseHydraulicStrutB)
                ' The activity array gets nST+1 entries. Indices past the end of IsActive reuse
                ' its last entry, so 3 input flags with nST 5 repeat the third flag for entries 3
                ' to 5.
                ReDim s3d1.IsActive(nST)
                For j As Integer = 0 To nST
                    s3d1.IsActive(j) = IsActive((Math.Min(j, UBound(IsActive))))
                Next

                If (NewStrutName <> "") Then
                    s3d1.Name = NewStrutName
                Else
                    ' Default names count from the list size, so with 4 struts already in S3 the
                    ' new one is named S5.
                    s3d1.Name = "S" & CStr(S3.Count + 1)
                End If
                S3.Add(s3d1)

            End Sub
            ''' <summary>
            ''' Takes the angle FindAngle_From3Points returns for R.ND2, N1 and the second node from
            ''' WL2.GetStartEndNodes, and rejects it when its cosine is larger in magnitude than
            ''' that of AngLimRAD. With a 60 degree limit (cosine 0.5), an angle of 45 degrees
            ''' (0.707) fails and 80 degrees (0.174) passes. Math.Cos treats both angles as radians.
            ''' </summary>
            Public Shared Function WaleToStrutAngleOnWaler2IsAdequate(ByRef R As RelPositionFromStart, ByRef N1 As NODE, ByRef WL2 As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef AngLimRAD As Double) As Boolean
                ' BASED ON GUESSTIMATION ORIGINALLY
                Dim cnodes1 As New List(Of NODE)
                cnodes1 = WL2.GetStartEndNodes(NN, NV, WP)
                Dim ANGC = Mod_Math.FindAngle_From3Points(R.ND2, N1, cnodes1(1))
                If Math.Abs(Math.Cos(ANGC)) > Math.Abs(Math.Cos(AngLimRAD)) Then
                    Return False
                End If
                Return True
            End Function
            ''' <summary>
            ''' Needs at least three walers. Every pair i&lt;j is tested for a re-entrant corner,
            ''' and each hit goes to HandleAddReentrantStruts, which receives positions in iWL1
            ''' rather than waler indices.
            ''' </summary>
            Public Shared Sub GenerateStrutsForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef posL As List(Of RelStrutPositionList), ByRef STRpos As List(Of RelPositionFromStart), ByRef P3 As MOD_3D_Project.Project3D_Deep)

                If iWL1 Is Nothing Then Exit Sub
                If iWL1.Count <= 2 Then Exit Sub

                Dim i As Integer = 0
                Dim j As Integer = 0

                Dim nm1a = iWL1.Count - 1
                For i = 0 To nm1a - 1
                    For j = i + 1 To nm1a
                        If WL(iWL1(i)).WallSegmentFormsReentrantCorner(WL(iWL1(j)), NN, NV, WP, P3, -1) = True Then
                            HandleAddReentrantStruts(iWL1, WL, WP, NN, NV, posL, STRpos, i, j)
                        End If
                    Next
                Next
                ' Add check between last and first
                If WL(iWL1(nm1a)).WallSegmentFormsReentrantCorner(WL(iWL1(0)), NN, NV, WP, P3, -1) = True Then
                    ' The closing pair is tested with the last waler as the receiver, the reverse
                    ' of the (0, last) test already made in the loops.
                    HandleAddReentrantStruts(iWL1, WL, WP, NN, NV, posL, STRpos, nm1a, 0)
                End If


            End Sub
            ''' <summary>
            ''' Places one strut on each of the two walers at iWL1 positions i1 and i2, each
            ''' positioned from the horizontal angle of the other waler.
            ''' </summary>
            Public Shared Sub HandleAddReentrantStruts(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef posL As List(Of RelStrutPositionList), ByRef STRpos As List(Of RelPositionFromStart), ByRef i1 As Integer, ByRef i2 As Integer)

                Dim cnodes1 As New List(Of NODE)
                Dim cnodes2 As New List(Of NODE)
                cnodes1 = WL(iWL1(i1)).GetStartEndNodes(NN, NV, WP)
                cnodes2 = WL(iWL1(i2)).GetStartEndNodes(NN, NV, WP)
                Dim useS1 As Boolean
                Dim useS2 As Boolean
                ' The flags record which ends meet in plan. useS1 is set when waler 1's second
                ' node matches waler 2's first, useS2 when waler 1's first matches waler 2's
                ' second, and both when the two second nodes coincide.
                If Mod_Math.NodesMatchPlan(cnodes1(1), cnodes2(0), False) Then
                    useS1 = True
                End If
                If Mod_Math.NodesMatchPlan(cnodes1(0), cnodes2(1), False) Then
                    useS2 = True
                End If
                If Mod_Math.NodesMatchPlan(cnodes2(1), cnodes1(1), False) Then
                    ' both pointing at the same node
                    useS1 = True
                    useS2 = True
                End If
                Dim AngL1 As New List(Of Double)
                Dim AngL2 As New List(Of Double)
                ' Find the angle of i1 and of i2
                AngL1.Add(WL(iWL1(i1)).GetHorizontalAngleRAD(NN, NV, WP, Not useS1))
                AngL2.Add(WL(iWL1(i2)).GetHorizontalAngleRAD(NN, NV, WP, Not useS2))

                Dim ldiff1 As Double = 0
                ' ldiff1 goes to both GenStrutFromAngles and AddStrutPosItem. It is waler 1's
                ' length when the corner uses its second node and 0 otherwise.
                If useS1 Then ldiff1 = WL(iWL1(i1)).ReturnLength(NN, NV, WP)


                Dim xL1 As New List(Of RelPositionFromStart)
                ' Only the first returned position is used. Nothing or an empty list adds no strut
                ' for this waler.
                xL1 = GenStrutFromAngles(ldiff1, WP, WL, iWL1(i1), iWL1, NN, NV, posL, STRpos, AngL2, Nothing, True)   ' Angle is the angle from i2 we find position of struts


                If xL1 IsNot Nothing Then
                    If xL1.Count > 0 Then
                        AddStrutPosItem(xL1(0), STRpos, posL, i1, ldiff1, True, True, -1)

                        ' STRpos.Count - 1 is the index of STRpos's last entry after
                        ' AddStrutPosItem. It is stored on the last entry of posL(i1).R when the
                        ' corner is at the second node and on the first entry otherwise. posL is
                        ' indexed by i1, the position in iWL1.
                        If useS1 Then
                            Dim ix = posL(i1).R.Count - 1
                            posL(i1).R(ix).StrutIndexPos = STRpos.Count - 1
                        Else
                            posL(i1).R(0).StrutIndexPos = STRpos.Count - 1
                        End If
                    End If
                End If


                Dim ldiff2 As Double = 0
                If useS2 Then ldiff2 = WL(iWL1(i2)).ReturnLength(NN, NV, WP)

                Dim xL2 As New List(Of RelPositionFromStart)
                ' The second waler mirrors the first, using waler 1's angle, ldiff2 and posL(i2).
                xL2 = GenStrutFromAngles(ldiff2, WP, WL, iWL1(i2), iWL1, NN, NV, posL, STRpos, AngL1, Nothing, True)

                If xL2 IsNot Nothing Then
                    If xL2.Count > 0 Then
                        AddStrutPosItem(xL2(0), STRpos, posL, i2, ldiff2, True, True, -1)

                        If useS2 Then
                            Dim ix = posL(i2).R.Count - 1
                            posL(i2).R(ix).StrutIndexPos = STRpos.Count - 1
                        Else
                            posL(i2).R(0).StrutIndexPos = STRpos.Count - 1
                        End If
                    End If
                End If


            End Sub
            ''' <summary>
            ''' Starts from the existing positions ValP, which needs at least two values since
            ''' ValP(N1-1) is read. It adds candidates toward the far edge, inside wide interior
            ''' gaps and toward the near edge, and returns the merged list sorted. Returns Nothing
            ''' for the same short lengths as GenInitialListOfPossibleStrutPos.
            ''' </summary>
            Public Shared Function GenInitialListOfPossibleStrutPosNew(ByRef ValP As List(Of Double), ByRef Lmax As Double, ByRef Shor As Double, ByRef sInit As Double, ByRef POS As RelStrutPositionList, Optional Smin As Double = -1) As List(Of Double)
                Dim cand As New List(Of Double)
                If Smin > 0 Then
                    If Lmax <= Smin Then
                        Return Nothing
                    End If
                End If
                If Lmax <= Shor Then
                    Return Nothing
                End If

                ' Interior gaps wider than 1.25 spacings get extra points. The edge clearance
                ' defaults to Int(0.4 * Shor), truncated, so both Shor 3 and Shor 4 give 1.
                Dim Smax = 1.25 * Shor
                Dim Smin2 = Smin
                If Smin < 0 Then
                    Smin2 = Int(2 / 5 * Shor)
                End If

                cand.AddRange(ValP)
                Dim i As Integer
                Dim N1 As Integer = ValP.Count - 1


                ' Add Right Edge 
                Dim cRight As New List(Of Double)
                If POS.EndPosHasStrut = False Then
                    ' The far-edge fill starts from the second-to-last ValP value and is inserted
                    ' before the last one. When the end already has a strut, cRight stays an empty
                    ' list and nothing is added.
                    cRight = AddCandidateToRightEdge(Lmax, ValP(N1 - 1), Shor, Smin2)
                End If
                If cRight IsNot Nothing Then
                    cand.InsertRange(N1, cRight)
                End If
                cand.Sort()

                ' Needs at least four values. Gaps from (ValP(N1-2), ValP(N1-1)) down to (ValP(1),
                ' ValP(2)) are filled, working backwards so that inserting at i+1 leaves lower
                ' indices in place. The last gap is covered by the right-edge fill and the first
                ' by the left-edge fill.
                If N1 >= 3 Then
                    For i = N1 - 2 To 1 Step -1
                        Dim cCenter As New List(Of Double)
                        cCenter = AddCandidateToCenterPoints(ValP(i + 1), ValP(i), Shor, Smax)
                        If cCenter IsNot Nothing Then
                            cand.InsertRange(i + 1, cCenter)
                        End If

                    Next
                    cand.Sort()
                End If


                ' Add Left Edge 
                Dim cLeft As New List(Of Double)
                If POS.StartPosHasStrut = False Then
                    ' The near-edge fill starts from cand(1) of the already sorted list. Its
                    ' points come back in descending order and are reversed before insertion, and
                    ' the final Sort orders everything.
                    cLeft = AddCandidateToLeftEdge(Lmax, cand(1), Shor, Smin2)
                End If
                If cLeft IsNot Nothing Then
                    If cLeft.Count > 0 Then
                        cLeft.Reverse()
                        cand.InsertRange(1, cLeft)
                    End If

                End If
                cand.Sort()

                Return cand

            End Function
            ''' <summary>
            ''' Steps from startX1 toward Lmax in Shor increments, keeping points below LimR = Lmax
            ''' - SminEdge, and returns Nothing when startX1 is already at or past LimR. Example
            ''' with Lmax 10, start 2, Shor 3 and SminEdge 1: LimR is 9 and the result is 5 and 8.
            ''' </summary>
            Public Shared Function AddCandidateToRightEdge(ByRef Lmax As Double, ByRef startX1 As Double, ByRef Shor As Double, ByRef SminEdge As Double) As List(Of Double)
                Dim cand As New List(Of Double)
                '...................................................
                Dim x = startX1
                Dim Lef = Lmax
                Dim LimR As Double = Lmax - SminEdge
                If x >= LimR Then
                    Return Nothing
                End If
                ' When one step overshoots Lmax, LimR alone is returned if it lies more than
                ' SminEdge from the start. Otherwise the loop runs: start 8 gives 8 + 1 = 9, not
                ' below 9, and the loop's second branch then adds 9.
                If x + Shor > Lef Then
                    If x + SminEdge < LimR Then
                        cand.Add(LimR)
                        Return cand
                    End If
                End If

                Dim x1 As Double = x
                Dim x2 As Double = x1 + Shor
                ' After each pass x1 is set to the next x2, so the loop ends once the next step
                ' reaches Lmax.
                Do While x1 < Lef
                    If x2 < LimR Then
                        cand.Add(x2)
                    ElseIf x2 >= LimR And (x1 + SminEdge <= LimR) Then
                        cand.Add(LimR)
                        x1 = LimR
                    End If
                    x2 = x2 + Shor
                    x1 = x2
                Loop
                Return cand
            End Function
            ''' <summary>
            ''' Mirrors AddCandidateToRightEdge toward 0 with LimL = SminEdge, returning points in
            ''' descending order. With start 8, Shor 3 and SminEdge 1 the result is 5 and 2. With
            ''' start 2 and SminEdge 0.5, one step would pass 0, and since 2 - 0.5 exceeds 0.5 only
            ''' 0.5 is returned.
            ''' </summary>
            Public Shared Function AddCandidateToLeftEdge(ByRef Lmax As Double, ByRef startX As Double, ByRef Shor As Double, ByRef SminEdge As Double) As List(Of Double)
                Dim cand As New List(Of Double)
                '...................................................
                Dim Lef As Double = 0
                Dim LimL As Double = SminEdge
                If startX <= LimL Then
                    Return Nothing
                End If
                If startX - Shor < Lef Then
                    If startX - SminEdge > LimL Then
                        cand.Add(LimL)
                        Return cand
                    End If
                End If

                Dim x1 As Double = startX
                Dim x2 As Double = x1 - Shor
                Do While x1 > Lef
                    If x2 > LimL Then
                        cand.Add(x2)
                    ElseIf x2 <= LimL And (x1 - SminEdge >= LimL) Then
                        cand.Add(LimL)
                        x1 = LimL
                    End If
                    x2 += -Shor
                    x1 = x2
                Loop
                Return cand
            End Function
            ''' <summary>
            ''' Spreads points evenly between startX and LimR when their gap exceeds Smax. npt is
            ''' the gap divided by Shor and rounded by CInt, which rounds ties to even. Example:
            ''' start 2, LimR 9 and Shor 3 give a gap of 7 and npt 2, so the points are 4.3 and 6.7
            ''' after rounding to one decimal.
            ''' </summary>
            Public Shared Function AddCandidateToCenterPoints(ByRef LimR As Double, ByRef startX As Double, ByRef Shor As Double, ByRef Smax As Double) As List(Of Double)
                Dim cand As New List(Of Double)
                '...................................................
                Dim x = startX

                If (LimR - x) <= Smax Then
                    Return Nothing
                End If

                Dim L As Double = LimR - x
                Dim npt As Integer = CInt(L / Shor)

                Dim xp As Double

                For i As Integer = 1 To npt
                    xp = Math.Round((startX + L * i / (npt + 1)), 1)
                    cand.Add(xp)

                Next
                Return cand
            End Function
            ''' <summary>
            ''' Reports whether any pair among at least three walers forms a re-entrant corner,
            ''' testing pairs in the same order as GenerateStrutsForReEntrantCorners and stopping at
            ''' the first hit.
            ''' </summary>
            Public Shared Function ExamineWalersForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

                If iWL1 Is Nothing Then Return False
                If iWL1.Count <= 2 Then Return False

                Dim i As Integer = 0
                Dim j As Integer = 0

                Dim nm1a = iWL1.Count - 1
                For i = 0 To nm1a - 1
                    For j = i + 1 To nm1a
                        If WL(iWL1(i)).WallSegmentFormsReentrantCorner(WL(iWL1(j)), NN, NV, WP, P3, -1) = True Then
                            Return True
                        End If
                    Next
                Next
                ' Add check between last and first
                If WL(iWL1(nm1a)).WallSegmentFormsReentrantCorner(WL(iWL1(0)), NN, NV, WP, P3, -1) = True Then
                    Return True
                End If

                Return False
            End Function
            ''' <summary>
            ''' Applies SetReEntrantCornerWaleSettings to each re-entrant pair, tested in the same
            ''' order as GenerateStrutsForReEntrantCorners. Fewer than three walers does nothing.
            ''' </summary>
            Public Shared Sub SetWalersSettingsForReEntrantCorners(ByRef iWL1 As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef P3 As MOD_3D_Project.Project3D_Deep)

                If iWL1 Is Nothing Then Return
                If iWL1.Count <= 2 Then Return

                Dim i As Integer = 0
                Dim j As Integer = 0

                Dim nm1a = iWL1.Count - 1
                For i = 0 To nm1a - 1
                    For j = i + 1 To nm1a
                        If WL(iWL1(i)).WallSegmentFormsReentrantCorner(WL(iWL1(j)), NN, NV, WP, P3, -1) = True Then
                            SetReEntrantCornerWaleSettings(WL(iWL1(i)), WL(iWL1(j)), NN, NV, WP)
                        End If
                    Next
                Next
                ' Add check between last and first
                If WL(iWL1(nm1a)).WallSegmentFormsReentrantCorner(WL(iWL1(0)), NN, NV, WP, P3, -1) = True Then
                    SetReEntrantCornerWaleSettings(WL(iWL1(nm1a)), WL(iWL1(0)), NN, NV, WP)
                End If


            End Sub
            ''' <summary>
            ''' Marks exactly one end of each waler with -3: the start index when its flag is set,
            ''' otherwise the end index.
            ''' </summary>
            Public Shared Sub SetReEntrantCornerWaleSettings(ByRef w1 As WaleSegment, ByRef w2 As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
                Dim useS1 As Boolean
                Dim useS2 As Boolean
                ' The flags are taken as GetAngleBetweenMatchingWales leaves them, and the
                ' argument order puts useS2 before useS1.
                Dim ANG = w1.GetAngleBetweenMatchingWales(w2, NN, NV, WP, useS2, useS1)
                If useS1 Then w1.StartWalerIndex = -3
                If Not useS1 Then w1.EndWalerIndex = -3
                If useS2 Then w2.StartWalerIndex = -3
                If Not useS2 Then w2.EndWalerIndex = -3

            End Sub

        End Class
#End Region


        Partial Public Class WallPerimeterWiz

            ''' <summary>
            ''' Order matters here. Wall sections and perimeters are pushed into the model before
            ''' items and bracing lines are generated, anchors are placed on those bracing lines and
            ''' items afterwards, and renaming with P and S runs last.
            ''' </summary>
            Public Shared Sub GenerateWallItemsAndBracingLinesAndAnchors(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWallSecIndx As Integer, ByRef WLSEC() As Wall, ByRef DSindx As Integer, ByRef WPindex As Integer, ByRef P3 As Project3D_Deep, Optional CheckIfSupportIsTieback As Boolean = True)

                P3.UpdateWallSectionsInModel()
                P3.UpdateWallPerimetersInModel()
                GenerateWallItemsAndBracingLines(WP, DS, WallIndex, MyWallSecIndx, WLSEC, DSindx, P3)

                AddGroundAnchorsOnWallBracingLinesOnWallItems(WP, DS, WallIndex, WPindex, P3, CheckIfSupportIsTieback)
                RenameWallItemsInPerimeter(WP, P3.DxLinkWrap, True, "P", "S")

            End Sub

#Region "GENERATE WALL ITEMS FOR WALL PERIMETERS"
            ''' <summary>
            ''' Does nothing for a perimeter without segments or a wall without supports in DS.
            ''' Otherwise each segment is tagged with DSindx and WallIndex, gets its bracing lines,
            ''' and then gets its wall items from wall section WLSEC(MyWallSecIndx).
            ''' </summary>
            Public Shared Sub GenerateWallItemsAndBracingLines(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWallSecIndx As Integer, ByRef WLSEC() As Wall, ByRef DSindx As Integer, ByRef P3 As Project3D_Deep)
                If WP.SEGS.Count = 0 Then Exit Sub
                Dim sup1 As New List(Of Integer)
                sup1 = DS.ListOfSupportsAtWallWithoutStages(WallIndex, True)
                If sup1.Count = 0 Then Exit Sub


                For i = 0 To WP.SEGS.Count - 1
                    WP.SEGS(i).DSindex = DSindx
                    WP.SEGS(i).WallIndex = WallIndex
                    WP.SEGS(i).SetBracingLinesFromDS(WP, P3.DesignSections, P3.NODES, P3.NODES_VAR, P3)
                    GenerateWallItemsForWallSegment(WSEG:=WP.SEGS(i), P3:=P3, WALLSEC:=WLSEC(MyWallSecIndx), WP:=WP)

                Next


            End Sub
            ''' <summary>
            ''' Regenerates wall items for every segment from one wall section, without touching
            ''' bracing lines, DSindex or WallIndex.
            ''' </summary>
            Public Shared Sub GenerateWallItemsForWallPerimeter(ByRef WP As WallPerimeter, ByRef P3 As Project3D_Deep, ByRef WALLSEC As Wall)
                For Each itm In WP.SEGS
                    GenerateWallItemsForWallSegment(WSEG:=itm, P3:=P3, WALLSEC:=WALLSEC, WP:=WP)
                Next

            End Sub
            ''' <summary>
            ''' Rebuilds the segment's item list from the wall section's Tag. useSingleSection is
            ''' set off and ItemList is cleared before the list is filled.
            ''' </summary>
            Public Shared Sub GenerateWallItemsForWallSegment(ByRef WSEG As WallSegment, ByRef P3 As Project3D_Deep, ByRef WALLSEC As Wall, ByRef WP As WallPerimeter)
                Dim wsdx As WallSegmentDx = WSEG.GetSegmentDx(P3)
                Dim ws1a As String = WALLSEC.Tag
                wsdx.useSingleSection = False
                wsdx.ItemList.Clear()

                If wsdx.useSingleSection Then
                    wsdx.SetSingleSection(ws1a)
                Else

                    ' Wall type 0 uses AutoComplete_DK with half of WALLSEC.S, and any other type
                    ' uses AutoComplete. Either way the segment switches to individual elements,
                    ' and Items receives the result of CloneThroughSerialization of the filled
                    ' segment data.
                    If WALLSEC.WallType = 0 Then
                        wsdx.AutoComplete_DK(ws1a, True, True, WALLSEC.S / 2.0#)
                        wsdx.useSingleSection = False
                        WSEG.UseIndividualElements = True
                        WSEG.Items = Utilities.XML.CloneThroughSerialization(wsdx)
                    Else
                        WSEG.UseIndividualElements = True
                        wsdx.AutoComplete(ws1a, True, True)
                        wsdx.useSingleSection = False
                        WSEG.Items = Utilities.XML.CloneThroughSerialization(wsdx)
                    End If
                    Dim ltmp As New List(Of WallSegment)
                    ltmp.Add(WSEG)
                    ' The model update takes a one-segment list so that only this segment is
                    ' refreshed, with WP passed alongside.
                    P3.UpdateWallSegmentsInModel(ltmp, WP, P3)

                    wsdx = WSEG.GetSegmentDx(P3)
                End If
            End Sub


#End Region

        End Class

    End Class



End Module
