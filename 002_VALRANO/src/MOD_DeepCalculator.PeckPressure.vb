' Computes the Peck apparent earth pressure at depth Hcur within an excavation of height H, for
' soil layer MyN of MyS. A purely cohesive layer (c > 0, friction 0) uses a stiff-clay or
' soft-clay diagram, chosen by the ratio gamma H / c. A layer with friction adds 0.65 Ka times
' effective gamma H. A layer with both friction and cohesion has its cohesive part replaced by a
' negative -2c·sqrt(Ka) term. Each step is appended as text to tempECHO and, when OptRecordXML is
' set, written to MyXML. The returned pressure is never below zero.
Imports DeepEx

Imports VALRANO.MODsoils
Imports VALRANO.ModMain
Imports VALRANO.ModMain.SoilSpring

Partial Module MOD_DeepCalculator
    ' Calculate Peck apparent earth pressure at point


    Public Function Ppeck(ByRef MyS As ModMain.SoilSpring, ByVal MyN As Integer, ByVal gH1 As Double, ByVal Hcur As Double,
                     ByVal H As Double, ByVal DK As Double, ByRef mClay As Double, ByRef Use50PerCentLimitModification As Boolean,
                     ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Mangle As Double, ByRef AlphaSur As Double,
                     ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef gHTOT As Double,
                     ByRef OptSoftClayMethod As Integer) As Double


        ' peck apparent earth pressure ST. INTERMEDIAT CHECK
        Dim Pc As Double = 0 ' pressure diagram with cohesion components
        Dim P As Double = 0.0# ' pressure diagram with frictional components
        ' Frictional component; it stays 0 unless the layer's friction angle is positive.
        Dim PF As Double = 0.0#
        With MyS
            ' Leaving here returns the Double default of 0, and it also prevents the divisions by
            ' 0.25 * H further down.
            If H = 0 Then Exit Function

            Dim oK As Double, Pa1 As Double
            Dim gH As Double
            Dim mCy As Double = mClay 'FACTOR OF SAFETY CRITERIA INPUT FOR PECK ANALYSIS
            Dim f As Double, SaF As Double
            Dim PaMax As Double

            'ALPHA SURCHARGE USED IN COULOMB TO DETERMINE AN ASSIMETRICAL DIAGRAM SHAPE FOR SIMPLICITY

            'ADDED 20110921
            'Mangle= vertical/ H. If assymetric develop active wedge using Smiths solution on horizontal ground
            If OptRecordXML Then
                ' The wedge ratio Mangle is only reported for horizontal ground, the same
                ' condition under which it later scales the frictional pressure.
                If Mangle <> 1 And AlphaSur = 0 Then
                    MyXML.Add_SimpleText("Ratio of active wedge force above excavation to Rankine active with horizontal ground.")
                    MyXML.Add_SimpleEqual("m", "ang", Math.Round(Mangle, 3), " ")
                End If
            End If

            'georgiadis is gamma h, mine is gamma H1
            Select Case OptSoftClayMethod
                ' gH is the stress used in the stiff/soft ratio and Pa1 is the stress that
                ' multiplies the soft-clay formula. Option 0 uses effective gH1 for both, option 1
                ' uses total gHTOT for both, and option 2 mixes total gH with effective Pa1. Any
                ' other option value leaves both at 0, so SaF becomes 0 and the stiff-clay branch
                ' is taken.
                Case 0 : gH = gH1
                    Pa1 = gH

                    If OptRecordXML Then

                    End If

                Case 1 : gH = gHTOT
                    Pa1 = gHTOT

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Total gamma h formulation specified for Peck pressures on clays.")
                        MyXML.Add_SimpleText("For stiff clays effective gamma h is used")
                    End If

                Case 2 : gH = gHTOT

                    Pa1 = gH1

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Total gamma h formulation specified for Peck pressures on clays.")
                        MyXML.Add_SimpleText("For stiff clays effective gamma h is used")
                        MyXML.Add_SimpleText("For soft clays effective gamma h is used in 1st part")
                    End If

            End Select

            'ADDED 20070404

            Select Case (.c(MyN) > 0 And .Fr(MyN) = 0) 'peck c formulation for clays
                ' Pure clay only: cohesion positive and friction exactly zero.
                Case True


                    tempECHO = tempECHO + MySpaceS + "* Peck solution with c' or Su = " & Math.Round(.c(MyN), 3) & ", Friction= " & Math.Round(.Fr(MyN) * 180.0# / Math.PI, 3) & " deg" & vbCrLf
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Peck solution with effective cohesion or undrained shear strength, c", MyN, Math.Round(.c(MyN), 3), MyI.UnitS)
                        MyXML.Add_SimpleEqual("" & GREEK_GAMMA & " H", "", Math.Round(gH, 3), MyI.UnitS & " according to Peck is based on effective vertical stress at point.")
                    End If


                    ' c is positive in this branch, so the division is defined. Example: gH = 100
                    ' and c = 20 give 5, which is above 4, so the soft-clay diagram is used.
                    SaF = (gH / .c(MyN))

                    Select Case OptRecordXML
                        Case True
                            Select Case OptSoftClayMethod
                                Case 0 : MyXML.Add_TwoParameterFraction("rat", "stiff.clay", "" & GREEK_GAMMA & " H", "exc.", "c or Su", "", Math.Round(SaF, 3), " using gamma H as effective stress at excavation level.")
                                Case 1, 2 : MyXML.Add_TwoParameterFraction("rat", "stiff.clay", "" & GREEK_GAMMA & " H", "exc.", "c or Su", "", Math.Round(SaF, 3), " using gamma H as total stress at excavation level.")
                            End Select
                    End Select

                    ' The stiff-clay peak is mCy times effective gH1 under every
                    ' OptSoftClayMethod.
                    If SaF <= 4 Then
                        'stiffclay 1
                        PaMax = mCy * gH1
                        If OptRecordXML Then
                            MyXML.Add_SimpleText("ratio is smaller equal than 4, thus stiff clay apparent earth pressure diagram applies:")
                            MyXML.Add_TwoParameterMultiply("Maximum apparent earth pressure p", "a.1", "m", "stiff.clays", "" & GREEK_GAMMA & " H", "exc.", Math.Round(PaMax, 3), MyI.UnitS, Math.Round(mCy, 3), Math.Round(gH, 3))

                        End If
                        tempECHO = tempECHO & MySpaceS & "* Stiff clay solution max pressure pA1 = mClay x gH = " & Math.Round(mCy, 3) & " x " & Math.Round(gH, 3) & "= " & Math.Round(PaMax, 3) & MyI.UnitS & vbCrLf
                        ' Top quarter: pressure rises linearly from 0 at the surface. Example: H =
                        ' 10 and PaMax = 40 give f = 16, so Hcur = 1.5 gives Pc = 24.
                        If Hcur < 0.25 * H Then
                            f = PaMax / (0.25 * H)
                            Pc = f * Hcur
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Point falls within 25% of top excavation height, thus apparent pressure:")
                                MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "0.25 H", "exc.", "", Math.Round(Pc, 3), MyI.UnitS)
                                MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                            End If

                        ElseIf Hcur > 0.75 * H Then
                            If OptRecordXML Then MyXML.Add_SimpleText("Point falls within 25% of bottom excavation height, thus apparent pressure:")
                            ' Bottom quarter: pressure falls linearly from PaMax at 0.75H to 0 at
                            ' H. Example: H = 10, PaMax = 40 and Hcur = 9 give Pc = 40 - 16 × 1.5
                            ' = 16.
                            f = PaMax / (0.25 * H)
                            Pc = PaMax - f * (Hcur - 0.75 * H)
                            If OptRecordXML Then
                                MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hcur - 0.75 Hexc) p", "a.1", "0.25 H", "exc.", Math.Round(Pc, 3), MyI.UnitS)
                                MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                            End If

                            If Use50PerCentLimitModification = True Then
                                ' Below 0.875H the taper is mirrored so the pressure climbs back
                                ' toward PaMax at the base. At 0.875H both formulas give PaMax/2,
                                ' so the curve is continuous and never drops below half of PaMax.
                                ' Example: Hcur = 9 gives 40 - 16 × 1 = 24 instead of 16.
                                If Hcur >= 0.875 * H Then
                                    Pc = PaMax - f * (H - Hcur)
                                    If OptRecordXML Then
                                        MyXML.Add_SimpleText("50% minimum apparent earth pressure modification applied.")
                                        MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hexc- Hcur) p", "a.1", "0.25 H", "exc.", Math.Round(Pc, 3), MyI.UnitS)
                                    End If
                                End If
                            End If

                        Else
                            ' Between 0.25H and 0.75H the diagram is flat at its peak.
                            Pc = PaMax


                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Point falls within 25 to 75% of Hexc, thus apparent pressure p", "c1", Math.Round(Pc, 3), MyI.UnitS)
                            End If

                        End If
                        ' Scaling by Mangle happens whatever AlphaSur is; a value of 1 leaves Pc
                        ' unchanged.
                        Pc *= Mangle
                        If Mangle <> 1 And OptRecordXML Then
                            MyXML.Add_SimpleText("Ground surface is sloped or benched, increase apparent pressure:")
                            MyXML.Add_TwoParameterMultiply("p", "c1", "(1 + sin(" & Math.Round((AlphaSur * 180.0# / Math.PI), 2) & "deg))", "", "p", "c1", Math.Round(Pc, 3), MyI.UnitS)
                        End If

                    Else
                        'soft clay
                        PaMax = Pa1 * (1.0# - 1.6 * .c(MyN) / gH + DK)

                        ' gH has to be non-zero here, because SaF > 4 can only be reached with a
                        ' positive gH. The peak is Pa1 × (1 - 1.6c/gH + DK), so under option 2 the
                        ' ratio uses total stress and the multiplier uses effective stress.
                        ' Example: Pa1 = gH = 100, c = 20 and DK = 0 give 100 × 0.68 = 68.
                        tempECHO = tempECHO & MySpaceS & "* Soft clay solution, max pressure pA1 = gH (1-0.4 x 4 x (c or Su)/gH +DK = " & vbCrLf
                        If OptRecordXML Then MyXML.Add_ThreeParameterMerge("p", "a.1", "" & GREEK_GAMMA & " H", "exc.", "", "-", "", "0.4 x 4 x c", "", "", "+", "" & GREEK_DELTA_CAP & "K " & GREEK_GAMMA & " H", "", "", "", Math.Round(PaMax, 3), MyI.UnitS)
                        ' The soft-clay diagram ramps up over the top quarter and then stays at
                        ' its peak down to the base, with no bottom taper.
                        If Hcur < 0.25 * H Then
                            f = PaMax / (0.25 * H)
                            Pc = f * Hcur
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Point falls within 25% of top excavation height, thus apparent pressure:")
                                MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "0.25 H", "exc.", "", Math.Round(Pc, 3), MyI.UnitS)
                                MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                            End If
                        Else : Pc = PaMax
                            If OptRecordXML Then
                                MyXML.Add_SimpleEqual("Point falls below 25% of Hexc, thus apparent pressure p", "c1", Math.Round(Pc, 3), MyI.UnitS)
                            End If

                        End If
                        ' The same wedge-ratio scaling as in the stiff-clay branch.
                        Pc *= Mangle
                        If Mangle <> 1 And OptRecordXML Then
                            MyXML.Add_SimpleText("Ground surface is sloped, increase apparent pressure:")
                            MyXML.Add_TwoParameterMultiply("p", "c", "(1 + sin(" & Math.Round((AlphaSur * 180.0# / Math.PI), 2) & "deg))", "", "p", "c1", Math.Round(Pc, 3), MyI.UnitS)
                        End If
                    End If
            End Select

            ' Removes a negative soft-clay peak, which happens when DK is below 1.6c/gH - 1. For
            ' frictional layers Pc is still 0 at this point.
            Pc = Math.Max(Pc, 0.0#)


            If Pc > 0 Then
                tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & Math.Round(Pc, 3) & MyI.UnitS & vbCrLf
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Apparent pressure at point due to cohesive component p", "c", Math.Round(Pc, 3), MyI.UnitS)
                End If
            End If

            ' Ka comes from the Coulomb routine for a vertical wall with ground slope AlphaSur and
            ' zero wall friction, and from Rankine on level ground. The overload that receives
            ' MyXML also records its working. Rankine example: phi = 30° gives (1 - 0.5)/(1 + 0.5)
            ' = 0.333.
            If .Fr(MyN) > 0 Then
                If OptRecordXML Then MyXML.Add_SimpleText("Effective friction angle greater than 0, consider frictional component in Peck apparent pressures:")
                If AlphaSur <> 0 Then
                    If OptRecordXML Then
                        oK = Coulomb_Ka(.Fr(MyN), Math.PI / 2.0#, AlphaSur, 0.0#, True, True, MyXML)
                    Else
                        oK = Coulomb_Ka(.Fr(MyN), Math.PI / 2.0#, AlphaSur, 0.0#, True, True)
                    End If
                Else
                    'ka.rankine.
                    oK = (1 - Math.Sin(.Fr(MyN))) / (1 + Math.Sin(.Fr(MyN)))
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Effective friction angle " & GREEK_PHI, MyN, Math.Round(.Fr(MyN) * 180.0# / Math.PI, 2), "degrees")
                        MyXML.Add_TwoParameterFraction("K", "a.Rankine", "1- sin(" & GREEK_PHI & ")", "", "1+ sin(" & GREEK_PHI & ")", "", Math.Round(oK, 3), " ")
                    End If
                End If

            End If

            If .Fr(MyN) > 0 Then
                ' Always based on effective gH1, whatever OptSoftClayMethod is. Example: Ka =
                ' 0.333 and gH1 = 100 give PF ≈ 21.7.
                PF = 0.65 * oK * gH1
                tempECHO = tempECHO & MySpaceS & "* frictional pressure = 0.65 * kA.rankine * gH.eff = " & Math.Round(PF, 3) & MyI.UnitS & vbCrLf
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("" & GREEK_GAMMA & " H", "", Math.Round(gH1, 3), MyI.UnitS & " according to Peck is based on effective vertical stress at point.")
                    MyXML.Add_TwoParameterMultiply("p", GREEK_PHI, "0.65 K", "a", "" & GREEK_GAMMA & " H", "", Math.Round(PF, 3), MyI.UnitS & " Peck pressure due to friction angle.")
                End If
                ' This block only writes to the XML report; it changes no value.
                If Mangle <> 1 And OptRecordXML Then
                    MyXML.Add_SimpleText("Ground surface is sloped, increase apparent pressure:")
                    MyXML.Add_TwoParameterMultiply("p", "f1", "(1 + sin(" & Math.Round((AlphaSur * 180.0# / Math.PI), 2) & "deg))", "", "p", "c1", Math.Round(Pc, 3), MyI.UnitS)
                End If
                ' On level ground the bench ratio Mangle scales PF. When the surface is sloped,
                ' the Coulomb Ka already includes the slope, so no extra factor is applied.
                If Mangle <> 1 And AlphaSur = 0 Then
                    PF *= Mangle
                    If OptRecordXML Then MyXML.Add_TwoParameterMultiply("p", "f1", "m", "ang", "p", "f1", Math.Round(PF, 3), MyI.UnitS & " to account for irregular bench cut.")
                End If
            End If

            ' With both strengths present, Pc is overwritten rather than added to, and it becomes
            ' a negative cohesion relief. Example: c = 10 and Ka = 0.333 give -2 × 10 × 0.577 ≈
            ' -11.5.
            If .Fr(MyN) > 0 And .c(MyN) > 0 Then

                'CHANGED 20070725 TO INCLUDE IRREGULAR SURFACE WHERE Mangle IS NOT 1

                If Mangle <> 1 And AlphaSur = 0 Then
                    ' Dividing Ka by Mangle reduces the relief for a benched cut. Example: Ka =
                    ' 0.333 and Mangle = 1.2 give sqrt(0.278) ≈ 0.527, so Pc ≈ -10.5.
                    Pc = -2.0# * .c(MyN) * Math.Sqrt(oK / Mangle)

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Soil have both a cohesive and a frictional component for Peck diagram, cohesion component is negative:")
                        MyXML.Add_SimpleEqual("c", MyN, Math.Round(.c(MyN), 3), MyI.UnitS)
                        MyXML.Add_TwoParameterFraction("K", "a1", "K", "a", "m", "Ang", Math.Round(oK / Mangle, 3), " ")
                        MyXML.Add_ThreeParameterMerge("p", "c.1", "-2", "", "", "", "", "c", "", "", "", "K", "a1", "0.5", "", Math.Round(Pc, 3), MyI.UnitS)
                    End If
                Else
                    'CHANGED 20110921 TO CONSIDER ASSYMETRIC DIAGRAMS

                    'ADDED ALPHA SURFACE TESTING
                    Pc = -2.0# * .c(MyN) * Math.Sqrt(oK)

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Soil have both a cohesive and a frictional component for Peck diagram, cohesion component is negative:")
                        MyXML.Add_SimpleEqual("c", MyN, Math.Round(.c(MyN), 3), MyI.UnitS)
                        MyXML.Add_ThreeParameterMerge("p", "c.1", "-2", "", "", "", "", "c", "", "", "", "K", "a", "0.5", "", Math.Round(Pc, 3), MyI.UnitS)
                    End If
                End If


            End If


            ' A negative c-phi relief is not echoed here; only its effect on the total shows.
            If Pc > 0 Then tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & Math.Round(Pc, 3) & MyI.UnitS & vbCrLf
            If PF > 0 Then tempECHO = tempECHO & MySpaceS & "* Frictional pressure: pF = " & Math.Round(PF, 3) & MyI.UnitS & vbCrLf
            ' Both paths clamp the sum at zero. Example: PF = 21.7 and Pc = -11.5 give P = 10.2,
            ' while a relief larger than PF gives P = 0. For pure clay PF is 0, so P equals Pc.
            If PF > 0 And .c(MyN) > 0 Then
                P = Math.Max(PF + Pc, 0.0#)
            Else
                P = PF + Pc
                P = Math.Max(P, 0.0#)
            End If
            If OptRecordXML Then
                MyXML.Add_TwoParameterAdd("Peck pressure at point P", "peck", "p", GREEK_PHI, "p", "c", Math.Round(P, 3), MyI.UnitS & " but greater than zero.")
            End If

            ' tempECHO is passed ByRef and accumulates every line written above, so the caller
            ' receives the full trace.
            tempECHO = tempECHO & MySpaceS & "* Peck pressure: P = " & Math.Round(P, 3) & MyI.UnitS & vbCrLf

        End With


        ' P is the only value returned; everything else reaches the caller through tempECHO and
        ' MyXML.
        Return P
    End Function

End Module
