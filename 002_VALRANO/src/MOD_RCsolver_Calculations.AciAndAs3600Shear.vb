Partial Module MOD_RCsolver_Calculations
    Partial Class RCsolver
#Region "AMERICAN SHEAR CALCULLATIONS"
        ''' <summary>
        ''' Only VE2 sets the design shear, taken as its absolute value. Beams receive Sv and
        ''' Sv_crit, columns receive Sh and Sh_crit, and every path sets VcapX and
        ''' SectionForShearIsGoodB.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_ACI(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef SectionForShearIsGoodB As Boolean, ByRef MyXML As MyXML_Result, ByRef IsColumnB As Boolean, ByRef VE2 As Double, ByRef VE1 As Double, ByRef Nu As Double, ByRef Mu As Double, ByRef Vu As Double)
            Dim PHI_Vc_LessThanHalf As Double, Vu_LessThan_HalfPHI_VC As Boolean, VEu As Double
            Dim D As Double, bw As Double, fc As Double, fy As Double, AsBot As Double, As_shear As Double, MaxAw As Double, pw As Double, Avc As Double, Avmin As Double, Sreq As Double, VC As Double, Vs As Double
            Dim dp As Double, IsPrestressedB As Boolean
            D = Me.Return_D(MyCE)
            bw = MyCE.Tw
            fc = MyCE.Fc
            fy = MyCE.Fy
            AsBot = MyCE.A
            pw = MyCE.Return_ACI_pw(D)
            ' determine As_shear Reinforcement
            As_shear = Me.Return_Asw(MyCE, TempS, MyI, MyXML)
            ' determine VC
            Avc = ACI_ReturnConcreteShearArea(MyCE, False, MyXML, MyI)
            ' Sv is read from the section as it stands on entry, before this routine stores a new
            ' spacing, so Avmin is based on the spacing already held on MyCE.
            Avmin = ACI_AvMin(fc, MyXML, Avc, MyCode, MyCE.Sv, fy, D, bw, MyI)
            ' The effective depth is half of D, or half of the overall height H for prestressed
            ' sections. The prestressed case also switches the vc routine into prestressed mode.
            dp = D / 2
            If MyCE.PrestressType() <> 0 Then
                dp = MyCE.H / 2
                IsPrestressedB = True
            End If
            VC = ACI_318_Shear_stress_vc(fc, MyXML, As_shear, Avmin, Nu, MyCE.A, pw, D, MyCode, MyI, IsPrestressedB, dp, Mu, Vu)
            ' determine PHI_Vc (whether shear reinforcement is ever needed)
            PHI_Vc_LessThanHalf = ACI_Return_PHI_Vc(Avc, MyCode.Fv, VC, MyXML, MyI)
            ' GET Va
            VEu = VE2 : VEu = Math.Abs(VEu)
            'Moved 9-50 From MOD_Rcsolver
            MyXML.Add_SimpleEqual("Design shear force V", "des", Math.Round(VEu, MyI.RoundF), MyI.UnitF)

            'NOTE: the shear reinforcement should start at 0.5*PHI_Vc NOT PHI_Vc as previously noted (before 4-30) in the code 

            MyXML.Add_SimpleEqual("Shear reinforcement required if shear force exceeds 0.5 " & GREEK_PHI & "V", "c", Math.Round(0.5 * PHI_Vc_LessThanHalf, MyI.RoundF), MyI.UnitF)
            ' The threshold passed is half of φVc. The flag passed here drives the branch below.
            Is_Shear_reinf_needed(VEu, 0.5 * PHI_Vc_LessThanHalf, TempS, Vu_LessThan_HalfPHI_VC, True, MyXML)
            ' determine Av'MIN and its corresponding Sreq value
            ' ALSO determine (if necessary) the maximum Vs permitted and check that it is greater than the required reinforcement strength
            Vs = ACI_Shear_Required_SteelResistance_PHI_Vs(MyCode.Fv, PHI_Vc_LessThanHalf, VEu, MyXML, MyI)
            MaxAw = ACI_MaxShearReinforcementStrength(PHI_Vc_LessThanHalf, MyCode.Fv, MyXML, MyI)
            ' this is sort of a circular calculation, I mean really if the calculation of the maximum strength is less than required then we don't even know the yield strength yet
            ' so we have to assume one here for which to calculate As and then Sreg
            'IF WE DON'T NEED SHEAR REINFORCEMENT
            Dim Smax_h As Double, Smax_v As Double
            ' This branch runs when the flag is False, which is also its declared value, so the
            ' flag only changes if the call above sets it. The spacing then comes from the
            ' minimum-reinforcement rule, and the section is always marked good.
            If Not (Vu_LessThan_HalfPHI_VC) Then
                Sreq = ACI_ShearReinforcementSpacingMinReinf(D, MyXML, MyI)
                If Not IsColumnB Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    ' When Smax_h is smaller it adds a report row and becomes the stored
                    ' spacing.
                    Smax_h = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI) 'MIN SPACING IS Smax
                    If Smax_h < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(Smax_h, MyI.RoundDX), MyI.UnitD)
                        Sreq = Smax_h
                    End If
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If
                ' Runs after the spacing has been stored on MyCE.
                As_shear = Me.Return_Asw(MyCE, TempS, MyI, MyXML)
                SectionForShearIsGoodB = True
            Else 'reinforcement is needed ACI doesn't have reinforcement strength limitations, only spacing limitations but in his case we assume his vs is ok because we resize the section to accomodate
                ' 5-16 6
                If Vs <= MaxAw Then
                    SectionForShearIsGoodB = True
                Else
                    MyXML.Add_SimpleText("WARNING: Required steel strength exceeds maximum permitted by ACI, section must be resized!")
                    SectionForShearIsGoodB = False
                End If
                As_shear = Me.Return_Asw(MyCE, TempS, MyI, MyXML)
                ' 5-16 6-6
                Sreq = ACI_ShearReinforcementSpacing(Vs, D, As_shear, fy, MyXML, MyI)
                If IsColumnB Then '3-9-14
                    ' As in the branch above, a smaller Smax_v is reported and becomes the
                    ' stored spacing.
                    Smax_v = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI) 'MIN SPACING IS Smax
                    If Smax_v < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(Smax_v, MyI.RoundDX), MyI.UnitD)
                        Sreq = Smax_v
                    End If
                End If
                ' Rounds to a whole unit with .NET's default banker's rounding, e.g. 152.7 gives
                ' 153 and 152.5 gives 152.
                Sreq = Math.Round(Sreq, 0)
                MyXML.Add_SimpleEqual("Rounded shear bar spacing S", "v", Math.Round(Sreq, MyI.RoundDX), MyI.UnitD)
                If Not IsColumnB Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If
            End If

            'calculate resistance of the steel
            Vs = ACI_Shear_ResistanceSteel(MyCode.Fv, As_shear, fy, Sreq, D, MyXML, MyI)
            ' Caps the steel share so that the capacity can never exceed MaxAw plus PHI_Vc. For
            ' example, Vs 120, MaxAw 100 and PHI_Vc 50 give VcapX 150, not 170.
            Vs = Math.Min(Vs, MaxAw)
            ' PHI_Vc_LessThanHalf holds the full value here; the 0.5 factor is applied only at the
            ' threshold check and in its report row.
            MyCE.VcapX = Vs + PHI_Vc_LessThanHalf
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Math.Round(MyCE.VcapX, MyI.RoundF), MyI.UnitF)
        End Sub

        ''' <summary>
        ''' The concrete strength and the reinforcement decision use the AS routines. The maximum
        ''' steel strength, spacing and steel resistance reuse the ACI routines, so both
        ''' sub-routines produce the same spacing and capacity for the same Vs.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_AS3600(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef SectionForShearIsGoodB As Boolean, ByRef MyXML As MyXML_Result, ByRef IsColumnB As Boolean, ByRef Naxial As Double, ByRef M As Double, ByRef VE2 As Double, ByRef VE1 As Double, ByRef OptIsBotReinforcement As Boolean)
            Dim PHI_Vc_LessThanHalf As Double, Vu_LessThan_HalfPHI_VC As Boolean, VEu As Double
            Dim D As Double, bw As Double, fc As Double, fy As Double, As_shear As Double, MaxAw As Double, Sreq As Double, VC As Double, Vs As Double
            D = Me.Return_D(MyCE)
            bw = MyCE.Tw
            fc = MyCE.Fc
            fy = MyCE.Fy
            'LOGIC USED:
            '1-Calculate VC (which is independent of reinforcement right now)
            '2-See if Reinforcement is needed capacity provided by VC
            'IF NEEDED then:
            '   1-Calculate minimum value of As and set sreq to maximum value
            '   2-Calculate maximum As (pw,max) and Sreq with maximum Pw 
            '3-Calculate Asreq to take max moment or shear
            '4-Use larger sreq value
            '5-Calculate resulting As 
            '===================================================================CALCULATION PROCEDURE AS3600
            VC = AS_BeamConcreteShearStrength(MyCE, Naxial, M, MyXML, True, MyI, OptIsBotReinforcement)
            Dim As_Shear_PerDX As Double 'D=d
            As_Shear_PerDX = AS_ReturnConcreteShearArea(MyCE, OptIsBotReinforcement, MyXML, MyI) 'TEMPORARY, USES d=Sv ad Db
            ' determine PHI_Vc (whether shear reinforcement is ever needed)
            PHI_Vc_LessThanHalf = AS_Return_PHI_Vc(MyCode.Fv, VC, MyXML, MyI)
            ' RETRUN Va
            VEu = VE2 : VEu = Math.Abs(VEu)
            'Moved 9-50 From MOD_Rcsolver
            MyXML.Add_SimpleEqual("Design shear force V", "des", Math.Round(VEu, MyI.RoundF), MyI.UnitF)
            MyXML.Add_SimpleEqual("Shear reinforcement required if shear force exceeds 0.5 " & GREEK_PHI & "V", "c", Math.Round(0.5 * PHI_Vc_LessThanHalf, MyI.RoundF), MyI.UnitF)
            ' The reinforcement decision comes from this function, which uses H and the unfactored
            ' VC. It does not come from the 0.5 φVc row printed above.
            Vu_LessThan_HalfPHI_VC = AS_ShearReinforcement_needed(MyCE.H, VEu, VC, MyCode.Fv, MyI)
            ' determine Av'MIN and its corresponding Sreq value
            ' ALSO determine (if necessary) the maximum Vs permitted and check that it is greater than the required reinforcement strength
            Vs = AS_Shear_Required_SteelResistance_PHI_Vs(MyCode.Fv, PHI_Vc_LessThanHalf, VEu, MyXML, MyI)
            'VSMAX allowed
            MaxAw = ACI_MaxShearReinforcementStrength(PHI_Vc_LessThanHalf, MyCode.Fv, MyXML, MyI)
            ' this is sort of a circular calculation, I mean really if the calculation of the maximum strength is less than required then we don't even know the yield strength yet
            ' so we have to assume one here for which to calculate As and then Sreg
            'IF WE DON'T NEED SHEAR REINFORCEMENT
            Dim Smax_h As Double, Smax_v As Double
            If Not (Vu_LessThan_HalfPHI_VC) Then
                Sreq = ACI_ShearReinforcementSpacingMinReinf(D, MyXML, MyI)
                If Not IsColumnB Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    Smax_h = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI) 'MIN SPACING IS Smax
                    If Smax_h < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(Smax_h, MyI.RoundDX), MyI.UnitD)
                        Sreq = Smax_h
                    End If
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If
                As_shear = Me.Return_Asw(MyCE, TempS, MyI, MyXML)
                SectionForShearIsGoodB = True
            Else 'reinforcement is needed ACI doesn't have reinforcement strength limitations, only spacing limitations but in his case we assume his vs is ok because we resize the section to accomodate
                ' 5-16 6
                If Vs <= MaxAw Then
                    SectionForShearIsGoodB = True
                Else
                    MyXML.Add_SimpleText("WARNING: Required steel strength exceeds maximum permitted by ACI, section must be resized!")
                    SectionForShearIsGoodB = False
                End If
                As_shear = Me.Return_Asw(MyCE, TempS, MyI, MyXML)
                ' 5-16 6-6
                Sreq = ACI_ShearReinforcementSpacing(Vs, D, As_shear, fy, MyXML, MyI)
                If IsColumnB Then '3-9-14
                    Smax_v = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI) 'MIN SPACING IS Smax
                    If Smax_v < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(Smax_v, MyI.RoundDX), MyI.UnitD)
                        Sreq = Smax_v
                    End If
                End If
                Sreq = Math.Round(Sreq, 0)
                MyXML.Add_SimpleEqual("Rounded shear bar spacing S", "v", Math.Round(Sreq, MyI.RoundDX), MyI.UnitD)
                If Not IsColumnB Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If
            End If

            'calculate resistance of the steel
            Vs = ACI_Shear_ResistanceSteel(MyCode.Fv, As_shear, fy, Sreq, D, MyXML, MyI)
            Vs = Math.Min(Vs, MaxAw)
            MyCE.VcapX = Vs + PHI_Vc_LessThanHalf
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Math.Round(MyCE.VcapX, MyI.RoundF), MyI.UnitF)
        End Sub
