Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver



        Public Sub SetDefaultColumns(ByRef CE() As ConcreteElement, ByRef N_cols As Integer)
            Dim i, j As Integer
            ' ReDim sizes the array to N_cols + 1, so indices run from 0 to N_cols. For example,
            ' N_cols 2 creates three columns.
            ReDim CE(N_cols)
            For i = 0 To N_cols
                CE(i) = New ConcreteElement(1)
                CE(i).Name_Elem = "Column " & i
                CE(i).Type = 1
                CE(i).L = 3
                CE(i).L_first_bar_Start = 0.015
                CE(i).L_first_bar_End = 0.015
                CE(i).L_offser_Start = 0.0
                CE(i).L_offset_End = 0.0
                CE(i).Lcrit_Start = 0
                CE(i).Lcrit_End = 0
                CE(i).Sec_Index = 0
                CE(i).Node_index1 = 0
                CE(i).Node_index2 = 1
                CE(i).P0 = New Node3D
                CE(i).P1 = New Node3D
                ' The column is centred on the origin along Z, so with L 3 the ends sit at -1.5
                ' and 1.5. These lines must follow the assignment of L.
                CE(i).P0.Z = -CE(i).L / 2
                CE(i).P1.Z = CE(i).L / 2
                CE(i).P0.Y = 0
                CE(i).P1.Y = 0
                CE(i).P0.X = 0
                CE(i).P1.X = 0

                CE(i).Loads_Defined = False
                CE(i).As_required_start = 0.0
                CE(i).As_required_middle = 0.0
                CE(i).As_required_End = 0.0
                CE(i).ReiforcementIsDefined = False

                CE(i).StartLoad_Min = New PointLoading
                CE(i).StartLoad_Max = New PointLoading
                CE(i).MiddleLoad_Min = New PointLoading
                CE(i).MiddleLoad_Max = New PointLoading
                CE(i).EndLoad_Min = New PointLoading
                CE(i).EndLoad_max = New PointLoading
                CE(i).Is_Selected = False
                CE(i).Member_Index = i
                CE(i).Is_Active = False
                CE(i).ShearReinfSpacing_NotCritical = 0.0
                For j = 0 To 1
                    CE(i).Load_Max(j) = New PointLoading
                    CE(i).Load_Min(j) = New PointLoading
                Next
                ' Each element gets exactly two sections, at indices 0 and 1.
                ReDim CE(i).Sections(1)
                CE(i).Sections(0) = New ConcreteSection(1)
                CE(i).Sections(1) = New ConcreteSection(1)
                ReDim CE(i).LocalAxes(0, 0)

                CE(i).IsCalculated = False
            Next
        End Sub

        Public Sub SetDefaultJoints(ByRef J() As Joint, ByRef N_Joints As Integer)
            Dim i As Integer
            ' As with columns, N_Joints + 1 joints are created, indexed 0 to N_Joints.
            ReDim J(N_Joints)
            For i = 0 To N_Joints
                J(i) = New Joint
                J(i).Name = "Joint" & i
                J(i).Is_External_joint = False
                ReDim J(i).Beam_indexes(0)
                J(i).Beam_indexes(0).index = 0
                J(i).Beam_indexes(0).IsAtEnd = False
                ReDim J(i).Column_indexes(0)
                J(i).Beam_indexes(0).IsAtEnd = False
                J(i).Column_indexes(0).index = 0
                J(i).Max_bar_diameter = 90
                J(i).Joint_node = New Node3D
            Next
        End Sub

        Public Sub SetDefaultProjectNodes(ByRef N() As Node3D, ByRef N_Nodes As Integer)
            Dim i As Integer
            ' N_Nodes + 1 nodes are created, all at the origin.
            ReDim N(N_Nodes)
            For i = 0 To N_Nodes

                N(i) = New Node3D
                N(i).X = 0.0
                N(i).Y = 0.0
                N(i).Z = 0.0
            Next

        End Sub

        Public Function AS_ShearReinforcement_needed(ByRef H As Double, ByRef Load_V As Double, ByRef Vuc As Double, ByRef PHI As Double, ByRef MyI As ProjectInformation) As Boolean
            Dim un, unm3 As Double
            un = UnitConvert(1).Dx
            unm3 = un / UnitConvert(MyI.UnitSystem - 1).Dx
            ' Above half the factored concrete capacity, reinforcement is always required. At or
            ' below it, only members with H of at least 75 × unm3 require it.
            If Load_V <= 0.5 * PHI * Vuc Then
                If H >= 75 * unm3 Then
                    Return True    'RETURN SENTENCE
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

        Public Function AS_MinimumShearReinf_needed(ByRef Load_V As Double, ByRef Vuc As Double, ByRef PHI As Double, ByRef ShearReinfNeeded As Boolean) As Boolean


            ' When ShearReinfNeeded is False no Return runs, so the function yields the Boolean
            ' default, False.
            If ShearReinfNeeded Then
                If Load_V <= PHI * Vuc Then
                    Return True    'RETURN SENTENCE
                Else
                    Return False
                End If
            End If
        End Function
        'This sub returns maximum shear reinf spacing
        'Normally it returns a spacing that is the min of 0.75 * d
        'Hence it should never be more than 0.75 * d
        Public Function AS_Max_Shear_Reinf_Spacing(ByRef C As ConcreteSection, ByRef MinShearReinfNeeded As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim un, unm3 As Double
            'This is used to convert from m units to mm or inch
            un = UnitConvert(1).Dx ' 1 m = un * mm or inch
            unm3 = un / UnitConvert(MyI.UnitSystem - 1).Dx

            If MinShearReinfNeeded = False Then
                ' Without minimum reinforcement the limit is the smaller of half the depth term
                ' and 30 × unm3. With it, the limit is the smaller of 0.75 of the depth term and
                ' 50 × unm3.
                Return Math.Min(0.5 * (C.H - C.RStop(0).C) * MyI.ConvFY, 30 * unm3)
            Else
                Return Math.Min(0.75 * (C.H - C.RStop(0).C) * MyI.ConvFY, 50 * unm3)
            End If
        End Function

        Public Function AS_Maximum_Shear_Strength(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation, ByRef OptLookAtBot As Boolean) As Double
            Dim Ashear As Double
            Dim vcmax As Double
            ' Type 4 uses the full circle area from H. Type 0 uses Bf, and every other type uses
            ' Tw.
            Select Case C.Type
                Case 4  'Circular
                    Ashear = 0.25 * Math.PI * (C.H) ^ 2
                Case 0
                    If OptLookAtBot Then
                        Ashear = C.Bf * (C.H - C.RSbot(0).C)
                    Else
                        Ashear = C.Bf * (C.H - C.RStop(0).C)
                    End If
                Case Else
                    If OptLookAtBot Then
                        Ashear = C.Tw * (C.H - C.RSbot(0).C)
                    Else
                        Ashear = C.Tw * (C.H - C.RStop(0).C)
                    End If
            End Select

            ' For example, Bf 300, H 500 and cover 50 give Ashear 135000. With Fc 30 the limit is
            ' 0.2 × 30 × 135000 = 810000 before ConvFY.
            vcmax = 0.2 * C.Fc * Ashear * MyI.ConvFY
            Return vcmax
        End Function


        Public Function AS_BeamConcreteShearStrength(ByRef C As ConcreteSection, ByRef N As Double, ByRef M As Double, ByRef MyXML As MyXML_Result, ByRef OptionWriteXML As Boolean, _
                                                   ByRef MyI As ProjectInformation, ByRef OptLookAtBot As Boolean) As Double
            ' The concrete shear strength is defined as
            '   Vuc = 1.1 ( 1.6 - d1 ) ( 0.7 + 14 * ro ) * ( 1 + N / ( 14 Ag ) ) * 0.8 * Bf * d1 * Sq.root(f'c) >= 1.1  [eq 6.22.6.4.4 of Rule 6.3.5.7 of Code]
            '   Vuc = need not normally be less than 1.1 Bd1 (f'c)0.5 but this function returns a value larger than the absolute minimum.
            '   Vuc = Available shear strength
            '   Uses units that is normally MetricSI which stresses are in MPa, forces or loads in kN, section geoimetries in mm and moments in kN.m
            '       However for MPa and mm units it must be: f'm and d1 in meters,  so function uses units dependent of the project unit system

            Dim d1 As Double
            Dim fc As Double
            Dim Bd As Double
            Dim Nd As Double
            Dim Md As Double
            Dim qro As Double
            Dim b1 As Double
            Dim beta2, beta3 As Double
            'converts meters to proper unit
            Dim Um As Double = 1
            Dim Ust As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc   'It is used for strength conversion to ksi 

            ' For unit system 1 the depth is multiplied by 0.3048 before it enters the 1.6 - d
            ' term.
            If MyI.UnitSystem = 1 Then Um = 0.3048
            If C.Type = 4 Then
                Bd = 0.25 * Math.PI * (C.H - C.RStop(0).C) ^ 2
                b1 = 1.1 * (1.6 - (C.H - C.RStop(0).C) * Um * MyI.ConvDX)
                d1 = C.H - C.RStop(0).C
                ' The value is not used here; the call writes the shear-area step to the report
                ' only when OptionWriteXML is True.
                Dim Asv As Double
                If OptionWriteXML Then Asv = AS_ReturnConcreteShearArea(C, False, MyXML, MyI)
            Else
                Dim Asv As Double
                If OptionWriteXML Then Asv = AS_ReturnConcreteShearArea(C, OptLookAtBot, MyXML, MyI)
                If OptLookAtBot = False Then
                    Bd = C.Tw * (C.H - C.RStop(0).C)
                    b1 = 1.1 * (1.6 - (C.H - C.RStop(0).C) * Um * MyI.ConvDX)
                    d1 = C.H - C.RStop(0).C
                Else
                    Bd = C.Tw * (C.H - C.RSbot(0).C)
                    b1 = 1.1 * (1.6 - (C.H - C.RSbot(0).C) * Um * MyI.ConvDX)
                    d1 = C.H - C.RSbot(0).C
                End If
            End If
            If OptionWriteXML Then MyXML.Add_ThreeParameterMerge(GREEK_BETA, "1", "1.1(1.6", "", "", "-", "", "d", "o.meters", "", "", ")", "", "", "", Math.Round(b1, 3), "") 'Equation 4
            ' The floor takes over once the scaled depth reaches 0.6. A depth of 0.45 gives 1.1 ×
            ' 1.15 = 1.265, while 0.7 gives 0.99, which is raised to 1.1.
            b1 = Math.Max(1.1, b1)
            If OptionWriteXML Then MyXML.Add_SimpleEqual(GREEK_BETA, "1", Math.Round(b1, 3), " ,Max(1.1 , b1)")
            '
            'Find tension and compression forces to estimate factor beta2
            '
            ' left N kN, converted
            Nd = N
            ' Bd is in m2, needs to be converted to cm2
            Md = Bd
            If MyI.UnitSystem <> 2 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(1))

                Nd = Nd * UC.F  'conversion
                Md = Md * UC.A
            End If
            ' Md is the Bd area scaled by 100 after any unit conversion, and beta2 compares Nd
            ' against it.
            Md = Md * 100 ' CM2 needed
            ' The branch is chosen by the sign of the unconverted N. Conversion only scales Nd, so
            ' the sign still matches. Positive N lowers beta2 and negative N raises it.
            If N = 0 Then
                beta2 = 1
                If OptionWriteXML Then MyXML.Add_SimpleEqual(GREEK_BETA, "2", Math.Round(beta2, 3), "")
            ElseIf N > 0 Then
                ' With Nd 350 and Md 1000 this gives 1 - 350 / 3500 = 0.9. A larger N is floored
                ' at 0 on the next step, which zeroes the whole concrete strength.
                beta2 = 1 - Math.Abs(Nd) / (3.5 * Md)
                If OptionWriteXML Then MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "2", "1", "", "-", "N", "kN", "3.5 A", "g.mm2", Math.Round(beta2, 3), " N (kN), Ag (mm2)")
                beta2 = Math.Max(beta2, 0#)
                '
            Else
                'beta2 <= 3 But accommadated by the other equations.
                beta2 = 1 + Math.Abs(Nd) / (14 * Md)
                If OptionWriteXML Then MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "2", "1", "", "+", "N", "kN", "14 A", "g.mm2", Math.Round(beta2, 3), " N (kN), Ag (mm2)")
            End If
            'Equation 5: There's only one beta3 for all cases.
            beta3 = 1
            If OptionWriteXML Then MyXML.Add_SimpleEqual(GREEK_BETA, " 3", Math.Round(beta3, 3), "")


            ' (fprime)m in m values
            fc = Math.Min(C.Fc * Ust, 4)
            '
            fc = fc ^ (1 / 3)
            fc = fc * (1 / Ust)
            '
            Dim As_ro As Double
            If C.Type <> 4 Then
                'with ro qroot3 from element design properties
                If OptLookAtBot Then
                    As_ro = C.RSbot(0).R.Ast * C.RSbot(0).N 'face reinforcement
                Else
                    As_ro = C.RStop(0).R.Ast * C.RStop(0).N 'face reinforcement
                End If
            Else
                'with ro qroot3 from element design properties
                As_ro = C.RSbot(0).R.Ast * C.RSbot(0).N 'face reinforcement

            End If
            ' This is the cube root of the reinforcement ratio: As_ro 1000 over Bd 100000 gives
            ' 0.01^(1/3) = 0.215. A zero Bd makes this Double division infinite rather than
            ' raising an error.
            qro = (As_ro / Bd) ^ (1 / 3)

            ' A zero in any factor gives zero concrete strength. Examples are beta2 floored at 0,
            ' or no bars on the chosen face.
            AS_BeamConcreteShearStrength = b1 * beta2 * beta3 * C.Tw * d1 * fc * MyI.ConvFY * qro

            If OptionWriteXML Then MyXML.Add_SimpleEqual("V", "uc", Math.Round(AS_BeamConcreteShearStrength, 3), MyI.UnitF)


        End Function

        Public Function AS_ReturnConcreteShearArea(ByRef C As ConcreteSection, ByRef OptBotReinf As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            If C.Type = 4 Then 'Is circular
                ' AREA = 3.14 x c.H^2 / 4
                AS_ReturnConcreteShearArea = Math.PI * (C.H) ^ 2 / 4
                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA), MyI.UnitA)

            ElseIf OptBotReinf = False Then
                AS_ReturnConcreteShearArea = C.Tw * (C.H - C.RStop(0).C)
                MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", "c", "", "", ")", Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA), MyI.UnitA)
            Else
                ' The bottom option swaps the roles: H times Tw less two covers, still taken from
                ' the top layer. H 500, Tw 300 and cover 40 give 500 × 220 = 110000.
                AS_ReturnConcreteShearArea = C.H * (C.Tw - 2 * C.RStop(0).C)
                MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "c", "", "", ")", Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA), MyI.UnitA)
            End If
        End Function

        Public Function AS_Return_Shear_Reinforcement_Resistance(ByRef C As ConcreteSection, ByRef Aw As Double, ByRef d As Double, ByRef PHI As Double, _
                                                               ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            'The shear reinforcement capacity is
            '   Vs = PHI * (Asw*Fy*d)/Sv
            MyXML.Add_SimpleEqual("Steel strength for shear F", "yv", Math.Round(C.Fy, MyI.RoundF), MyI.UnitFy)
            ' A zero or negative spacing returns 0 instead of dividing by zero. For example, PHI
            ' 0.75, Aw 157, Fy 500, d 450 and Sv 150 give 0.75 × 157 × 500 × 450 / 150 = 176625,
            ' before ConvFY.
            If C.Sv > 0 Then
                AS_Return_Shear_Reinforcement_Resistance = PHI * Aw * C.Fy * d * MyI.ConvFY / C.Sv
            Else
                AS_Return_Shear_Reinforcement_Resistance = 0.0#
            End If
            MyXML.Add_ThreeParameterMerge("Available steel shear strength " & GREEK_PHI & " V", "r.st", GREEK_PHI & " d A", "w", "", "", "", "F", "yv", "", "/", "s", "", "", "", Math.Round(AS_Return_Shear_Reinforcement_Resistance, MyI.RoundF), MyI.UnitF)
        End Function

        Public Function AS_Vcap_Rect(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef Naxial As Double, ByRef M As Double, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation)
            'This function returns the shear capacity of a section
            'In the case of a squared section
            'It takes in account the contribution of the reinforcement

            Dim Vcap, VsCap, VcCap, Vc, Asw, vcsA As Double 'strength
            Dim EdgeName As String
            Dim arm, Vsmax As Double 'strength


            '1) compute steel stirups steel area
            '3) compute concrete area for shear
            '4) compute concrete strength
            Vc = AS_BeamConcreteShearStrength(CE, Naxial, M, MyXML, True, MyI, OptLookAtBot) 'vc NOT multiplied by fi
            If OptLookAtBot = False Then
                arm = CE.H - CE.RStop(0).C
            Else
                arm = CE.H - CE.RSbot(0).C
            End If
            vcsA = AS_ReturnConcreteShearArea(CE, OptLookAtBot, MyXML, MyI)
            '4) compute VcCap
            VcCap = AS_Return_PHI_Vc(CC.Fv, Vc, MyXML, MyI) 'Vc capacity taking in account fi
            '2) compute stirups strength
            Asw = Return_Asw(CE, EdgeName, MyI, MyXML)
            ' The lever arm is taken from the same face as the concrete strength, so both parts
            ' use the same effective depth.
            VsCap = AS_Return_Shear_Reinforcement_Resistance(CE, Asw, arm, CC.Fv, MyXML, MyI)

            Vcap = VsCap + VcCap
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Math.Round(Vcap, MyI.RoundF), MyI.UnitF)

            'Compute Max Shear Capacity
            ' 8.2.4 EC2 and RC h. 8.2.6
            Vsmax = AS_Maximum_Shear_Strength(CE, MyI, OptLookAtBot)
            MyXML.Add_TwoParameterMultiply("V", "u.max", "0.2 f", "c", "A", "vc", Math.Round(Vsmax, MyI.RoundF), " max. ult shear capacity 8.2.6")

            ' The sum is capped only after it has been written to the report, so the report shows
            ' the value before the cap.
            Vcap = Math.Min(Vcap, CC.Fv * Vsmax)

            Return Vcap
        End Function

        Public Function AS_Return_PHI_Vc(ByRef PHI As Double, ByRef vc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            AS_Return_PHI_Vc = vc * PHI
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", GREEK_PHI, "", "v", "c", Math.Round(AS_Return_PHI_Vc, MyI.RoundF), MyI.UnitF, Math.Round(PHI, MyI.RoundF), Math.Round(vc, MyI.RoundF))
        End Function

        Public Function AS_Shear_Required_SteelResistance_PHI_Vs(ByRef PHI As Double, ByRef fVc As Double, ByRef Vdes As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ''8.2.4.3 Shear reinforcement
            'Figure 8.6a
            'The transverse reinforcement shall be determined by tension chord analogy

            ''(102)
            'The maximum shear that can be taken in non - shear reinforced members is the concrete contribution PHI *f * vc * Ayz
            'It is the same for a prismatic member with no shear reinf. AS_Return_PHI_Vc
            'Thus in AS_RC_Code in shear it is checked
            'Thus if this value is less tahn the section Vdes = maximum(Vdesign - 0.5 * fVc , 0)
            AS_Shear_Required_SteelResistance_PHI_Vs = (Vdes - 0.5 * fVc) / PHI
            MyXML.Add_FractionTwoByOne("Required steel strength V", "st", "V", "des", "", "- V", "c", "", GREEK_PHI, "", "", Math.Round(AS_Shear_Required_SteelResistance_PHI_Vs, MyI.RoundF), MyI.UnitF)

            'Safety covenant
            AS_Shear_Required_SteelResistance_PHI_Vs = Math.Max(AS_Shear_Required_SteelResistance_PHI_Vs, fVc)
            MyXML.Add_TwoParameterMaxComma("V", "st", "V", "s", " V", "c", Math.Round(AS_Shear_Required_SteelResistance_PHI_Vs, MyI.RoundF), MyI.UnitF)

        End Function

        Public Function ACI_318_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As Mod_XmlResults.MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, _
                                                ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation, _
                                                ByRef IsPrestressed As Boolean, ByRef Dp As Double, ByRef Mu As Double, ByRef Vu As Double) As Double
            ' Only Code_ACI_318_2019 reaches the 2019 routines. Every other code index falls back
            ' to the 2011 formula, which ignores the section, load and prestress arguments.
            Select Case CC.Index
                Case MOD_RCsolver_Calculations.RCsolver.Code_ACI_318_2019
                    If IsPrestressed Then
                        Return ACI_318_2019_Shear_stress_vc_PrestressAprox(fc, MyXML, Mu, Vu, Dp, MyI)
                    Else
                        Return ACI_318_2019_Shear_stress_vc(fc, MyXML, Av, Avmin, Nu, Ag, pw, d, MyI)
                    End If
                Case Else
                    Return ACI_318_2011_Shear_stress_vc(fc, MyXML, MyI)
            End Select


        End Function

        Public Function ACI_318_2011_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim vc As Double

            'convert f'c to psi
            vc = fc
            If MyI.UnitSystem > 1 Then
                vc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If
            vc = vc * 1000
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(vc, 2), " psi")

            ' This is 2√f'c in psi, scaled down by 1000. An input that converts to 4000 psi gives
            ' 126.5 psi, held here as 0.1265 until the conversion below.
            vc = 2 * Math.Sqrt(vc) / 1000
            MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", "2", "", "f", "c", "0.5", Math.Round(vc * 1000, 1), " psi")

            'convert fictitious vc (f'c in psi) back to standard
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Return vc
        End Function

        Public Function ACI_318_Shear_stress_vc_times_Factor(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef mOnFc As Double, _
                                                             AddSubscript As String) As Double
            Dim vc As Double

            'convert f'c to psi
            vc = fc
            If MyI.UnitSystem > 1 Then
                vc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If
            vc *= 1000
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(vc, 2), " psi")

            vc = mOnFc * Math.Sqrt(vc) / 1000
            MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", mOnFc, "", "f", "c", "0.5", Math.Round(vc * 1000, 1), " psi")

            'convert fictitious vc (f'c in psi) back to standard
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc" & AddSubscript, Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Return vc
        End Function

        Public Function ACI_318_Shear_stress_MaxSteelForce(ByRef fc As Double, ByRef Avc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim vc As Double
            Dim v As Double
            Dim Avc_conv As Double

            'convert f'c to psi
            vc = fc
            Avc_conv = Avc

            If MyI.UnitSystem > 1 Then
                vc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                Avc_conv *= UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
            End If
            vc *= 1000
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(vc, 2), " psi")

            vc = 2 * Math.Sqrt(vc) / 1000
            MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", "2", "", "f", "c", "0.5", Math.Round(vc * 1000, 1), " psi")

            ' This must run before vc is rescaled below, because vc and Avc_conv are both still in
            ' the psi-based units at this point.
            v = 4 * vc * Avc_conv
            'convert fictitious vc (f'c in psi) back to standard
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            v *= UnitConvert(0).F / UnitConvert(MyI.UnitSystem - 1).F
            MyXML.Add_TwoParameterMultiply("Max. steel reinforcorcement force V", "s.max", "4 f", "vc", "A", "vc", Math.Round(v, 3), MyI.UnitF)
            Return v
        End Function

        Public Function ACI_318_square_root_fc(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Dim vc As Double

            'CONVERT f'c to psi
            vc = fc
            If MyI.UnitSystem > 1 Then
                vc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If
            vc = vc * 1000

            ' An input that converts to 4000 psi gives 63.25, held as 0.06325 until the conversion
            ' back.
            vc = Math.Sqrt(vc) / 1000

            'Convert fictitious vc (f'c in psi) to standard
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc

            Return vc
        End Function

    End Class
End Module
