' Recomputes the driving-side earth-pressure springs of a wall for calculation step MyN, in two
' ways. The first routine rescales the existing spring values Sa and R by the ratio of a
' horizontal Coulomb coefficient to the Rankine coefficient and adds a cohesion term. The Coulomb
' coefficient accounts for wall inclination and, optionally, wall friction, whose angle comes from
' the helper that reads the wall instance settings. The two-step routines instead overwrite R with
' constant pressures proportional to excavation depth H, switching value at the water table or at
' a user depth. All routines mutate the ByRef WallResults at index MyN and append an explanation
' to tempECHO, and the two-step routines also add it to the XML result.
Imports VALRANO.MODsoils
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MODwater
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_XmlResults
Imports VALRANO.Mod_Math
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Walks the nodes on the driving side. DR_Side = +1 uses the right arrays (BR, SpRI, SpRJ) and
    ''' -1 uses the left ones (BL, SpLI, SpLJ); any other value leaves everything unchanged. For
    ''' each active spring with positive soil friction, Sa becomes max(Sa*h_ka/ka_rank + deltaR, 0),
    ''' and R is scaled by the same ratio. The results are written back at index MyN, so calling
    ''' this twice on the same step compounds the scaling.
    ''' </summary>
    Public Sub Drive_ReCALC_WallFriction_With_Bwall(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef SetBtoVertical As Boolean, ByRef GetToHorizontal As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Winst As WallInstance, ByRef Soils() As Soil)

        Dim i As Integer
        Dim B As Double
        Dim ka_rank As Double
        Dim ka_coul_no_B As Double
        Dim ka_coul_with_B As Double
        Dim h_ka As Double
        Dim deltaR As Double

        Dim MyFr As Double
        Dim MyDFr As Double
        Dim MyR As Double
        Dim MyS As Double

        Dim kh As Double

        Dim MyOLD As Integer
        MyOLD = -1

        If DR_Side = +1 Then
            For i = 0 To MyW.Nd

                ' B is the wall inclination at node i in radians, and kh is the factor that turns
                ' the Coulomb coefficient into its horizontal part. kh stays 1 unless one of the
                ' flags below, or wall friction, changes it.
                B = MyW.BR(i)
                kh = 1.0#
                ' SetBtoVertical forces B to 90 degrees, so sin(B) = 1 and the inclined Coulomb
                ' formula reduces to the vertical-wall case.
                If SetBtoVertical Then B = 1.5707963267948966#
                If GetToHorizontal Then kh = Math.Sin(B)

                ' Springs that are inactive at this step, or that have zero or negative friction
                ' (purely cohesive layers), are left untouched, and they print nothing.
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).Fr(MyN) > 0 Then
                        MyFr = MyW.SpRI(i).Fr(MyN)
                        MyR = MyW.SpRI(i).R(MyN)
                        MyS = MyW.SpRI(i).Sa(MyN)
                        ' With wall friction on, kh = sin(B - delta) replaces whatever
                        ' GetToHorizontal chose, even when that flag is False. For example, B = 90
                        ' and delta = 20 degrees give kh = sin(70) = 0.940.
                        If MyST.UseWallFRA Then
                            MyDFr = Return_ActiveWallFrictionDeltaRAD(Winst, MyFr)
                            kh = Math.Sin(B - MyDFr)
                        Else
                            MyDFr = 0
                        End If

                        ' Worked case: FR = 30 degrees gives sin = 0.5, so ka_rank = 0.5/1.5 =
                        ' 0.333. For a vertical wall with no wall friction, both Coulomb values
                        ' also equal 0.333 and kh = 1, so h_ka/ka_rank = 1 and deltaR = 0, which
                        ' leaves Sa and R unchanged.
                        ka_rank = (1 - Math.Sin(MyFr)) / (1 + Math.Sin(MyFr))
                        ' ka_coul_no_B is computed only for the echo report and does not enter Sa
                        ' or R.
                        ka_coul_no_B = Math.Cos(MyFr) * (Math.Cos(MyFr)) / ((Math.Cos(MyDFr)) * ((1 + Math.Sqrt(Math.Sin(MyDFr + MyFr) * Math.Sin(MyFr) / Math.Cos(MyDFr))) ^ 2))
                        ' Coulomb coefficient with wall inclination B, surface inclination 0 and
                        ' wall friction MyDFr, taken from the shared Coulomb_Ka routine.
                        ka_coul_with_B = Coulomb_Ka(MyFr, B, 0.0#, MyDFr, True, False)
                        h_ka = ka_coul_with_B * kh
                        ' Cohesion correction, in the same units as c. Example: h_ka = 0.25,
                        ' ka_rank = 0.333 and c = 10 give 2*10*(0.25/0.577 - 0.5) = -1.34, which
                        ' lowers Sa.
                        deltaR = 2 * MyW.SpRI(i).c(MyN) * (h_ka / Math.Sqrt(ka_rank) - Math.Sqrt(h_ka))

                        ' The Max clamp keeps the driving pressure from going negative when the
                        ' cohesion term outweighs the frictional part.
                        MyW.SpRI(i).Sa(MyN) = Math.Max((MyS * h_ka / ka_rank) + deltaR, 0.0#)
                        ' When the old Sa is zero, the ratio newSa/oldSa cannot be formed, so R is
                        ' scaled by the coefficient ratio alone. Otherwise R follows exactly the
                        ' same relative change as Sa, including the cohesion term and the clamp.
                        If MyS = 0 Then
                            MyW.SpRI(i).R(MyN) = MyR * h_ka / ka_rank
                        Else
                            MyW.SpRI(i).R(MyN) = MyR * MyW.SpRI(i).Sa(MyN) / MyS
                        End If

                        ' Writes the coefficients of the current spring to the echo, in degrees
                        ' and rounded, only when its soil differs from the one printed last.
                        If MyOLD <> MyW.SpRI(i).SoilIndex(MyN) Then
                            tempECHO = tempECHO & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(MyFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(MyDFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(ka_rank, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(ka_coul_no_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(ka_coul_with_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round(180 * B / Math.PI, 3) & " deg" & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(h_ka, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(deltaR, 3) & vbNewLine
                            MyOLD = MyW.SpRI(i).SoilIndex(MyN)
                        End If
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then
                        MyFr = MyW.SpRJ(i).Fr(MyN)
                        MyR = MyW.SpRJ(i).R(MyN)
                        MyS = MyW.SpRJ(i).Sa(MyN)
                        If MyST.UseWallFRA Then
                            MyDFr = Return_ActiveWallFrictionDeltaRAD(Winst, MyFr)
                            kh = Math.Sin(B - MyDFr)
                        Else
                            MyDFr = 0
                        End If
                        ka_rank = (1 - Math.Sin(MyFr)) / (1 + Math.Sin(MyFr))
                        ka_coul_no_B = Math.Cos(MyFr) * (Math.Cos(MyFr)) / ((Math.Cos(MyDFr)) * ((1 + Math.Sqrt(Math.Sin(MyDFr + MyFr) * Math.Sin(MyFr) / Math.Cos(MyDFr))) ^ 2))
                        ' Written out inline rather than through Coulomb_Ka. It is the echoed
                        ' formula with surface inclination aSUR = 0: sin(B+FR)^2 / (sin(B)^2 *
                        ' sin(B-DFR) * (1 + sqrt(sin(FR+DFR)*sin(FR) / (sin(B-DFR)*sin(B))))^2).
                        ka_coul_with_B = Math.Sin(B + MyFr) * Math.Sin(B + MyFr) / (Math.Sin(B) * Math.Sin(B) * Math.Sin(B - MyDFr) * (1 + Math.Sqrt(Math.Sin(MyFr + MyDFr) * Math.Sin(MyFr) / (Math.Sin(B - MyDFr) * Math.Sin(B)))) ^ 2)
                        h_ka = ka_coul_with_B * kh
                        deltaR = 2 * MyW.SpRJ(i).c(MyN) * (h_ka / Math.Sqrt(ka_rank) - Math.Sqrt(h_ka))
                        MyW.SpRJ(i).Sa(MyN) = Math.Max((MyS * h_ka / ka_rank) + deltaR, 0.0#)
                        If MyS = 0 Then
                            MyW.SpRJ(i).R(MyN) = MyR * h_ka / ka_rank
                        Else
                            MyW.SpRJ(i).R(MyN) = MyR * MyW.SpRJ(i).Sa(MyN) / MyS
                        End If


                        If MyOLD <> MyW.SpRJ(i).SoilIndex(MyN) Then
                            tempECHO = tempECHO & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(MyFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(MyDFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(ka_rank, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(ka_coul_no_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination,  wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR))))= " & Math.Round(ka_coul_with_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclination Angle B = " & Math.Round(180 * B / Math.PI, 3) & " deg" & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(h_ka, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(deltaR, 3) & vbNewLine
                            MyOLD = MyW.SpRJ(i).SoilIndex(MyN)
                        End If

                    End If
                End If

            Next

        End If


        ' The left side mirrors the right side, using BL as the wall angle and the SpLI/SpLJ
        ' springs. MyOLD carries over, but only one side runs per call.
        If DR_Side = -1 Then
            For i = 0 To MyW.Nd

                B = MyW.BL(i)
                kh = 1.0#
                If SetBtoVertical Then B = 1.5707963267948966#
                If GetToHorizontal Then kh = Math.Sin(B)

                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).Fr(MyN) > 0 Then
                        MyFr = MyW.SpLI(i).Fr(MyN)
                        MyR = MyW.SpLI(i).R(MyN)
                        MyS = MyW.SpLI(i).Sa(MyN)
                        If MyST.UseWallFRA Then
                            MyDFr = Return_ActiveWallFrictionDeltaRAD(Winst, MyFr)
                            kh = Math.Sin(B - MyDFr)
                        Else
                            MyDFr = 0
                        End If


                        ka_rank = (1 - Math.Sin(MyFr)) / (1 + Math.Sin(MyFr))
                        ka_coul_no_B = Math.Cos(MyFr) * (Math.Cos(MyFr)) / ((Math.Cos(MyDFr)) * ((1 + Math.Sqrt(Math.Sin(MyDFr + MyFr) * Math.Sin(MyFr) / Math.Cos(MyDFr))) ^ 2))
                        ka_coul_with_B = Coulomb_Ka(MyFr, B, 0.0#, MyDFr, True, False)
                        h_ka = ka_coul_with_B * kh
                        deltaR = 2 * MyW.SpLI(i).c(MyN) * (h_ka / Math.Sqrt(ka_rank) - Math.Sqrt(h_ka))
                        MyW.SpLI(i).Sa(MyN) = Math.Max((MyS * h_ka / ka_rank) + deltaR, 0.0#)
                        If MyS = 0 Then
                            MyW.SpLI(i).R(MyN) = MyR * h_ka / ka_rank
                        Else
                            MyW.SpLI(i).R(MyN) = MyR * MyW.SpLI(i).Sa(MyN) / MyS
                        End If

                        If MyOLD <> MyW.SpLI(i).SoilIndex(MyN) Then
                            tempECHO = tempECHO & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(MyFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(MyDFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(ka_rank, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(ka_coul_no_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(ka_coul_with_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round(180 * B / Math.PI, 3) & " deg" & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(h_ka, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(deltaR, 3) & vbNewLine
                            MyOLD = MyW.SpLI(i).SoilIndex(MyN)
                        End If
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        MyFr = MyW.SpLJ(i).Fr(MyN)
                        MyR = MyW.SpLJ(i).R(MyN)
                        MyS = MyW.SpLJ(i).Sa(MyN)
                        If MyST.UseWallFRA Then
                            MyDFr = Return_ActiveWallFrictionDeltaRAD(Winst, MyFr)
                            kh = Math.Sin(B - MyDFr)
                        Else
                            MyDFr = 0
                        End If
                        ka_rank = (1 - Math.Sin(MyFr)) / (1 + Math.Sin(MyFr))
                        ka_coul_no_B = Math.Cos(MyFr) * (Math.Cos(MyFr)) / ((Math.Cos(MyDFr)) * ((1 + Math.Sqrt(Math.Sin(MyDFr + MyFr) * Math.Sin(MyFr) / Math.Cos(MyDFr))) ^ 2))
                        ka_coul_with_B = Coulomb_Ka(MyFr, B, 0.0#, MyDFr, True, False)
                        h_ka = ka_coul_with_B * kh
                        deltaR = 2 * MyW.SpLJ(i).c(MyN) * (h_ka / Math.Sqrt(ka_rank) - Math.Sqrt(h_ka))
                        MyW.SpLJ(i).Sa(MyN) = Math.Max((MyS * h_ka / ka_rank) + deltaR, 0.0#)
                        If MyS = 0 Then
                            MyW.SpLJ(i).R(MyN) = MyR * h_ka / ka_rank
                        Else
                            MyW.SpLJ(i).R(MyN) = MyR * MyW.SpLJ(i).Sa(MyN) / MyS
                        End If


                        If MyOLD <> MyW.SpLJ(i).SoilIndex(MyN) Then
                            tempECHO = tempECHO & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(MyFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(MyDFr * 180.0# / Math.PI, 2) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(ka_rank, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(ka_coul_no_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(ka_coul_with_B, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round(180 * B / Math.PI, 3) & " deg" & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(h_ka, 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(deltaR, 3) & vbNewLine
                            MyOLD = MyW.SpLJ(i).SoilIndex(MyN)
                        End If
                    End If
                End If


            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns the wall-friction angle delta in radians for the active side. DFrictionType 1 treats
    ''' the setting as a percentage of FR, which is already in radians: 50 with FR = 0.5236 gives
    ''' 0.2618, or 15 degrees. Type 2 converts degrees to radians: 20 gives 0.349.
    ''' </summary>
    Public Function Return_ActiveWallFrictionDeltaRAD(ByRef MyW As WallInstance, ByRef FR As Double) As Double

        ' When the option is set, separate active-side settings (DFR_AP, DFR_A) replace the
        ' general ones (DFRP, DFR).
        If MyW.OptUseDifferentActiveDelta Then
            Select Case MyW.DFrictionType
                Case 0 : Return 0
                Case 1 : Return MyW.DFR_AP * FR / 100
                Case 2 : Return MyW.DFR_A * Math.PI / 180
            End Select
        Else
            Select Case MyW.DFrictionType
                Case 0 : Return 0
                Case 1 : Return MyW.DFRP * FR / 100
                Case 2 : Return MyW.DFR * Math.PI / 180
            End Select
        End If

        ' Reached for any DFrictionType other than 0, 1 or 2, which means no wall friction.
        Return 0

    End Function


    ''' <summary>
    ''' Replaces the R values of the driving springs with a rectangular diagram of two levels: RM1*H
    ''' above the water elevation at the wall and RM2*H below it. All nodes at or above the surface
    ''' node iSur get zero.
    ''' </summary>
    Public Sub Drive_TwoStep(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef H As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)

        ' Skappa and SkappaL are pressures, so RM1 and RM2 carry pressure per unit length. For
        ' example, RM1 = 2.6 and H = 10 give 26.
        Dim Skappa As Double = ST.Drive_TwoStep_RM1 * H
        Dim SkappaL As Double = ST.Drive_TwoStep_RM2 * H
        tempECHO = tempECHO & MySpaceS & "* Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram." & vbNewLine
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures above water set to s1 = RM1 x H = " & Math.Round(ST.Drive_TwoStep_RM1, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(Skappa, 4) & vbNewLine
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures below water set to s1 = RM2 x H = " & Math.Round(ST.Drive_TwoStep_RM2, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(SkappaL, 4) & vbNewLine


        With MyXML
            .Add_SimpleText("Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram.")
            .Add_SimpleEqual("Excavation depth H", "excavation", CStr(Math.Round(H, 3)), MyI.UnitL)
            .Add_TwoParameterMultiply("Earth pressure above water table " & GREEK_Sigma, "h.1", CStr(Math.Round(ST.Drive_TwoStep_RM1, 5)), "", "H", "excavation", CStr(Math.Round(Skappa, 4)), MyI.UnitS)
            .Add_TwoParameterMultiply("Earth pressure below water table " & GREEK_Sigma, "h.2", CStr(Math.Round(ST.Drive_TwoStep_RM2, 5)), "", "H", "excavation", CStr(Math.Round(SkappaL, 4)), MyI.UnitS)
        End With

        Dim i As Integer
        Dim waterELleft As Double
        Dim waterELright As Double
        Dim waterELdriving As Double
        ' waterELleft is used for the left side and waterELright for the right side, both taken at the wall
        ' position MyW.x.
        ST.GetLeftRightWaterElev(waterELleft, waterELright, MyW.x)

        ' DR_Side = -1 drives from the left. Every other value takes the Else branch and uses the
        ' right side.
        If DR_Side = -1 Then
            waterELdriving = waterELleft

            ' Clears R from the top node down to and including the surface node, so nothing above
            ' the ground acts on the wall.
            For i = 0 To MyW.iSur(MyN)
                MyW.SpLI(i).R(MyN) = 0
                MyW.SpLJ(i).R(MyN) = 0
            Next


            For i = MyW.iSur(MyN) To MyW.Nd

                If MyW.EL(i) > waterELdriving Then
                    MyW.SpLI(i).R(MyN) = Skappa
                    MyW.SpLJ(i).R(MyN) = Skappa
                End If
                If MyW.EL(i) = waterELdriving Then
                    MyW.SpLI(i).R(MyN) = Skappa
                    MyW.SpLJ(i).R(MyN) = SkappaL
                End If
                If MyW.EL(i) < waterELdriving Then
                    MyW.SpLI(i).R(MyN) = SkappaL
                    MyW.SpLJ(i).R(MyN) = SkappaL
                End If
            Next

            MyW.SpLI(MyW.iSur(MyN)).R(MyN) = 0
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        Else
            ' The right side follows the same steps with the right-side water elevation and the
            ' SpRI/SpRJ springs.
            waterELdriving = waterELright

            For i = 0 To MyW.iSur(MyN)
                MyW.SpRI(i).R(MyN) = 0
                MyW.SpRJ(i).R(MyN) = 0
            Next


            For i = MyW.iSur(MyN) To MyW.Nd

                If MyW.EL(i) > waterELdriving Then
                    MyW.SpRI(i).R(MyN) = Skappa
                    MyW.SpRJ(i).R(MyN) = Skappa
                End If
                If MyW.EL(i) = waterELdriving Then
                    MyW.SpRI(i).R(MyN) = Skappa
                    MyW.SpRJ(i).R(MyN) = SkappaL
                End If
                If MyW.EL(i) < waterELdriving Then
                    MyW.SpRI(i).R(MyN) = SkappaL
                    MyW.SpRJ(i).R(MyN) = SkappaL
                End If
            Next

            MyW.SpRI(MyW.iSur(MyN)).R(MyN) = 0
            MyW.SpRJ(MyW.Nd).R(MyN) = 0

        End If


    End Sub


    ''' <summary>
    ''' Same two-level diagram, but the switch lies at a depth DEP below the ground surface of the
    ''' driving side, given as a percentage of H, rather than at the water table.
    ''' </summary>
    Public Sub Drive_TwoStepUser(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef H As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)


        Dim Skappa As Double = ST.Drive_TwoStep_RM1 * H
        Dim SkappaL As Double = ST.Drive_TwoStep_RM2 * H
        ' DEP is a percentage of H. For example, H = 8 and PERCENT = 25 give DEP = 2, so with the
        ' surface at elevation 100 the step falls at elevation 98.
        Dim DEP As Double = H * ST.Drive_TwoStep_PERCENT / 100

        tempECHO = tempECHO & MySpaceS & "* Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram." & vbNewLine
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures set to s1 = RM1 x H = " & Math.Round(ST.Drive_TwoStep_RM1, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(Skappa, 4) & vbNewLine
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures below depth " & Math.Round(DEP, 3) & " set to s1 = RM2 x H = " & Math.Round(ST.Drive_TwoStep_RM2, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(SkappaL, 4) & vbNewLine

        With MyXML
            .Add_SimpleText("Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram.")
            .Add_SimpleEqual("Excavation depth H", "excavation", CStr(Math.Round(H, 3)), MyI.UnitL)
            .Add_TwoParameterMultiply("Earth pressure above " & Math.Round(DEP, 3) & " depth " & GREEK_Sigma, "h.1", CStr(Math.Round(ST.Drive_TwoStep_RM1, 5)), "", "H", "excavation", CStr(Math.Round(Skappa, 4)), MyI.UnitS)
            .Add_TwoParameterMultiply("Earth pressure below " & Math.Round(DEP, 3) & " depth " & GREEK_Sigma, "h.2", CStr(Math.Round(ST.Drive_TwoStep_RM2, 5)), "", "H", "excavation", CStr(Math.Round(SkappaL, 4)), MyI.UnitS)
        End With

        Dim i As Integer
        Dim GWdep As Double


        If DR_Side = -1 Then
            ' GWdep is an elevation despite its name. The surface elevation is taken from the
            ' stage, not from a wall node.
            GWdep = ST.GetSurfaceELleft - DEP

            For i = 0 To MyW.iSur(MyN)
                MyW.SpLI(i).R(MyN) = 0
                MyW.SpLJ(i).R(MyN) = 0
            Next


            For i = MyW.iSur(MyN) To MyW.Nd

                If MyW.EL(i) > GWdep Then
                    MyW.SpLI(i).R(MyN) = Skappa
                    MyW.SpLJ(i).R(MyN) = Skappa
                End If
                If MyW.EL(i) = GWdep Then
                    MyW.SpLI(i).R(MyN) = Skappa
                    MyW.SpLJ(i).R(MyN) = SkappaL
                End If
                If MyW.EL(i) < GWdep Then
                    MyW.SpLI(i).R(MyN) = SkappaL
                    MyW.SpLJ(i).R(MyN) = SkappaL
                End If
            Next

            MyW.SpLI(MyW.iSur(MyN)).R(MyN) = 0
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        Else

            ' The right side uses the right-hand surface elevation and the SpRI/SpRJ springs, with
            ' otherwise identical steps.
            GWdep = ST.GetSurfaceELright - DEP

            For i = 0 To MyW.iSur(MyN)
                MyW.SpRI(i).R(MyN) = 0
                MyW.SpRJ(i).R(MyN) = 0
            Next


            For i = MyW.iSur(MyN) To MyW.Nd

                If MyW.EL(i) > GWdep Then
                    MyW.SpRI(i).R(MyN) = Skappa
                    MyW.SpRJ(i).R(MyN) = Skappa
                End If
                If MyW.EL(i) = GWdep Then
                    MyW.SpRI(i).R(MyN) = Skappa
                    MyW.SpRJ(i).R(MyN) = SkappaL
                End If
                If MyW.EL(i) < GWdep Then
                    MyW.SpRI(i).R(MyN) = SkappaL
                    MyW.SpRJ(i).R(MyN) = SkappaL
                End If
            Next

            MyW.SpRI(MyW.iSur(MyN)).R(MyN) = 0
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If

    End Sub

End Module