#End Region
#Region "SUBROUTINES"
        Public Function ACI_AvMin(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation)
            ' section 10.6.41
            ' 10.6.42
            'If nothing else is zero then we use this procedure to calculate the Asw min...
            Dim fc_psi As Double, fy_psi As Double, Avmin_a As Double, Avmin_b As Double, Avmin As Double, s As Double, bww As Double
            fc_psi = fc : fy_psi = fy : bww = bw : s = Sv
            ' Only unit systems above 1 are converted, using table entry UnitSystem-1 against
            ' entry 0; systems 0 and 1 are used as given.
            If MyI.UnitSystem > 1 Then
                fc_psi = fc_psi * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                fy_psi = fy_psi * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                bww = bww * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
                s = s * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D ' GOES AND DOES INCH CONVENSION ON ITS OWN
            End If
            MyXML.Add_SimpleText("ACI 318-19 min shear area calculations, english units, Table 9.6.3.4")
            ' The factor 1000 treats fc and fy as ksi at this point; any other stress unit makes
            ' both Avmin terms wrong.
            fc_psi = fc_psi * 1000 : fy_psi = fy_psi * 1000   'IF ksi to convert to psi
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(fc_psi, 2), " psi")
            Avmin_b = Math.Sqrt(fc_psi)
            MyXML.Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Math.Round(Avmin_b, 1), " psi")
            ' The two ACI minimums are 0.75·√fc·bw·s/fy and 50·bw·s/fy. The second governs while
            ' √fc < 66.7, i.e. fc below about 4444 psi. For example, bw 12 in, s 10 in and fy
            ' 60000 psi give 50·12·10/60000 = 0.10 in².
            Avmin_a = 0.75 * Avmin_b * bww * s / fy_psi
            MyXML.Add_FractionTwoByOne("A", "v.min1", "0.75 s b", "w", "", "(fc)", "", "0.5", "f", "yt", "", Math.Round(Avmin_a, 3), "in2")
            Avmin_b = 50 * bww * s / fy_psi
            MyXML.Add_FractionTwoByOne("A", "v.min2", "50 s", "", "", "b", "w", "", "f", "yt", "", Math.Round(Avmin_b, 3), "in2")
            Avmin = Math.Max(Avmin_b, Avmin_a)
            MyXML.Add_TwoParameterMaxComma("A", "v.min", "A", "v.min1", "A", "v.max", Math.Round(Avmin, 3), "in2")
            If MyI.UnitSystem > 1 Then '10-24-14 bug fix: was using sim max and sim min which shouldn't matter cause everyone knows you have to use english units.
                ' Converts the area back to the project's area unit. Without this, callers in
                ' other unit systems would receive square inches.
                Avmin = Avmin * UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
                MyXML.Add_SimpleEqual("A", "v.min", Math.Round(Avmin, MyI.RoundA + 1), MyI.UnitA)
            End If
            Return Avmin
        End Function
