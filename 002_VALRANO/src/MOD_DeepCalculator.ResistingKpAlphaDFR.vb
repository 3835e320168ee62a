Imports VALRANO.MODsoils
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_VariableCode
Imports VALRANO.MODmessages
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.ModMain
Imports VALRANO.MOD_StageClass
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Computes passive resistance for stage MyN on one wall side. DR_Side = 1 processes the left
    ''' springs (SpLI/SpLJ) with BL and SvL, and DR_Side = -1 processes the right springs with BR
    ''' and SvR. Any other value only writes the stage and seismic text to the report. Only springs
    ''' whose IsActive(MyN) is True are changed.
    ''' </summary>
    Sub Resist_Kp_Alpha_DFR _
      (ByRef MyN As Integer, ByRef MyW As WallResults,
        ByRef MyST As Stage, ByRef DR_Side As Integer, ByRef ALPHArad As Double,
       ByRef EQ_No As Integer, SetBtoVertical As Boolean, GetToHorizontal As Boolean,
       ByRef tempECHO As String, ByRef MySpaceS As String,
        ByRef tempUserCode As General_SoilCode, ByRef MyXML As MyXML_Result,
        ByRef MyWi As WallInstance, ByRef Soils() As Soil, ByRef MyI As ProjectInformation)


        'to convert from active/resist earth pressure to Equivalent Fluid Density
        'EQD_active = Resist_EarthPressure   / ((1 -sin ( PHI - DELTA) - sin (alpha) * cos(PHI - DELTA)) * GAMA * ShoringHeight)

        'EDQ_resistance = ((1 -sin ( PHI + DELTA) + sin (alpha) * cos(PHI + DELTA)) * GAMA * ShoringHeight)

        Dim I As Integer
        Dim B, DFR, Wall_Friction_angle, Delta, KPx, rs, WallFR As Double
        Dim PHI As Double = 1

        'first look at the right side of the wall
        'MyW.SvR(Shoring Jth depth and Ith stage)  tributary vertical stress acting on the Jth  location
        'MyW.SpRI(Ith location).R(Jth depth) RIGHT PASSIVE SOIL RESISTANCE  SKIN Also called 0.5R1
        'MyW.SpRJ(Ith location).R(Jth depth)  RIGHT PASSIVE Deep Soil point R force  R2 (R1+R2)

        'MyW.SpRI(Jth depth and Ith stage).IsActive(Jth depth and Ith stage) IF TRUE then "active soil point
        'MyW.SpRJ(Jth depth and Ith stage).IsActive(Jth depth and Ith stage) IF TRUE then "active soil point

        'MyW.SpRI.Sa((Ith location).R(Jth depth)  Sliding angle rs the distance from the top of the effective soil layer 
        'rs is the sliding length for the JTH soil point

        'MyW.SpRI(Jth depth and Ith stage).SoilIndex(Jth depth)  "pointer to correct soil number type"
        'Soil(Soilindex number).PHI(JSTAGE).     ' PHI As Double      'Soil friction angle

        MyXML.Add_SimpleText("Passive earth pressure calculations for stage: " & MyST.Name)

        Dim ECHO_FR_Vert, ECHO_FR_Horiz As Double
        ECHO_FR_Vert = 0
        ECHO_FR_Horiz = 0

        If MyST.EQ_Use = True Then
            MyXML.Add_SimpleText("Seismic accelerations on stage: " & MyST.Name)
            ECHO_FR_Vert = -MyST.EQ_ay
            ' The horizontal acceleration is negated and multiplied by DR_Side. For example, EQ_ax
            ' = 0.2 gives -0.2 on the left pass (DR_Side = 1) and +0.2 on the right pass (DR_Side
            ' = -1).
            ECHO_FR_Horiz = -MyST.EQ_ax * DR_Side

            ' These lines record the accelerations before F_EQ scaling, with the sign already set
            ' for this side.
            MyXML.Add_SimpleEqual("Vertical acceleration " & GREEK_ALPHA, "y", CStr(Math.Round(ECHO_FR_Vert, 3)), "g, + downwards.")
            MyXML.Add_SimpleEqual("Horizontal acceleration " & GREEK_ALPHA, "x", CStr(Math.Round(ECHO_FR_Horiz, 3)), "g, + rightwards.")
            ' The F_EQ factor is applied only after the unfactored values are reported, so the
            ' report can show them before and after scaling. When EQ_Use is False, both
            ' accelerations stay 0.
            ECHO_FR_Horiz = ECHO_FR_Horiz * tempUserCode.S(0).F_EQ
            ECHO_FR_Vert = ECHO_FR_Vert * tempUserCode.S(0).F_EQ
            If tempUserCode.S(0).F_EQ <> 1 Then
                MyXML.Add_TwoParameterMultiply("Vertical acceleration " & GREEK_ALPHA, "y", CStr(Math.Round(-MyST.EQ_ay, 3)), "", CStr(Math.Round(tempUserCode.S(0).F_EQ, 3)), "", CStr(Math.Round(ECHO_FR_Vert, 3)), "g, + downwards.")
                MyXML.Add_TwoParameterMultiply("Horizontal acceleration " & GREEK_ALPHA, "x", CStr(Math.Round(-MyST.EQ_ax * DR_Side, 3)), "", CStr(Math.Round(tempUserCode.S(0).F_EQ, 3)), "", CStr(Math.Round(ECHO_FR_Horiz, 3)), "g, + rightwards.")
            Else
                MyXML.Add_SimpleEqual("Vertical acceleration " & GREEK_ALPHA, "y", CStr(Math.Round(ECHO_FR_Vert, 3)), "g, + downwards.")
                MyXML.Add_SimpleEqual("Horizontal acceleration " & GREEK_ALPHA, "x", CStr(Math.Round(ECHO_FR_Horiz, 3)), "g, + rightwards.")
            End If

        End If

        Dim LastCode As Integer = -1

        If DR_Side = 1 Then '---------------------------------------------------------------------------------------------------------------------------
            For I = 0 To MyW.Nd() 'start at the left side of the wall
                Wall_Friction_angle = MyW.BL(I)
                Delta = 1
                ' Forcing the angle to exactly PI/2 makes Return_KP skip the inclined-wall
                ' adjustment for methods 1, 2 and 3.
                If SetBtoVertical = True Then Wall_Friction_angle = (Math.PI / 2.0)
                ' Delta stays 1 unless a horizontal component is requested, in which case it
                ' becomes sin of the wall angle. For example, 80 degrees gives 0.985. With
                ' SetBtoVertical it is sin(PI/2) = 1.
                If GetToHorizontal = True Then Delta = Math.Sin(Wall_Friction_angle)  'Kp_EC7 for vertical walls done in modSoil code

                'first look at the left side of the wall 
                If MyW.SpLI(I).IsActive(MyN) = True Then
                    DFR = (MyW.SpLI(I).Fr(MyN))
                    B = MyW.SpLI(I).R(MyN)
                    rs = MyW.SpLI(I).Sa(MyN)

                    WallFR = Return_WallFriction(DFR,
                                                 MyWi,
                                                 Wall_Friction_angle,
                                                 Delta,
                                                 MyST.UseWallFRP,
                                                 False)

                    KPx = Return_KP(MyW.SpLI(I),
                                    EQ_No,
                                    MyN,
                                    MyST,
                                    ALPHArad,
                                    Wall_Friction_angle,
                                    WallFR,
                                    GetToHorizontal,
                                    ECHO_FR_Horiz,
                                    ECHO_FR_Vert, False, MyXML)

                    ' Passive resistance is Sv*Kp + 2c*sqrt(Kp), floored at 0. For example, Sv =
                    ' 50, Kp = 3 and c = 10 give 150 + 20*1.732 = 184.6. This overwrites the B
                    ' read from R above.
                    B = Math.Max(MyW.SvL(I, MyN) * KPx + 2.0 * (MyW.SpLI(I).c(MyN)) * Math.Sqrt(KPx), 0.0)
                    If (MyW.SpLI(I).SoilIndex(MyN) <> LastCode) Or I = MyW.Nd() Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, I, MyN, MyW.SpLI(I), MyW.SvL(I, MyN), B, KPx, ECHO_FR_Horiz, ECHO_FR_Vert, MyXML, ALPHArad, WallFR, GetToHorizontal, Wall_Friction_angle, Soils, MyI)
                        LastCode = MyW.SpLI(I).SoilIndex(MyN)
                    End If

                    ' Sp and R both receive the same passive value. R held the previous resistance
                    ' until this point.
                    MyW.SpLI(I).Sp(MyN) = B
                    MyW.SpLI(I).R(MyN) = B

                End If
                If MyW.SpLJ(I).IsActive(MyN) = True Then
                    DFR = (MyW.SpLJ(I).Fr(MyN))
                    B = MyW.SpLJ(I).R(MyN)
                    rs = MyW.SpLJ(I).Sa(MyN)

                    WallFR = Return_WallFriction(DFR, MyWi, Wall_Friction_angle, Delta, MyST.UseWallFRP, False)

                    KPx = Return_KP(MyW.SpLJ(I),
                                    EQ_No,
                                    MyN,
                                    MyST,
                                    ALPHArad,
                                    Wall_Friction_angle,
                                    WallFR,
                                    GetToHorizontal,
                                    ECHO_FR_Horiz,
                                    ECHO_FR_Vert, False, MyXML)

                    B = Math.Max(MyW.SvL(I, MyN) * KPx + 2.0 * (MyW.SpLJ(I).c(MyN)) * Math.Sqrt(KPx), 0.0)

                    If (MyW.SpLJ(I).SoilIndex(MyN) <> LastCode) Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, I, MyN, MyW.SpLJ(I), MyW.SvL(I, MyN), B, KPx, ECHO_FR_Horiz, ECHO_FR_Vert, MyXML, ALPHArad, WallFR, GetToHorizontal, Wall_Friction_angle, Soils, MyI)
                        LastCode = MyW.SpLJ(I).SoilIndex(MyN)
                    End If

                    MyW.SpLJ(I).Sp(MyN) = B
                    MyW.SpLJ(I).R(MyN) = B
                End If
            Next
            MyW.SpLJ(MyW.Nd()).R(MyN) = 0
        End If
        If DR_Side = -1 Then '---------------------------------------------------------------------------------------------------------------------------
            ' Mirrors the left pass, using the right springs, BR and SvR. LastCode carries no
            ' value over, because only one side runs per call.
            For I = 0 To MyW.Nd()
                Wall_Friction_angle = MyW.BR(I)
                Delta = 1
                If SetBtoVertical = True Then Wall_Friction_angle = (Math.PI / 2.0)
                If GetToHorizontal = True Then Delta = Math.Sin(Wall_Friction_angle) 'Kp_EC7 for vertical walls done in modSoil code

                'now do  right side of the wall 
                If MyW.SpRI(I).IsActive(MyN) = True Then
                    DFR = (MyW.SpRI(I).Fr(MyN))
                    B = MyW.SpRI(I).R(MyN)
                    rs = MyW.SpRI(I).Sa(MyN)

                    WallFR = Return_WallFriction(DFR, MyWi, Wall_Friction_angle, Delta, MyST.UseWallFRP, False)

                    KPx = Return_KP(MyW.SpRI(I),
                                    EQ_No,
                                    MyN,
                                    MyST,
                                    ALPHArad,
                                    Wall_Friction_angle,
                                    WallFR,
                                    GetToHorizontal,
                                    ECHO_FR_Horiz,
                                    ECHO_FR_Vert, False, MyXML)

                    B = Math.Max(MyW.SvR(I, MyN) * KPx + 2.0 * (MyW.SpRI(I).c(MyN)) * Math.Sqrt(KPx), 0.0) 'The Max function ensures that the A (depth of tensile crack ) is > than the wall depth A >= L[i,j])
                    If (MyW.SpRI(I).SoilIndex(MyN) <> LastCode) Or I = MyW.Nd() Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, I, MyN, MyW.SpRI(I), MyW.SvR(I, MyN), B, KPx, ECHO_FR_Horiz, ECHO_FR_Vert, MyXML, ALPHArad, WallFR, GetToHorizontal, Wall_Friction_angle, Soils, MyI)
                        LastCode = MyW.SpRI(I).SoilIndex(MyN)
                    End If
                    MyW.SpRI(I).Sp(MyN) = B
                    MyW.SpRI(I).R(MyN) = B
                End If
                If MyW.SpRJ(I).IsActive(MyN) = True Then
                    DFR = (MyW.SpRJ(I).Fr(MyN))
                    B = MyW.SpRJ(I).R(MyN)
                    rs = MyW.SpRJ(I).Sa(MyN)

                    WallFR = Return_WallFriction(DFR, MyWi, Wall_Friction_angle, Delta, MyST.UseWallFRP, False)

                    KPx = Return_KP(MyW.SpRJ(I), EQ_No, MyN, MyST, ALPHArad, Wall_Friction_angle, WallFR, GetToHorizontal, ECHO_FR_Horiz, ECHO_FR_Vert, False, MyXML)

                    B = Math.Max(MyW.SvR(I, MyN) * KPx + 2.0 * (MyW.SpRJ(I).c(MyN)) * Math.Sqrt(KPx), 0.0)
                    If (MyW.SpRJ(I).SoilIndex(MyN) <> LastCode) Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, I, MyN, MyW.SpRJ(I), MyW.SvR(I, MyN), B, KPx, ECHO_FR_Horiz, ECHO_FR_Vert, MyXML, ALPHArad, WallFR, GetToHorizontal, Wall_Friction_angle, Soils, MyI)
                        LastCode = MyW.SpRJ(I).SoilIndex(MyN)
                    End If
                    MyW.SpRJ(I).Sp(MyN) = B
                    MyW.SpRJ(I).R(MyN) = B
                End If
            Next
            MyW.SpRJ(MyW.Nd()).R(MyN) = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns Kp for one spring, selected by EQ_No: 0 Coulomb, 1 table, 2 Caquot-Kerisel, 3
    ''' Lancellotta, 4 EC7, 5 EC7_Orr. Any other EQ_No leaves the result at 0 unless the zero-Fr
    ''' override below applies. B is the wall angle in radians, with PI/2 treated as vertical.
    ''' </summary>
    Function Return_KP _
       (ByRef SP As SoilSpring, ByRef EQ_No As Integer, ByRef MyN As Integer,
        ByRef MyST As Stage, ByRef ALPHArad As Double,
        ByRef B As Double, ByRef DFR As Double,
        ByRef GetToHorizontal As Boolean, ByRef Ax As Double, ByRef Ay As Double,
        ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double

        'convert soil spring into  Kp based on DM7  and EC7 methods.

        If OptRecordXML = False Then
            'no Report just calcs
            Select Case EQ_No
                Case 0
                    Return_KP = Coulomb_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)

                Case 1 ' query Sa   do not call this procedure for EQ=1
                    Return_KP = Kp_ButteeTable(ALPHArad, DFR, SP.Fr(MyN), True, GetToHorizontal)
                    ' Angles are compared after rounding to 4 decimals, so anything within about
                    ' 0.00005 rad of PI/2 counts as vertical. Methods 0, 4 and 5 take B directly
                    ' and get no separate inclined-wall adjustment.
                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation
                        'Water = 0, True = 'break  start wall 
                        'call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                    End If

                Case 2 ' Caquot-Kerisel
                    Return_KP = Caquot_Kp(SP.Fr(MyN), DFR, ALPHArad, True, GetToHorizontal)
                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation
                        'Water = 0
                        'call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                    End If

                Case 4  'EC7 calcs
                    Return_KP = EC7_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal)

                Case 5 'EC7 calcs
                    Return_KP = EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal)
                Case 3 'Lancellotta
                    Return_KP = Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)
                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation
                        'Water = 0, True = 'break  start wall 
                        'call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                    End If

            End Select
        Else
            Select Case EQ_No
                Case 0  'Coulomb
                    Return_KP = Coulomb_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)

                Case 1 ' query Sa   do not call this procedure for EQ=1
                    Return_KP = Kp_ButteeTable(ALPHArad, DFR, SP.Fr(MyN), True, GetToHorizontal)
                    MyXML.Add_SimpleEqual("K", "p.Caquot", CStr(Math.Round(Return_KP, 3)), " extrapolated from Caquot-Kerisel tables.")

                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation
                        'Water = 0, True = 'break  start wall  call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                        MyXML.Add_SimpleEqual("K", "p.Caquot", CStr(Math.Round(Return_KP, 3)), " adjusted for inclined wall per DM7.2 approximation.")
                    End If

                Case 2 ' Caquot-Kerisel
                    Return_KP = Caquot_Kp(SP.Fr(MyN), DFR, ALPHArad, True, GetToHorizontal)
                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation, Water = 0
                        'call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                    End If

                Case 3 'Lancellotta
                    Return_KP = Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)
                    If Math.Round(B, 4) <> Math.Round(Math.PI / 2.0, 4) Then
                        Dim DM = New MOD_DM7_Calcs.DM72_Calculations
                        'convert rake approximation, Water = 0
                        'call once the PA has been determined it adjusts PA to the inclined wall.
                        Return_KP = DM.Adjust_Kp_InclinedWall(Return_KP, SP.Fr(MyN), B, True)
                        MyXML.Add_SimpleEqual("K", "p.Caquot", CStr(Math.Round(Return_KP, 3)), " adjusted for inclined wall per DM7.2 Fig. 5")
                    End If

                Case 4  'EC7 calcs
                    Return_KP = EC7_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, MyXML)

                Case 5 'EC7 calcs
                    Return_KP = EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, MyXML)

            End Select
        End If

        ' When the spring's Fr is exactly zero and ALPHArad is not zero, whatever the selected
        ' method returned is replaced by a triangle area ratio with a fixed 45 degree angle
        ' (PI/4). This runs after both branches, so report lines already written above still show
        ' the method's value.
        If SP.Fr(MyN) = 0 And ALPHArad <> 0 Then
            Dim TriangleKP As Double = 1
            Dim D_alphaRAD As Double = Math.PI / 4.0
            TriangleKP = TriangleAreaRatioWithBhorizontal(D_alphaRAD, ALPHArad)
            Return_KP = TriangleKP
        End If

    End Function

End Module
