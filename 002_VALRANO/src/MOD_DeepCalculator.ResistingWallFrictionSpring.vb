' Rescales the passive resistance of one soil-spring entry to account for wall friction, and
' provides a routine that divides spring pressures along one wall side. The first routine takes
' the entry's friction angle, resistance R and spring pressure Sp. It derives a wall friction
' angle and computes two passive coefficients with the method the stage selects: one without wall
' friction and one with it. The ratio of the two passive stresses, including cohesion and optional
' adhesion, then scales R and Sp in place. Report text and XML are written only when the soil
' index differs from iL or at the last node, after which iL is updated, so callers must pass the
' same iL through successive nodes.
Imports System.Math

''' <summary>
''' DEEPEX calculator module used to compute all sheets given two main Classes: Project and Stage.
''' </summary>
Partial Module MOD_DeepCalculator
    Public Sub Resist_ReCALC_WallFriction_SoilSpring(ByRef SP As SoilSpring, ByRef MyN As Integer, ByRef MyST As Stage, ByRef MyW As WallResults, _
                                      ByRef iL As Integer, ByRef i As Integer, ByRef tempECHO As String, ByRef MySpaceS As String, _
                                      ByRef Ax As Double, ByRef Ay As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, _
                                      ByRef SideS As String, ByRef MySVE As Double, ByRef MySide As Integer, ByRef MyWinst As WallInstance, _
                                      ByRef Soils() As Soil, ByRef MyI As ProjectInformation)
        ' Original R and Sp are kept so the final ratio is applied to the unscaled values, and so
        ' the XML line can still show the old R.
        Dim FR As Double = SP.Fr(MyN)
        Dim DFR As Double
        Dim SpValue As Double = SP.Sp(MyN)
        Dim R As Double = SP.R(MyN)
        Dim KP_rankine As Double
        Dim Sigma_With_AdhesionWA, SVE_with_water As Double
        Dim C_Factor_KpDfr_Phi As Double
        ' Beta comes from the right-side wall results, and a MySide of zero or below switches to
        ' the left side.
        Dim Beta As Double = MyW.BR(i)
        If MySide <= 0 Then Beta = MyW.BL(i)
        Dim Kp, Kpdfr As Double

        ' DFR is derived from FR, the wall instance, Beta and the stage's UseWallFRP flag; FR and
        ' DFR are angles in radians, as the echo lines convert them with 180/PI.
        DFR = Return_WallFriction(FR, MyWinst, Beta, KP_rankine, MyST.UseWallFRP, False)

        ' The header is printed when this entry's soil differs from the last printed index iL, or
        ' at the bottom node Nd, so each layer appears once and the last node always does.
        If SP.SoilIndex(MyN) <> iL Or i = MyW.Nd Then
            tempECHO = tempECHO & vbCrLf
            tempECHO = tempECHO & MySpaceS & "Soil type on " & SideS & " side for passive Soil: " & Soils(SP.SoilIndex(MyN)).Name & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & "Wall Friction: FR = " & Round(FR * 180 / PI, 2) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & "Wall Friction: DFR = " & Round(DFR * 180 / PI, 2) & vbCrLf
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("Passive pressure calculations at El. ", "", Round(MyW.EL(i), 3), MyI.UnitL & " soil type: " & Soils(SP.SoilIndex(MyN)).Name)
            End If
        End If

        ' Every case yields Kp, a reference coefficient with zero wall friction, and Kpdfr, the
        ' coefficient with DFR; only their combination below changes the spring.
        Select Case MyST.RESIST_KP_EQUATION_DFR
            Case 3
                Kp = Lancellota_Kp(FR, 0, 0, True, True, 0, 0)
                ' Ax and Ay are passed only to the friction-dependent coefficient, not to the
                ' reference Kp.
                Kpdfr = Lancellota_Kp(FR, 0, DFR, True, True, Ax, Ay)
                ' Lancellota, Butee-table and Caquot-Kerisel coefficients are corrected for an
                ' inclined wall afterwards, using the DM7 helper with Beta.
                If MyWinst.WallIsInclined Then
                    Dim MyDM7 As New MOD_DM7_Calcs.DM72_Calculations
                    Kpdfr = MyDM7.Adjust_Kp_InclinedWall(Kpdfr, FR, Beta, True)
                End If
                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Lancellota Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Lancellota resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.h.Rankine", Round(Kp, 3), " ")
                        ' This call is repeated with MyXML only to record its derivation; its
                        ' return value is discarded.
                        Lancellota_Kp(FR, 0, 0, True, True, 0, 0, MyXML)
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp adjusted for beta wall " & Round(Beta * 180 / PI, 3) & "deg")
                    End If
                End If
            Case 1
                Kp = Kp_ButteeTable(0, 0, FR, True, True)
                Kpdfr = Kp_ButteeTable(0, DFR, FR, True, True)
                If MyWinst.WallIsInclined Then
                    Dim MyDM7 As New MOD_DM7_Calcs.DM72_Calculations
                    Kpdfr = MyDM7.Adjust_Kp_InclinedWall(Kpdfr, FR, Beta, True)
                End If
                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Buttee Table Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot-Kerisel table interpolate resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", Round(Kp, 3), " (zero surface inclination)")
                        MyXML.Add_SimpleEqual("K", "ph.Caquot", Round(Kpdfr, 3), " for zero surface inclination.")
                    End If
                End If
            Case 2
                Kp = Kp_CaquotKerisel(FR, 0, 0, True, True)
                Kpdfr = Kp_CaquotKerisel(FR, DFR, 0, True, True)

                If MyWinst.WallIsInclined Then
                    Dim MyDM7 As New MOD_DM7_Calcs.DM72_Calculations
                    Kpdfr = MyDM7.Adjust_Kp_InclinedWall(Kpdfr, FR, Beta, True)
                End If

                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot Kerisel Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Caquot-Kerisel equation resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", Round(Kp, 3), " (zero surface inclination)")
                        MyXML.Add_SimpleEqual("K", "ph.Caquot", Round(Kpdfr, 3), " For zero surface inclination.")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp adjusted for beta wall " & Round(Beta * 180 / PI, 3) & "deg")
                    End If
                End If
            Case 4
                ' The EC7 variants take Beta directly instead of a later correction, while the
                ' reference Kp is evaluated with PI/2 in that position and zero friction.
                Kp = EC7_Kp(FR, 0, PI / 2, 0, True, True)
                Kpdfr = EC7_Kp(FR, 0, Beta, DFR, True, True)

                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 Analytical Method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 equation resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", Round(Kp, 3), " (zero surface inclination)")
                        ' Kpdfr is recomputed with the same arguments plus MyXML so the steps are
                        ' logged, and the result replaces the earlier value.
                        Kpdfr = EC7_Kp(FR, 0, Beta, DFR, True, True, MyXML)
                        MyXML.Add_SimpleEqual("K", "ph.EC7", Round(Kpdfr, 3), " ")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp considers beta wall " & Round(Beta * 180 / PI, 3) & "deg")
                    End If
                End If

            Case 5
                Kp = EC7_Kp_Orr(FR, 0, PI / 2, 0, True, True)
                Kpdfr = EC7_Kp_Orr(FR, 0, Beta, DFR, True, True)

                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7 Analytical Method, modified by Orr, 2017" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "Rankine resisting  Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & vbTab & "EC7.Orr equation resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", Round(Kp, 3), " (zero surface inclination)")
                        Kpdfr = EC7_Kp_Orr(FR, 0, Beta, DFR, True, True, MyXML)
                        MyXML.Add_SimpleEqual("K", "ph.EC7.Orr", Round(Kpdfr, 3), " ")
                        If MyWinst.WallIsInclined Then MyXML.Add_SimpleText("Kp considers beta wall " & Round(Beta * 180 / PI, 3) & "deg")
                    End If
                End If
            Case Else
                ' Rankine closed form, for example FR of 30 degrees gives sin 0.5 and Kp = 1.5/0.5
                ' = 3.
                Kp = (1 + Sin(FR)) / (1 - Sin(FR))

                Kpdfr = Coulomb_Kp(FR, 0, Beta, DFR, True, True, 0, 0)
                If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting passive method" & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Rankine resisting Kp= " & Round(Kp, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "Coulomb resisting Kp= " & Round(Kpdfr, 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("K", "p.Rankine", Round(Kp, 3), " (zero surface inclination)")
                        Coulomb_Kp(FR, 0, Beta, DFR, True, True, 0, 0, MyXML)
                    End If
                End If
        End Select

        ' Adhesion is a percentage turned into a fraction, for example 50 becomes 0.5; it stays 0
        ' when the flag is off or the value is not positive.
        If MyST.UseWallKpC Then
            If MyWinst.adhesionPerSu > 0 Then C_Factor_KpDfr_Phi = MyWinst.adhesionPerSu / 100
        End If
        ' Both stresses use the same vertical stress MySVE and cohesion, for example c = 10,
        ' factor 0, Kp = 4, Kpdfr = 9 and MySVE = 100 give 900 + 60 = 960 and 400 + 40 = 440.
        Sigma_With_AdhesionWA = Kpdfr * MySVE + 2 * SP.c(MyN) * Sqrt(Kpdfr * (1 + C_Factor_KpDfr_Phi))
        SVE_with_water = Kp * MySVE + 2 * SP.c(MyN) * Sqrt(Kp * (1 + C_Factor_KpDfr_Phi))

        ' The stress ratio, 960/440 ≈ 2.18 in that example, multiplies R and Sp; if the reference
        ' stress is not positive, such as when MySVE and c are both zero, the plain coefficient
        ' ratio Kpdfr/Kp is used instead.
        If SVE_with_water > 0 Then
            Dim Mfactor As Double
            Mfactor = Sigma_With_AdhesionWA / (SVE_with_water)
            SP.R(MyN) = R * Mfactor
            SP.Sp(MyN) = SpValue * Mfactor
        Else
            SP.R(MyN) = R * Kpdfr / Kp
            SP.Sp(MyN) = SpValue * Kpdfr / Kp
        End If
        'prints out only when the soil type changes

        If (SP.SoilIndex(MyN) <> iL Or i = MyW.Nd) = True Then
            ' Recording the printed soil index suppresses the header for following nodes in the
            ' same layer.
            iL = SP.SoilIndex(MyN)

            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Prorate passive pressures to account for wall friction (simplified approach):")
                ' The fraction shows the new R as the old R times the stress with friction over
                ' the stress without it, using the values computed above.
                MyXML.Add_FractionTwoByOneExtended(GREEK_Sigma, "h.passive.El(" & Round(MyW.EL(i), 3) & ")", GREEK_Sigma, "h.wedge", "", GREEK_Sigma, "p.h.with." & GREEK_DELTA, "", GREEK_Sigma, "p.h." & GREEK_DELTA & "=0", "", Round(SP.R(MyN), 3), MyI.UnitS, Round(R, 3), 1, 1, Round(Sigma_With_AdhesionWA, 3), 1, Round(SVE_with_water, 3))
            End If
        End If
    End Sub
    ''' <summary>
    ''' TEST: Divides a pressure result (in order to simulate a plot of soil resistance vs deformation)
    ''' </summary>
    Public Sub Resist_KpDIV(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByVal m As Double)
        ' MySide -1 rewrites the left springs and +1 the right springs; any other value leaves
        ' every spring unchanged.
        Dim i As Integer
        If MySide = -1 Then
            For i = 0 To MyW.Nd
                ' Only active springs change, for example m = 2 turns an Sp of 50 into an R of 25,
                ' while inactive springs keep their R.
                If MyW.SpLI(i).isActive(MyN) = True Then MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN) / m
                If MyW.SpLJ(i).isActive(MyN) = True Then MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN) / m
            Next i
            ' The J spring at the bottom node gets R = 0 after the loop whether or not it is
            ' active.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If

        If MySide = +1 Then
            For i = 0 To MyW.Nd
                If MyW.SpRI(i).isActive(MyN) = True Then MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN) / m
                If MyW.SpRJ(i).isActive(MyN) = True Then MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN) / m
            Next i
            ' The right side mirrors the left, so the bottom J spring on the right also ends with
            ' R = 0.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If

    End Sub

End Module
