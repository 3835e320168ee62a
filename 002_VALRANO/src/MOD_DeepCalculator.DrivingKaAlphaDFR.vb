Imports System.Math

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Computes the active horizontal pressure at each node from 0 to Nd on one wall side for stage
    ''' MyN. DR_Side = -1 runs the left side and 1 the right; any other value writes only the
    ''' heading and changes nothing. Each active contact point gets KaH from Coulomb, or from the 45
    ''' degree wedge ratio for purely cohesive soil under a sloping surface. KaH then gives sh' =
    ''' KaH x sv' - 2 c KaH^0.5, floored at 0. That result is written to both Sa and R of the point.
    ''' All angles are in radians.
    ''' </summary>
    Public Sub Drive_Ka_Alpha_DFR(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef DR_Side As Integer, ByRef ALPHArad As Double, _
            ByRef EQ_No As Integer, ByVal SetBtoVertical As Boolean, ByVal GetToHorizontal As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation)

        'DR_Side = -1 FOR LEFT AND 1 FOR RIGHT WALL SURFACE SIDE
        Dim i As Integer
        Dim R, SA, FR, dWall, KaH, B, Kp, intDp, intDa As Double
        Dim WIDTH_BS As Double = 1.0
        Dim i_Candidate As Integer
        Dim temp_soilIndex As Integer
        Dim Bpile As Double
        ' Upper bound of BL, used to clamp the wall angle index so nodes past the end of the array
        ' reuse the last entry.
        Dim low_Bi As Integer = MyW.BL.GetUpperBound(0)
        temp_soilIndex = -1


        'left wall side first
        MyXML.Add_SimpleText("Active earth pressure calculations For stage " & MyST.Name)


        '****************************************************************
        '              LEFT PRESCRIBED SHORE
        '****************************************************************


        If DR_Side = -1 Then
            MyXML.Add_SimpleText("Calculate active earth pressures On left wall side")

            ' Inclusive loop, so Nd + 1 nodes. EL, SvL, SpLI and SpLJ must all hold index Nd.
            For i = 0 To MyW.Nd

                '**********************************************************
                'single contact point at left

                Bpile = MyW.BL(min(i, low_Bi))
                Kp = 1

                'if vertical set to vertical profile wall to Ka to vertical
                If SetBtoVertical Then Bpile = 0.5 * PI

                'if get to horizontal set to horizontal profile set Ka back to horizontal
                If GetToHorizontal Then Kp = Math.Sin(Bpile)

                ' Inactive points are skipped and keep whatever Sa and R they already had for this
                ' stage.
                If MyW.SpLI(i).IsActive(MyN) Then
                    FR = MyW.SpLI(i).Fr(MyN)
                    R = MyW.SpLI(i).R(MyN)
                    SA = MyW.SpLI(i).Sa(MyN)

                    ' Wall friction is used only when the stage asks for it. Otherwise delta = 0
                    ' and Coulomb treats the wall as smooth.
                    If MyST.UseWallFRA = True Then
                        dWall = Return_ActiveWallFrictionDeltaRAD(Winst, FR)

                        Kp = Sin(Bpile - dWall)

                    Else
                        dWall = 0.0
                    End If

                    ' Only EQ_No = 0 computes Ka in this routine.
                    Select Case EQ_No


                        Case 0

                            ' Bpile is the wall angle. With SetBtoVertical it is PI/2, a vertical
                            ' wall.
                            KaH = MODsoils.Coulomb_Ka(MyW.SpLI(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal)
                            If temp_soilIndex <> MyW.SpLI(i).SoilIndex(MyN) Then
                                ' Angles are echoed in degrees, rounded to 2 places; for example
                                ' 0.5236 rad prints as 30.
                                tempECHO &= MySpaceS & "* COULOMB KaHorizontal(FR= " & Round(MyW.SpLI(i).Fr(MyN) * (180 / PI), 2) & "deg, Surface = " & Round(ALPHArad * (180 / PI), 2) & "deg, dWall = " & Round(dWall * (180 / PI), 2) & ", Bwall = " & Round(Bpile * (180 / PI), 2) & "deg)" & vbNewLine
                                tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                                ' SoilIndex must be a valid index into Soils, or the name lookup
                                ' fails.
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                ' Same arguments as above, but passing MyXML writes the derivation
                                ' to the report. The returned value is not needed because KaH
                                ' already holds it.
                                Dim dummy = MODsoils.Coulomb_Ka(MyW.SpLI(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal, MyXML)
                            End If
                        Case 1

                    End Select

                    'if the friction angle is zero and the surface is not horizontal then we can still consider a small sliding wedge at 45 degrees with the triangle area ratio
                    'consider the kah corresponding to a triangular reduction of areas as the pressure will be zero at surface
                    'Dim triangle area reduction = sliding plain at 45 degree/ sliding plane at (45 +alpha) degree
                    SA = 1.0
                    ' The exact zero test catches purely cohesive soil. Any non-zero slope,
                    ' including a negative one, replaces the Coulomb value. A horizontal surface
                    ' keeps the Coulomb KaH.
                    If MyW.SpLI(i).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        'reset to COULOMB Ka with triangular reduction of wall area because there is a surface affecting the wall at 45 degree wedge.
                        Dim temp_FR = PI / 4
                        ' KaH becomes the area ratio itself, not a Coulomb coefficient.
                        SA = TriangleAreaRatioWithBhorizontal(temp_FR, ALPHArad)
                        KaH = SA
                        If temp_soilIndex <> MyW.SpLI(i).SoilIndex(MyN) Then
                            tempECHO &= MySpaceS & "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." & vbNewLine
                            tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Round(KaH, 3), " ")
                        End If
                    End If

                    ' Cohesion lowers the pressure and the result is floored at 0, so no tension
                    ' acts on the wall. Example: sv' = 100, KaH = 0.333, c = 10 gives 33.3 - 2 x
                    ' 10 x 0.577 = 21.75. With sv' = 20 the result would be 6.67 - 11.55 < 0, so
                    ' it becomes 0.
                    R = Math.Max(MyW.SvL(i, MyN) * KaH - 2.0 * MyW.SpLI(i).c(MyN) * Sqrt(KaH), 0)
                    ' Also reports at the last node, so the pressure at the bottom always appears
                    ' in the text.
                    If temp_soilIndex <> MyW.SpLI(i).SoilIndex(MyN) Or i = MyW.Nd Then
                        tempECHO &= MySpaceS & "* Active pressures at EL= " & Round(MyW.EL(i), 3) & MyI.UnitL & ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " & vbNewLine
                        tempECHO &= MySpaceS & "*           sh'active= " & Round(MyW.SvL(i, MyN), 3) & MyI.UnitS & " x " & Round(KaH, 3) & " - 2 x " & Round(MyW.SpLI(i).c(MyN), 3) & MyI.UnitS & " x (" & Round(KaH, 3) & ")^0.5 = " & Round(R, 3) & MyI.UnitS & vbNewLine
                        ' The tracker is updated here, after both the Ka sample and the pressure
                        ' lines. Both are therefore written for the same point when the soil
                        ' changes.
                        temp_soilIndex = MyW.SpLI(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Calculate active pressures at El. " & Round(MyW.EL(i), 3) & MyI.UnitL)
                        MyXML.Add_SimpleEqual("c", "", Round(MyW.SpLI(i).c(MyN), 3), MyI.UnitS & " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Round(MyW.SvL(i, MyN), 3), MyI.UnitS & " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Round(R, 3), MyI.UnitS)

                    End If

                    If R > 300 Then
                        R = R
                    End If

                    ' Sa and R both end up holding the active pressure for this stage.
                    MyW.SpLI(i).Sa(MyN) = R
                    MyW.SpLI(i).R(MyN) = R

                End If

                If MyW.SpLJ(i).IsActive(MyN) Then
                    FR = MyW.SpLJ(i).Fr(MyN)
                    R = MyW.SpLJ(i).R(MyN)
                    SA = MyW.SpLJ(i).Sa(MyN)
                    If MyST.UseWallFRA = True Then
                        dWall = Return_ActiveWallFrictionDeltaRAD(Winst, FR)


                    Else
                        dWall = 0.0
                    End If

                    Select Case EQ_No

                        Case 0

                            KaH = MODsoils.Coulomb_Ka(MyW.SpLJ(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal)


                            If temp_soilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                                tempECHO &= MySpaceS & "* COULOMB KaHorizontal(FR= " & Round(MyW.SpLJ(i).Fr(MyN) * (180 / PI), 2) & "deg, Surface= " & Round(ALPHArad * (180 / PI), 2) & "deg, dWall= " & Round(dWall * (180 / PI), 2) & ", Bwall= " & Round(Bpile * (180 / PI), 2) & "deg)" & vbNewLine
                                tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                Dim dummy = MODsoils.Coulomb_Ka(MyW.SpLJ(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal, MyXML)
                            End If
                        Case 1

                    End Select

                    'if the friction angle is zero and the surface is not horizontal then we can still consider a small sliding wedge at 45 degrees with the triangle area ratio
                    'consider the kah corresponding to a triangular reduction of areas as the pressure will be zero at surface
                    'Dim triangle area reduction = sliding plain at 45 degree/ sliding plane at (45 +alpha) degree

                    If MyW.SpLJ(i).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        'reset to COULOMB Ka with triangular reduction of wall area because there is a surface affecting the wall at 45 degree wedge.
                        Dim temp_FR = PI / 4
                        SA = TriangleAreaRatioWithBhorizontal(temp_FR, ALPHArad)
                        KaH = SA
                        If temp_soilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                            tempECHO &= MySpaceS & "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." & vbNewLine
                            tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Round(KaH, 3), " ")
                        End If
                    End If

                    R = Math.Max(MyW.SvL(i, MyN) * KaH - 2.0 * MyW.SpLJ(i).c(MyN) * Sqrt(KaH), 0)
                    If temp_soilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                        tempECHO &= MySpaceS & "* Active pressures at EL= " & Round(MyW.EL(i), 3) & MyI.UnitL & ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " & vbNewLine
                        tempECHO &= MySpaceS & "*           sh'active= " & Round(MyW.SvL(i, MyN), 3) & MyI.UnitS & " x " & Round(KaH, 3) & " - 2 x " & Round(MyW.SpLJ(i).c(MyN), 3) & MyI.UnitS & " x (" & Round(KaH, 3) & ")^0.5 = " & Round(R, 3) & MyI.UnitS & vbNewLine
                        temp_soilIndex = MyW.SpLJ(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Calculate active pressures at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(temp_soilIndex).Name)
                        MyXML.Add_SimpleEqual("c", "", Round(MyW.SpLJ(i).c(MyN), 3), MyI.UnitS & " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Round(MyW.SvL(i, MyN), 3), MyI.UnitS & " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Round(R, 3), MyI.UnitS)

                    End If

                    ' Both fields hold the active pressure of the J point.
                    MyW.SpLJ(i).Sa(MyN) = R
                    MyW.SpLJ(i).R(MyN) = R


                End If


            Next

            ' After the loop, R of the J point at the bottom node is zeroed whether or not it was
            ' active. Its Sa keeps the computed value.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0
        End If


        '****************************************************************
        '              RIGHT PRESCRIBED SHORE
        '****************************************************************

        If DR_Side = 1 Then
            ' Mirrors the left side, using BR for the wall angle and SvR for the vertical stress.
            ' The soil tracker carries over from the heading state, and only one side runs per
            ' call.
            MyXML.Add_SimpleText("Calculate active earth pressures on right wall side")
            ' Inclusive loop; SvR, SpRI and SpRJ must hold index Nd.
            For i = 0 To MyW.Nd

                'single contact point
                Bpile = MyW.BR(min(i, low_Bi))
                Kp = 1


                'if vertical set to vertical profile wall to Ka to vertical
                If SetBtoVertical Then Bpile = 0.5 * PI

                'if get to horizontal set to horizontal profile set Ka back to horizontal
                If GetToHorizontal Then Kp = Math.Sin(Bpile)


                ' Inactive points keep their existing Sa and R.
                If MyW.SpRI(i).IsActive(MyN) Then
                    FR = MyW.SpRI(i).Fr(MyN)
                    R = MyW.SpRI(i).R(MyN)
                    SA = MyW.SpRI(i).Sa(MyN)
                    If MyST.UseWallFRA = True Then
                        ' Friction delta from the wall instance and this point's friction angle.
                        ' It is zero when the stage flag is off.
                        dWall = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        Kp = Sin(Bpile - dWall)

                    Else
                        dWall = 0.0
                    End If


                    Select Case EQ_No


                        Case 0

                            KaH = MODsoils.Coulomb_Ka(MyW.SpRI(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal)

                            KaH = MODsoils.Coulomb_Ka(MyW.SpRI(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal)

                            If temp_soilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                                tempECHO &= MySpaceS & "* COULOMB KaHorizontal(FR= " & Round(MyW.SpRI(i).Fr(MyN) * (180 / PI), 2) & "deg, Surface= " & Round(ALPHArad * (180 / PI), 2) & "deg, dWall= " & Round(dWall * (180 / PI), 2) & ", Bwall= " & Round(Bpile * (180 / PI), 2) & "deg)" & vbNewLine
                                tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                Dim dummy = MODsoils.Coulomb_Ka(MyW.SpRI(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal, MyXML)
                            End If
                        Case 1

                    End Select

                    'if the friction angle is zero and the surface is not horizontal then we can still consider a small sliding wedge at 45 degrees with the triangle area ratio
                    'consider the kah corresponding to a triangular reduction of areas as the pressure will be zero at surface
                    'Dim triangle area reduction = sliding plain at 45 degree/ sliding plane at (45 +alpha) degree
                    If MyW.SpRI(i).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        'reset to COULOMB Ka with triangular reduction of wall area because there is a surface affecting the wall at 45 degree wedge.
                        Dim temp_FR = PI / 4
                        ' Cohesive soil with a sloping surface: KaH is the 45 degree wedge area
                        ' ratio.
                        SA = TriangleAreaRatioWithBhorizontal(temp_FR, ALPHArad)
                        KaH = SA
                        If temp_soilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                            tempECHO &= MySpaceS & "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." & vbNewLine
                            tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Round(KaH, 3), " ")
                        End If
                    End If

                    ' Floored at 0; uses the right side vertical stress.
                    R = Math.Max(MyW.SvR(i, MyN) * KaH - 2.0 * MyW.SpRI(i).c(MyN) * Sqrt(KaH), 0)
                    ' Text is written only when the soil index changes from the last one reported.
                    If temp_soilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                        tempECHO &= MySpaceS & "* Active pressures at EL= " & Round(MyW.EL(i), 3) & MyI.UnitL & ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " & vbNewLine
                        tempECHO &= MySpaceS & "*           sh'active= " & Round(MyW.SvR(i, MyN), 3) & MyI.UnitS & " x " & Round(KaH, 3) & " - 2 x " & Round(MyW.SpRI(i).c(MyN), 3) & MyI.UnitS & " x (" & Round(KaH, 3) & ")^0.5 = " & Round(R, 3) & MyI.UnitS & vbNewLine
                        temp_soilIndex = MyW.SpRI(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Calculate active pressures at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(temp_soilIndex).Name)
                        MyXML.Add_SimpleEqual("c", "", Round(MyW.SpRI(i).c(MyN), 3), MyI.UnitS & " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Round(MyW.SvR(i, MyN), 3), MyI.UnitS & " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Round(R, 3), MyI.UnitS)

                    End If

                    ' Sa and R both receive the active pressure.
                    MyW.SpRI(i).Sa(MyN) = R
                    MyW.SpRI(i).R(MyN) = R


                End If

                If MyW.SpRJ(i).IsActive(MyN) Then
                    FR = MyW.SpRJ(i).Fr(MyN)
                    R = MyW.SpRJ(i).R(MyN)
                    SA = MyW.SpRJ(i).Sa(MyN)
                    If MyST.UseWallFRA = True Then
                        dWall = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        Kp = Sin(Bpile - dWall)

                    Else
                        dWall = 0.0
                    End If


                    Select Case EQ_No


                        Case 0

                            ' Coulomb KaH with this point's own friction angle.
                            KaH = MODsoils.Coulomb_Ka(MyW.SpRJ(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal)

                            If temp_soilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                                tempECHO &= MySpaceS & "* COULOMB KaHorizontal(FR= " & Round(MyW.SpRJ(i).Fr(MyN) * (180 / PI), 2) & "deg, Surface= " & Round(ALPHArad * (180 / PI), 2) & "deg, dWall= " & Round(dWall * (180 / PI), 2) & ", Bwall= " & Round(Bpile * (180 / PI), 2) & "deg)" & vbNewLine
                                tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                Dim dummy = MODsoils.Coulomb_Ka(MyW.SpRJ(i).Fr(MyN), Bpile, ALPHArad, dWall, True, GetToHorizontal, MyXML)
                            End If
                        Case 1

                    End Select

                    'if the friction angle is zero and the surface is not horizontal then we can still consider a small sliding wedge at 45 degrees with the triangle area ratio
                    'consider the kah corresponding to a triangular reduction of areas as the pressure will be zero at surface
                    'Dim triangle area reduction = sliding plain at 45 degree/ sliding plane at (45 +alpha) degree
                    If MyW.SpRJ(i).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        'reset to COULOMB Ka with triangular reduction of wall area because there is a surface affecting the wall at 45 degree wedge.
                        Dim temp_FR = PI / 4
                        ' Same wedge ratio replacement as the other points.
                        SA = TriangleAreaRatioWithBhorizontal(temp_FR, ALPHArad)
                        KaH = SA
                        If temp_soilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                            tempECHO &= MySpaceS & "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." & vbNewLine
                            tempECHO &= MySpaceS & "*         KaHorizontal = " & Round(KaH, 3) & vbNewLine
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Round(KaH, 3), " ")
                        End If
                    End If

                    ' Same floored expression, using the right side vertical stress.
                    R = Math.Max(MyW.SvR(i, MyN) * KaH - 2.0 * MyW.SpRJ(i).c(MyN) * Sqrt(KaH), 0)
                    If temp_soilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                        tempECHO &= MySpaceS & "* Active pressures at EL= " & Round(MyW.EL(i), 3) & MyI.UnitL & ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " & vbNewLine
                        tempECHO &= MySpaceS & "*           sh'active= " & Round(MyW.SvR(i, MyN), 3) & MyI.UnitS & " x " & Round(KaH, 3) & " - 2 x " & Round(MyW.SpRJ(i).c(MyN), 3) & MyI.UnitS & " x (" & Round(KaH, 3) & ")^0.5 = " & Round(R, 3) & MyI.UnitS & vbNewLine
                        temp_soilIndex = MyW.SpRJ(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Calculate active pressures at El. " & Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(temp_soilIndex).Name)
                        MyXML.Add_SimpleEqual("c", "", Round(MyW.SpRJ(i).c(MyN), 3), MyI.UnitS & " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Round(MyW.SvR(i, MyN), 3), MyI.UnitS & " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Round(R, 3), MyI.UnitS)

                    End If

                    ' Both fields hold the active pressure of the right J point.
                    MyW.SpRJ(i).Sa(MyN) = R
                    MyW.SpRJ(i).R(MyN) = R


                End If

            Next

            ' R of the bottom right J point is zeroed after the loop, while its Sa keeps the
            ' computed value.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0

        End If

    End Sub


End Module
