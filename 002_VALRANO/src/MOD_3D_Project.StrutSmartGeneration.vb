' Lays out horizontal struts for one wall perimeter at one elevation. The waler segments at that
' level are found, ordered longest first, and each gets a position list with markers at both ends.
' Re-entrant corner struts are placed first. Then two passes walk candidate points along each
' waler and cast rays at set angles to find the nearest opposite waler, keeping the shortest
' weighted strut that crosses no existing strut. The accepted positions become 3D struts, and the
' user may be offered waler settings for re-entrant corners.
Partial Module MOD_3D_Project

    Partial Public Class Project3D_Utilities
        Partial Public Class StrutSmartGeneration
            ''' <summary>
            ''' Entry point for one elevation: collects the walers of perimeter iWP that lie at ELEV
            ''' and, if there are any, runs the full strut layout on them with the project's node
            ''' arrays.
            ''' </summary>
            Shared Sub GenerateConfigurationAtElevation(ByRef ELEV As Double, ByRef IsActive() As Boolean, ByRef nST As Integer, ByRef iWP As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef SHOR As Double, ByRef S3 As List(Of Strut3DD), ByRef STRUT_SEC_INDEX As Integer,
                                                    ByVal UseHydraulicStrutsB As Boolean, ByRef P3 As Project3D_Deep, Optional ConsiderActiveStatus As Boolean = False)

                Dim iWA As New List(Of Integer)
                iWA = GenerateWalerListAtWallPerimeterAndElevation(ELEV, -1, nST, iWP, WP, WL, False)
                ' The lookup returns Nothing when WL is empty and an empty list when no waler
                ' matches; in either case no struts are generated.
                If iWA Is Nothing Then Exit Sub
                If iWA.Count = 0 Then Exit Sub

                GenerateConfiguration(IsActive, nST, iWP, WP, WL, iWA, S3, SHOR, STRUT_SEC_INDEX, P3.NODES, P3.NODES_VAR, UseHydraulicStrutsB, P3)

            End Sub

            ''' <summary>
            ''' Returns indices into WL of walers whose wall perimeter index equals iWP and whose Z
            ''' is within ELTOL of ELEV. When ConsiderActiveStatus is set, the waler must also be
            ''' active at stage MyN.
            ''' </summary>
            Shared Function GenerateWalerListAtWallPerimeterAndElevation(ByRef ELEV As Double, ByRef MyN As Integer, ByRef nST As Integer, ByRef iWP As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment),
                                                                     Optional ConsiderActiveStatus As Boolean = False) As List(Of Integer)


                Dim iWA As New List(Of Integer)
                Dim ELTOL As Double = 0.5    'project unit for elevation  50cm?
                ' An empty WL gives Nothing rather than an empty list, so callers must test for
                ' both.
                If WL.Count = 0 Then Return Nothing

                If ConsiderActiveStatus = False Then

                    For j As Integer = 0 To WL.Count - 1

                        ' The perimeter a waler belongs to is looked up from its WS_Index against
                        ' WP on each pass, not stored on the waler.
                        Dim iWPj As Integer = WL(j).GetWallPerimeterIndex(WL(j).WS_Index, WP)

                        If iWPj = iWP Then
                            If VAL_IsWithinTolerance(WL(j).Z, ELEV, ELTOL) Then
                                iWA.Add(j)
                            End If
                        End If

                    Next
                Else    'check/consider active status
                    For j As Integer = 0 To WL.Count - 1

                        Dim iWPj As Integer = WL(j).GetWallPerimeterIndex(WL(j).WS_Index, WP)

                        If iWPj = iWP Then
                            ' Clamps the stage index to the last entry of the waler's IsActive
                            ' array, so a later stage reuses the last state: with four entries
                            ' (upper bound 3) and MyN = 6, entry 3 is checked.
                            Dim MyN1 As Integer = Math.Min(MyN, WL(j).IsActive.GetUpperBound(0))
                            If WL(j).IsActive(MyN1) = True Then
                                If VAL_IsWithinTolerance(WL(j).Z, ELEV, ELTOL) Then
                                    iWA.Add(j)
                                End If
                            End If
                        End If

                    Next
                End If

                Return iWA

            End Function

            ''' <summary>
            ''' Builds the strut layout for the given walers and appends one Strut3DD per accepted
            ''' position to STR3. The order of steps matters: corner struts, then the two search
            ''' passes, then conversion, and finally the re-entrant corner prompt. Each later step
            ''' sees the struts already recorded in STRPOS and POS.
            ''' </summary>
            Shared Sub GenerateConfiguration(ByRef IsActive() As Boolean, ByRef nST As Integer, ByRef iWP As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iWL As List(Of Integer), ByRef STR3 As List(Of Strut3DD), ByRef sHOR As Double, ByRef StrutSec As Integer, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef UseHydraulicStruts As Boolean, ByRef P3 As Project3D_Deep)


                'https://stackoverflow.com/questions/874298/c-sharp-equivalent-to-vbs-msgbox-function
                'https://stackoverflow.com/questions/4907834/display-a-simplified-yes-no-messagebox-in-c-sharp

                Dim iWLsorted As New List(Of Integer)
                ' Longest walers come first, so they claim strut positions before shorter ones.
                ' Later struts must then avoid crossing them.
                iWLsorted = SortedWalerListBasedOnLength(iWL, WL, NN, NV, WP)

                ' An empty waler list gives -1 here, so every loop below is skipped and the sub
                ' exits at the STRPOS check.
                Dim NAved As Integer = iWLsorted.Count - 1
                Dim POS As New List(Of RelStrutPositionList)

                For kW As Integer = 0 To NAved

                    ' POS is built in the same order as iWLsorted, so POS(kW) belongs to waler
                    ' iWLsorted(kW). AddStrutPosItem relies on this when it is given iW as the
                    ' position-list index.
                    POS.Add(New RelStrutPositionList(WL(iWLsorted(kW)).Tag, iWLsorted(kW)))
                    'clear list/add limts at ends
                    Dim tempR0 As New RelStrutPosition
                    ' Markers with StrutIndexPos -1 bound the waler at 0 and at its full length.
                    ' Candidate generation treats them as limits, not as struts.
                    tempR0.StrutIndexPos = -1
                    tempR0.x = 0.0

                    POS(kW).R.Add(tempR0)

                    Dim tempR1 As New RelStrutPosition
                    tempR1.StrutIndexPos = -1
                    tempR1.x = WL(iWLsorted(kW)).ReturnLength(NN, NV, WP)

                    POS(kW).R.Add(tempR1)

                Next

                Dim STRPOS As New List(Of RelPositionFromStart)

                ' Re-entrant corner struts go into STRPOS and POS before the regular search, so
                ' the searches treat them as existing struts to avoid.
                GenerateStrutsForReEntrantCorners(iWLsorted, WL, WP, NN, NV, POS, STRPOS, P3)

                Dim iSEG As Integer
                ' V0 is the clearance passed to InsertAtX, and V1 is the minimum spacing passed to
                ' candidate generation. With sHOR = 3.0 they are 1.2 and 1.5.
                Dim V0 As Double = 0.4 * sHOR   'add segment if dist from end point to new added point is this or bigger
                Dim V1 As Double = 0.5 * sHOR

                ' First pass: for each candidate point, try the three main angles, falling back to
                ' the expanded angles only when those give nothing, and add the first candidate
                ' that fits.
                For iW As Integer = 0 To NAved
                    Try
                        iSEG = iWLsorted(iW)

                        Dim POSiW_S As New List(Of Double) 'initial

                        ' The -1.0 start value is passed deliberately; candidate generation
                        ' expects it to be negative.
                        POSiW_S = GenInitialListOfPossibleStrutPos(POS(iW), sHOR, -1.0, V1)

                        If POSiW_S Is Nothing = False Then
                            If POSiW_S.Count > 0 Then
                                For kP As Integer = 0 To POSiW_S.Count - 1

                                    Dim tempSTR As New List(Of RelPositionFromStart)

                                    ' Candidates come back sorted by ascending weighted length, or
                                    ' Nothing when no angle gives a usable strut.
                                    tempSTR = GenStrutFromThreeAngles(POSiW_S(kP), WP, WL, iSEG, iWLsorted, NN, NV, POS, STRPOS)

                                    If tempSTR Is Nothing Then  'try the larger angles
                                        tempSTR = GenStrutFromExpandedAngles(POSiW_S(kP), WP, WL, iSEG, iWLsorted, NN, NV, POS, STRPOS)
                                    End If

                                    ' Candidates are tried in order until AddStrutPosItem accepts
                                    ' one. A rejected candidate leaves STRPOS unchanged, so the
                                    ' next one is checked against the same struts.
                                    If tempSTR Is Nothing = False Then
                                        For kJ As Integer = 0 To tempSTR.Count - 1
                                            If AddStrutPosItem(tempSTR(kJ), STRPOS, POS, iW, POSiW_S(kP), True, False, V0) Then Exit For   'try going to minimum initially and continue on until one is added then set flag to exit out of loop
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception while handling one waler drops its remaining candidate
                        ' points, and the loop moves on to the next waler.
                        iSEG = iSEG
                    End Try
                Next

                ' Second pass: candidate points are regenerated because POS now holds the first
                ' pass's struts. Here a struts is added only when the three main angles give
                ' nothing and the expanded angles give something.
                For iW As Integer = 0 To NAved
                    iSEG = iWLsorted(iW)

                    Dim POSiW_S As New List(Of Double) 'initial

                    POSiW_S = GenInitialListOfPossibleStrutPos(POS(iW), sHOR, -1.0, V1)
                    Try
                        If POSiW_S Is Nothing = False Then
                            If POSiW_S.Count > 0 Then
                                For kP As Integer = 0 To POSiW_S.Count - 1

                                    Dim tempSTR As New List(Of RelPositionFromStart)

                                    tempSTR = GenStrutFromThreeAngles(POSiW_S(kP), WP, WL, iSEG, iWLsorted, NN, NV, POS, STRPOS)

                                    If tempSTR Is Nothing Then  'try the larger angles
                                        tempSTR = GenStrutFromExpandedAngles(POSiW_S(kP), WP, WL, iSEG, iWLsorted, NN, NV, POS, STRPOS)

                                        If tempSTR Is Nothing = False Then
                                            For kJ As Integer = 0 To tempSTR.Count - 1
                                                If AddStrutPosItem(tempSTR(kJ), STRPOS, POS, iW, POSiW_S(kP), True, False, V0) Then Exit For   'try going to minimum initially and continue on until one is added then set flag to exit out of loop
                                            Next
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    Catch ex As Exception
                        iSEG = iSEG
                    End Try


                Next

                ' With no struts placed, the sub returns before conversion and without checking
                ' for re-entrant corners.
                If STRPOS.Count = 0 Then Exit Sub

                For kS As Integer = 0 To STRPOS.Count - 1

                    ' Each recorded position becomes a Strut3DD in STR3 using section StrutSec.
                    ' nST is passed by reference to the conversion routine.
                    AddStrutFromSTRpos(P3, STRPOS(kS), WL, IsActive, STR3, StrutSec, nST, UseHydraulicStruts, "")

                Next

                ' The corner check runs after struts exist, and waler settings change only if the
                ' user answers Yes.
                Dim bReEnter As Boolean = ExamineWalersForReEntrantCorners(iWLsorted, WL, WP, NN, NV, P3)

                If bReEnter = True Then

                    Dim strMsg As String = "Re-entrant corner(s) found. It is recommended that you set the waler connection at these corners so that the ends are free but axial load from one waler is acting on the other." & vbNewLine
                    strMsg = strMsg & "Would you like to use these settings?"
                    If MsgBox(strMsg, MsgBoxStyle.YesNo, MyProgName & ":  Apply Recommended Settings?") = vbYes Then

                        Call SetWalersSettingsForReEntrantCorners(iWLsorted, WL, WP, NN, NV, P3)

                    End If

                End If

            End Sub

            ''' <summary>
            ''' Records a strut by inserting one marker on each waler's position list, then
            ''' appending the strut to STRpos. It returns False and leaves the lists as they were if
            ''' the strut crosses another strut or either marker cannot be inserted with clearance
            ''' Dclear.
            ''' </summary>
            Shared Function AddStrutPosItem(ByRef tempLSTRUT As RelPositionFromStart, ByRef STRpos As List(Of RelPositionFromStart), ByRef posL As List(Of RelStrutPositionList), ByRef iPOS As Integer,
                                        ByRef LposOnWale1 As Double, Optional ConsiderIntersectionWithOtherStruts As Boolean = True, Optional DoNotConsiderStartEnds As Boolean = False, Optional Dclear As Double = -1) As Boolean
                If tempLSTRUT Is Nothing Then Return False

                'does tempLSTRUT intersect with another strut or is too close
                If ConsiderIntersectionWithOtherStruts Then
                    If tempLSTRUT.IntersectsWithOtherStruts(STRpos, DoNotConsiderStartEnds) = True Then Return False
                End If

                Dim R2 As New RelStrutPosition
                R2.x = tempLSTRUT.x2
                R2.IsWale1 = False
                ' Both markers carry STRpos.Count, the index this strut will have once it is added
                ' at the end. This links the two waler entries to the same strut.
                R2.StrutIndexPos = STRpos.Count

                ' WaleIndex2 is an index into WL, so it is mapped to the matching entry of posL
                ' before inserting.
                Dim iWL2Added As Integer = GetMatchingIndexForWaler(tempLSTRUT.WaleIndex2, posL)

                ' The far-end marker is inserted first. If it fails, nothing has been changed yet,
                ' so returning is enough.
                Dim bAdd0 As Boolean = posL(iWL2Added).InsertAtX(R2, Dclear)
                If bAdd0 = False Then Return False

                Dim R1 As New RelStrutPosition
                R1.x = LposOnWale1
                R1.IsWale1 = True
                R1.StrutIndexPos = STRpos.Count

                Dim bAdd As Boolean = posL(iPOS).InsertAtX(R1, Dclear)
                ' A marker R2 inserted is taken out again; an end marker it filled is freed.
                If bAdd = False AndAlso Not posL(iWL2Added).R.Remove(R2) Then posL(iWL2Added).R.Find(Function(rp) rp.StrutIndexPos = R2.StrutIndexPos).StrutIndexPos = -1
                ' Reaching here with bAdd0 False is impossible, so in practice this rejects only a
                ' failed near-end insert after the rollback above.
                If bAdd = False Or bAdd0 = False Then Return False

                STRpos.Add(tempLSTRUT)
                Return True

            End Function

            ''' <summary>
            ''' Searches from the point LfromStart on waler iSEG along three directions. These are
            ''' the waler's plan angle rotated by 45°, 90° and 135° to the same side. The two
            ''' diagonal directions carry a length weight of 1.5 against 1 for the square one, so a
            ''' diagonal wins only if it is at least one third shorter.
            ''' </summary>
            Shared Function GenStrutFromThreeAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer),
                                                ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart)) As List(Of RelPositionFromStart)


                'generate a strut from a given point at this waler and list of current struts and available walers
                Dim AngHOR_0 As Double = WL(iSEG).GetHorizontalAngleRAD(NN, NV, WP)

                Dim ANG_H As New List(Of Double)

                ANG_H.Add(AngHOR_0 - (Math.PI / 4))
                ANG_H.Add(AngHOR_0 - (Math.PI / 2))
                ANG_H.Add(AngHOR_0 - (3 * Math.PI / 4))

                Dim PLength As New List(Of Double)
                PLength.Add(1.5)
                PLength.Add(1)
                PLength.Add(1.5)

                Return GenStrutFromAngles(LfromStart, WP, WL, iSEG, iWL, NN, NV, PosL, STRPOS, ANG_H, PLength)

            End Function

            ''' <summary>
            ''' Fallback search with four directions. These are rotated from the waler angle by 20°,
            ''' 30°, 150° and 160°. The two steepest offsets from square get weight 1.5 and the
            ''' other two get 1.
            ''' </summary>
            Shared Function GenStrutFromExpandedAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer),
                                                   ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart)) As List(Of RelPositionFromStart)


                'generate a strut from a given point at this waler and list of current struts and available walers
                Dim AngHOR_0 As Double = WL(iSEG).GetHorizontalAngleRAD(NN, NV, WP)

                Dim ANG_H As New List(Of Double)

                ANG_H.Add(AngHOR_0 - (Math.PI / 2 - (RAD(70.0))))
                ANG_H.Add(AngHOR_0 - (Math.PI / 2 - (RAD(60.0))))
                ANG_H.Add(AngHOR_0 - (Math.PI / 2 + (RAD(60.0))))
                ANG_H.Add(AngHOR_0 - (Math.PI / 2 + (RAD(70.0))))

                Dim PLength As New List(Of Double)
                PLength.Add(1.5)
                PLength.Add(1)
                PLength.Add(1)
                PLength.Add(1.5)

                Return GenStrutFromAngles(LfromStart, WP, WL, iSEG, iWL, NN, NV, PosL, STRPOS, ANG_H, PLength)

            End Function

            ''' <summary>
            ''' For each search angle, finds the nearest other waler hit from the point at
            ''' LfromStart. It builds a candidate strut and keeps it only if it crosses no recorded
            ''' strut, meets the far waler at an adequate angle, and its far end can be inserted
            ''' there. Kept candidates are returned sorted by weighted length, ascending.
            ''' </summary>
            Shared Function GenStrutFromAngles(ByRef LfromStart As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer),
                                                ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PosL As List(Of RelStrutPositionList), ByRef STRPOS As List(Of RelPositionFromStart),
                                                ByRef angSearch As List(Of Double), Optional LengthPenalty As List(Of Double) = Nothing, Optional DoNotConsiderStartEnds As Boolean = False) As List(Of RelPositionFromStart)

                Dim nC As NODE
                Dim myBoolean As Boolean = WL(iSEG).GetNodeAtLengthFromStart(LfromStart, NN, NV, WP, nC)
                ' If the point cannot be located on the waler, no direction is tried.
                If myBoolean = False Then Return Nothing

                Dim NumSearch As Integer = angSearch.Count - 1
                Dim LinterAt() As Double = New Double(NumSearch) {}
                Dim angLmin() As Double = New Double(NumSearch) {}
                Dim nmin() As NODE = New NODE(NumSearch) {}
                Dim valWLmin() As Integer = New Integer(NumSearch) {}
                ' LowTotDist holds the smallest weighted length accepted so far. A candidate is
                ' listed only if it is not longer than the current best.
                Dim LowTotDist As Double = 1000000.0
                Dim iLow As Integer = -1


                'currently a friction angle for our normal soil
                Dim DeflectXrad As Double = RAD(25.0)

                Dim WeightAng() As Double = New Double(NumSearch) {}
                Dim tempSTR As New List(Of RelPositionFromStart)
                Dim iWLadded As New List(Of Integer)

                'check to see if pointing in the correct direction (matches waler)
                Dim Lpen As New List(Of Double)

                For iW As Integer = 0 To angSearch.Count - 1

                    WeightAng(iW) = 1.0
                    If LengthPenalty Is Nothing = False Then
                        WeightAng(iW) = LengthPenalty(iW)
                    End If

                    ' angLmin receives the plan distance to the hit point, so the score used below
                    ' is strut length times the angle's weight.
                    DetermineClosestIntersectedWaler(nC, angSearch(iW), WP, WL, iSEG, iWL, valWLmin(iW), nmin(iW), angLmin(iW), NN, NV, LinterAt(iW))

                    If valWLmin(iW) >= 0 Then


                        Dim tempRPFS As New RelPositionFromStart
                        tempRPFS.WaleIndex1 = iSEG  'index
                        tempRPFS.x1 = LfromStart
                        tempRPFS.x2 = LinterAt(iW)
                        tempRPFS.WaleIndex2 = valWLmin(iW)

                        'from the perimeter
                        Copy_Node3D(nC, tempRPFS.ND1)
                        Copy_Node3D(nmin(iW), tempRPFS.ND2)

                        If tempRPFS.IntersectsWithOtherStruts(STRPOS, DoNotConsiderStartEnds) = False Then

                            ' The far-end angle test gets a 25° allowance.
                            If WaleToStrutAngleOnWaler2IsAdequate(tempRPFS, nC, WL(tempRPFS.WaleIndex2), NN, NV, WP, DeflectXrad) Then

                                'for confirmed struts; add waler index to 
                                If angLmin(iW) * WeightAng(iW) <= LowTotDist Then

                                    Dim iPosIndexForWaleValWLmin As Integer = -1
                                    For iP As Integer = 0 To PosL.Count - 1
                                        If valWLmin(iW) = PosL(iP).WaleIndex Then
                                            iPosIndexForWaleValWLmin = iP
                                            Exit For
                                        End If
                                    Next

                                    ' A hit waler with no position list, meaning it is not among
                                    ' the walers being laid out, cannot take a strut and is
                                    ' skipped.
                                    If iPosIndexForWaleValWLmin >= 0 Then
                                        If PosL(iPosIndexForWaleValWLmin).XcanBeInserted(LinterAt(iW)) Then
                                            Lpen.Add(angLmin(iW) * WeightAng(iW))
                                            tempSTR.Add(tempRPFS)
                                            If angLmin(iW) * WeightAng(iW) <= LowTotDist Then
                                                iLow = iW
                                                LowTotDist = angLmin(iW) * WeightAng(iW)
                                            End If
                                        End If

                                    End If

                                End If

                            End If
                        End If

                    End If
                Next

                If iLow >= 0 Then
                    If tempSTR.Count > 1 Then
                        ' Exchange sort that keeps Lpen and tempSTR paired, swapping both, so the
                        ' result runs from lowest to highest weighted length. For the example
                        ' above it returns the score-3 strut, then the score-5 one.
                        For i2 As Integer = 0 To tempSTR.Count - 2
                            For i3 As Integer = i2 + 1 To tempSTR.Count - 1
                                If Lpen(i2) > Lpen(i3) Then
                                    Mod_Math.SwapValues(Lpen(i2), Lpen(i3))
                                    Dim vr0 As New RelPositionFromStart
                                    tempSTR(i2).CopyTo(vr0)

                                    tempSTR(i3).CopyTo(tempSTR(i2))
                                    vr0.CopyTo(tempSTR(i3))
                                End If
                            Next
                        Next
                    End If

                    Return tempSTR
                Else
                    Return Nothing
                End If

            End Function


            ''' <summary>
            ''' Casts a ray from nC at angHOR and reports the nearest waler hit: its WL index, the
            ''' hit node, the plan distance, and the position along the hit waler. When nothing is
            ''' hit, the index and both distances are set to -1 and nIntCrit is left untouched.
            ''' </summary>
            Shared Sub DetermineClosestIntersectedWaler(ByRef nC As NODE, ByRef angHOR As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer),
                                                        ByRef valWLcrit As Integer, ByRef nIntCrit As NODE, ByRef LtotCrit As Double, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef LinterCrit As Double)

                Dim valWL0 As New List(Of Integer)
                Dim nInt0 As New List(Of NODE)
                Dim Lint0 As New List(Of Double)
                Dim Ltot0 As New List(Of Double)
                Call GenListOfIntersectedWalers(nC, angHOR, WP, WL, iSEG, iWL, valWL0, nInt0, Lint0, NN, NV)

                If valWL0 Is Nothing Then
                    valWLcrit = -1
                    LtotCrit = -1.0
                    LinterCrit = -1.0
                Else
                    If valWL0.Count = 0 Then
                        valWLcrit = -1
                        LtotCrit = -1.0
                        LinterCrit = -1.0
                    Else
                        For k0 As Integer = 0 To valWL0.Count - 1

                            Ltot0.Add(Node_DistancePlan(nC, nInt0(k0)))

                        Next

                        ' The search starts at the first hit and switches only to a strictly
                        ' smaller positive distance, so ties keep the earlier hit. Distances 4, 2,
                        ' 2 select the second.
                        Dim Dmin0 As Double = Ltot0(0)
                        Dim iD0 As Integer = 0
                        valWLcrit = 0
                        For jD As Integer = 0 To valWL0.Count - 1
                            If Ltot0(jD) > 0 And Ltot0(jD) < Dmin0 Then
                                Dmin0 = Ltot0(jD)
                                iD0 = jD
                            End If
                        Next

                        valWLcrit = valWL0(iD0)
                        nIntCrit = nInt0(iD0)
                        LtotCrit = Ltot0(iD0)
                        LinterCrit = Lint0(iD0)

                    End If
                End If


            End Sub

            ''' <summary>
            ''' Appends to the output lists every waler in iWL other than iSEG that the ray from nC
            ''' at angHOR crosses. A non-negative result from the intersection call marks a hit and
            ''' is stored as the hit position.
            ''' </summary>
            Shared Sub GenListOfIntersectedWalers(ByRef nC As NODE, ByRef angHOR As Double, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef iSEG As Integer, ByRef iWL As List(Of Integer),
                                                    ByRef valWL As List(Of Integer), ByRef nInt As List(Of NODE), ByRef Lint As List(Of Double), ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR)


                ' With fewer than two walers no other waler can be hit, and the output lists are
                ' left unchanged.
                If iWL.Count <= 1 Then Exit Sub
                If WL.Count <= 1 Then Exit Sub

                For k0 As Integer = 0 To iWL.Count - 1

                    If iWL(k0) <> iSEG Then    'ensure that the current waler does not intersect with the strut position

                        Dim tempN0 As NODE
                        Dim myD As Double = WL(iWL(k0)).LineWaleSegmentIntersectionFromStart(nC, angHOR, NN, NV, WP, tempN0)

                        If myD >= 0.0 Then ' is wale is intersected; save value, node at intersection and distance
                            valWL.Add(iWL(k0))
                            nInt.Add(tempN0)
                            Lint.Add(myD)
                        End If

                    End If

                Next

            End Sub

            ''' <summary>
            ''' Returns a new list of the waler indices ordered by length, decreasing unless
            ''' SortIncreasing is set. iWL itself is not reordered. Lengths 3, 7, 5 on walers a, b,
            ''' c give b, c, a.
            ''' </summary>
            Shared Function SortedWalerListBasedOnLength(ByRef iWL As List(Of Integer), ByRef WL As List(Of WaleSegment), ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                                    Optional SortIncreasing As Boolean = False) As List(Of Integer)

                Dim iWsort As New List(Of Integer)
                Dim lenAll As New List(Of Double)
                Dim tempLen As Double

                For iL As Integer = 0 To iWL.Count - 1
                    tempLen = WL(iWL(iL)).ReturnLength(NN, NV, WP)
                    lenAll.Add(tempLen)
                    iWsort.Add(iWL(iL))
                Next

                If SortIncreasing = True Then
                    If iWL.Count > 1 Then
                        ' Exchange sort swapping lengths and indices together, so each index stays
                        ' with its own length.
                        For iL As Integer = 0 To iWL.Count - 2
                            For [iS] As Integer = iL + 1 To iWL.Count - 1
                                If lenAll(iL) > lenAll([iS]) Then
                                    SwapValues(lenAll(iL), lenAll([iS]))
                                    SwapValues(iWsort(iL), iWsort([iS]))
                                End If
                            Next
                        Next
                    End If
                Else    'decreasing
                    If iWL.Count > 1 Then
                        For iL As Integer = 0 To iWL.Count - 2
                            For [iS] As Integer = iL + 1 To iWL.Count - 1
                                If lenAll(iL) < lenAll([iS]) Then
                                    SwapValues(lenAll(iL), lenAll([iS]))
                                    SwapValues(iWsort(iL), iWsort([iS]))
                                End If
                            Next
                        Next
                    End If
                End If

                Return iWsort

            End Function


            ''' <summary>
            ''' Turns a waler's marker list into candidate strut positions, then filters them.
            ''' Unoccupied end markers are removed, as is any candidate too close to an interior
            ''' marker. Interior markers are the existing strut ends between the two boundary
            ''' markers.
            ''' </summary>
            Shared Function GenInitialListOfPossibleStrutPos(ByRef POS As RelStrutPositionList, ByRef Shor As Double, ByRef sInit As Double, Optional Smin As Double = -1.0) As List(Of Double)

                'sInit must be left as negative

                Dim sList As New List(Of Double)
                Dim LXvals As New List(Of Double)

                For k As Integer = 0 To POS.R.Count - 1
                    LXvals.Add(POS.R(k).x)
                Next

                ' Requires at least one marker in POS.R. GenerateConfiguration seeds two end
                ' markers on each list.
                Dim L1 As Double = LXvals(LXvals.Count - 1)

                sList = GenInitialListOfPossibleStrutPosNew(LXvals, L1, Shor, sInit, POS, Smin)


                If sList Is Nothing = False Then

                    If POS.R.Count > 0 Then

                        'remove the last point if not on a strut
                        Dim iL As Integer = POS.R.Count - 1
                        If sList.Contains(POS.R(iL).x) And POS.R(iL).StrutIndexPos = -1 Then
                            sList.Remove(POS.R(iL).x)
                        End If

                        'remove the first point
                        If POS.R(0).x = 0.0 And sList.Contains(0.0) And POS.R(0).StrutIndexPos = -1 Then
                            ' This removes the first entry on the assumption that a candidate at
                            ' 0.0 is listed first.
                            sList.RemoveAt(0)
                        End If

                    End If

                    'remove any locations based on a percent of the horizontal strut spacing from other strut locations
                    '1) remove new loc if ANY pt on waler (POS) is < Shor/3  (0.35) from new loc
                    '2) do not remove pt (pos) at an existing strutLoc

                    If sList.Count > 0 Then
                        If LXvals.Count > 2 Then
                            ' Walks candidates from the end, so RemoveAt does not shift entries
                            ' still to be checked. The first and last markers are excluded from
                            ' the proximity test. With Shor = 3.0 the tolerance is 1.05, so a
                            ' candidate at 4.0 is dropped if a strut marker sits at 3.2.
                            For iCS As Integer = sList.Count - 1 To 0 Step -1
                                For iCPos As Integer = LXvals.Count - 2 To 1 Step -1
                                    If VAL_IsWithinTolerance(sList(iCS), LXvals(iCPos), 0.35 * Shor) Then
                                        sList.RemoveAt(iCS)
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If


                Return sList

            End Function

        End Class

    End Class

End Module