#End Region

#Region "AS SUBROUTINES"

        ''' <summary>
        ''' Problem_Type_Beff must be 0 to 3. Any other value leaves b1, b2, Beff1 and Beff2 as the
        ''' caller passed them. Case 1 does not set b2, so b below still includes the caller's b2.
        ''' The L01 and L02 arguments are overwritten.
        ''' </summary>
        Public Sub Calc_Beff(ByRef MyCe As ConcreteSection, ByRef L1 As Double, ByRef L2 As Double, ByRef L01 As Double, ByRef L02 As Double, ByRef bw As Double, ByRef Beff As Double, ByRef Beff1 As Double, ByRef Beff2 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef b As Double, ByRef Problem_Type_Beff As Integer, ByRef TempS As String)
            bw = MyCe.Tw ' bw
            Select Case Problem_Type_Beff
                Case 0 'hidden T beam
                    b1 = (L1 - bw) / 2
                    TempS &= "b1 = (L1 - bw) / 2 = " & b1 & vbNewLine
                    b2 = (L2 - bw) / 2
                    TempS &= "b2 = (L2 - bw) / 2 = " & b2 & vbNewLine
                    L01 = 0.7 * L1
                    TempS &= "L01 = 0.7 * L1 = " & L01 & vbNewLine
                    L02 = 0.7 * L2
                    TempS &= "L02 = 0.7 * L2 = " & L02 & vbNewLine
                    ' For case 0 with L1 = L2 = 6000 and bw = 300: b1 = 2850, L01 = 4200, Beff1 =
                    ' 570 + 420 = 990, Beff = 2·990 + 300 = 2280 and b = 6000.
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS &= "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbNewLine
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS &= "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbNewLine
                Case 1 'slab  not provided
                    b1 = (L1 - bw) / 2
                    TempS &= "b1 = (L1 - bw) / 2 = " & b1 & vbNewLine
                    L01 = 0.85 * L1
                    TempS &= "L01 = 0.85 * L1 = " & L01 & vbNewLine
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS &= "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbNewLine
                    Beff2 = 0
                    TempS &= "Beff2 = " & Beff2 & vbNewLine
                Case 2 'hidden with supporting slab
                    b1 = (L1 - bw) / 2
                    TempS &= "b1 = (L1 - bw) / 2 = " & b1 & vbNewLine
                    b2 = (L2 - bw) / 2
                    TempS &= "b2 = (L2 - bw) / 2 = " & b2 & vbNewLine
                    L01 = 0.7 * L1
                    TempS &= "L01 = 0.7 * L1 = " & L01 & vbNewLine
                    L02 = 0.15 * L1 + L2
                    TempS &= "L02 = 0.15 * L1 + L2 = " & L02 & vbNewLine
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS &= "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbNewLine
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS &= "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbNewLine
                Case 3 'slab with supporting slab
                    b1 = (L1 - bw) / 2
                    TempS &= "b1 = (L1 - bw) / 2 = " & b1 & vbNewLine
                    b2 = (L2 - bw) / 2
                    TempS &= "b2 = (L2 - bw) / 2 = " & b2 & vbNewLine
                    L01 = 0.85 * L1
                    TempS &= "L01 = 0.85 * L1 = " & L01 & vbNewLine
                    L02 = 0.7 * L2
                    TempS &= "L02 = 0.7 * L2 = " & L02 & vbNewLine
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS &= "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbNewLine
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS &= "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbNewLine
            End Select
            Beff = Beff1 + Beff2 + bw
            TempS &= "Beff = Beff1 + Beff2 + bw = " & Beff & vbNewLine
            b = b1 + b2 + bw
            TempS &= "b = b1 + b2 + bw = " & b & vbNewLine
            ' The effective width is capped at the full available width b.
            If Beff <= b Then
                TempS &= "Beff < b " & vbNewLine
            Else
                Beff = b
                TempS &= "Beff > b , so Beff = " & Beff & vbNewLine
            End If
        End Sub

        ''' <summary>
        ''' For non-circular shapes this uses the web width Tw as h; circles use H. RStop(0) must
        ''' exist, and the cover C of the first top bar is subtracted.
        ''' </summary>
        Public Function Return_B_st(ByRef MyCE As ConcreteSection) As Double
            Dim h As Double
            If MyCE.Type <> ConcreteSectionType.Circular Then
                h = MyCE.Tw
            Else
                h = MyCE.H
            End If
            Dim d1 As Double
            d1 = MyCE.RStop(0).C
            Dim B_st As Double
            B_st = h - d1
            Return B_st
        End Function

        Public Function Return_d_div_h(ByRef MyCE As ConcreteSection, ByRef h As Double, ByRef tempS As String, ByRef Show_Equations As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim d1 As Double, d_div_h As Double
            d1 = MyCE.RSbot(0).C
            ' A zero h gives Infinity or NaN instead of an exception. For circles, h is labelled
            ' as the radius r.
            d_div_h = d1 / h
            If MyCE.Type <> ConcreteSectionType.Circular Then
                tempS &= "d1/h = h'/h = " & Math.Round(d_div_h, 3) & vbNewLine
                If Show_Equations Then
                    MyXML.MyRow.Add("<row><f v='0'><n><x v='d'/><s v='1'/></n><d><x v='h'/></d></f><c><x v=' = " & Math.Round(d_div_h, 3) & "'/></c></row>")
                End If
            Else
                tempS &= "d1/r = h'/r = " & Math.Round(d_div_h, 3) & vbNewLine
                If Show_Equations Then
                    MyXML.MyRow.Add("<row><f v='0'><n><x v='d'/><s v='1'/></n><d><x v='r'/></d></f><c><x v=' = " & Math.Round(d_div_h, 3) & "'/></c></row>")
                End If
            End If
            Return d_div_h
        End Function

#End Region

#Region "COLUMN SUBROUTINES"
        ''' <summary>
        ''' Only indices 0 and 1 are read; any other index returns 0. The same rule applies to the
        ''' two moment getters below.
        ''' </summary>
        Public Function Return_Ned(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim Ned As Double
            Select Case Section_index
                Case 1
                    Ned = MyCE.Load_Max(1).N
                Case 0
                    Ned = MyCE.Load_Max(0).N
            End Select
            Return Ned
        End Function

        Public Function Return_MedY(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim MedY As Double
            Select Case Section_index
                Case 1
                    MedY = MyCE.Load_Max(1).Myy
                Case 0
                    MedY = MyCE.Load_Max(0).Myy
            End Select
            Return MedY
        End Function

        ''' <summary>
        ''' The Z moment is taken from Mxx.
        ''' </summary>
        Public Function Return_MedZ(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim MedZ As Double
            Select Case Section_index
                Case 1
                    MedZ = MyCE.Load_Max(1).Mxx
                Case 0
                    MedZ = MyCE.Load_Max(0).Mxx
            End Select
            Return MedZ
        End Function

        Public Function Return_Comp_Moment(ByRef MedX As Double, ByRef MedY As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim MedComp As Double
            ' This is the vector resultant, so signs are lost. For example, 30 and 40 give 50.
            MedComp = Math.Sqrt(MedX ^ 2 + MedY ^ 2)
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(333) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' M = (Mx'/><e v='2'/><x v=' + My'/><e v='2'/><x v=')'/><e v='0.5'/><x v=' = " & Math.Round(MedComp, 3) & " " & MyI.UnitM & "'/></c></row>")
            End If
            Return MedComp
        End Function

        Public Function Return_v_col(ByRef MyCE As ConcreteSection, ByRef Ned As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String, ByRef Show_Equations As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim v As Double
            If MyCE.Type <> ConcreteSectionType.Circular Then
                ' The circular branch uses h·h·π, so h must be the radius there. With ConvFY of 1,
                ' Ned = 1,000,000, b = 300, h = 400 and fcd = 20 give v = 0.417.
                v = Ned / (b * h * fcd * MyI.ConvFY)
            Else 'circular section
                v = Ned / (h * h * Math.PI * fcd * MyI.ConvFY)
            End If
            tempS &= "Normalized axial force:" & vbNewLine
            tempS &= "v = Ned / (b * h * fcd)= " & Math.Round(v, 3) & vbNewLine
            If Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(200) & "'/></c></row>")
                If MyCE.Type <> ConcreteSectionType.Circular Then
                    MyXML.MyRow.Add("<row><c><x v=' v = '/></c><f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='b · h · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(v, 3) & "'/></c></row>")
                Else
                    MyXML.MyRow.Add("<row><c><x v=' v = '/></c><f v='0'><n><x v='N'/><s v='ED'/></n><d><x v='r · r · π · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(v, 3) & "'/></c></row>")
                End If
            End If
            Return v
        End Function

        'only needed for circular sections
        Public Function Return_mm_circ_col(ByRef MedY As Double, ByRef b As Double, ByRef h As Double, ByRef fcd As Double, ByRef tempS As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Mymy As Double
            ' The moment's sign is dropped and h is taken as the radius. The divisor is 2π·h³·fcd
            ' scaled by ConvFY, and the moment is scaled by ConvLD.
            Mymy = Math.Abs(MedY * MyI.ConvLD) / (2 * Math.PI * h ^ 3 * fcd * MyI.ConvFY)
            tempS &= "Normalized bending moment my:" & vbNewLine
            tempS &= "my = ΜEd,y / (r^2 * d * PI* fcd)= " & Math.Round(Mymy, 3) & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(201) & "m:'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' m = '/></c><f v='0'><n><x v='M'/><s v='Ed'/></n><d><x v='2· π ·r'/><e v='3'/><x v=' · f'/><s v='cd'/></d></f><c><x v=' = " & Math.Round(Mymy, 3) & "'/></c></row>")
            End If
            Return Mymy
        End Function

#End Region
    End Class
End Module
