' Works out shear resistance and shear reinforcement for reinforced concrete column sections and
' caps, and the basic slab design values: concrete and steel design strengths, effective depths,
' the K factor, lever arm, and required and minimum steel area. Most helpers also write report
' text into a TempS string and add rows to MyXML, so the order of calls sets the order of the
' report. The column routine handles the top section (index 1) and then the bottom section (index
' 0). It then turns the resulting spacings and critical lengths into the stirrup position table.
' The slab strength functions convert Fc to the basis of unit system 1 before applying the
' empirical formulas, then convert the result back.
Option Strict Off
Imports VALRANO.Mod_Math
Imports VALRANO.Reports
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

#Region "Shear Force Calculation"


        ''' <summary>
        ''' Gets the concrete-only resistance VRD_C from VRD1 and VRD2 and checks VE2 against it. If
        ''' no shear steel is needed, only the minimum-reinforcement text is built. Otherwise VE1 is
        ''' checked against VRDmax and a spacing is computed from VE1.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Column_Section_EC2(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef VE2 As Double, ByRef VE1 As Double, ByRef Naxial As Double, ByRef ElementType As Integer)

            ' kt affects only fcd, and fcd is used only by VRDmax in the reinforced branch.
            Dim kt As Double = Return_kt(MyI, MyCode)

            Dim CRDC As Double
            Dim K_shear_beams As Double
            Dim pl As Double
            Dim SCP As Double

            Dim D As Double
            Dim Tw As Double
            Dim fck As Double
            Dim fcd As Double
            Dim Z As Double
            Dim V1 As Double
            Dim VRD1 As Double
            Dim VRD2 As Double
            Dim VEd As Double

            Dim VRDmax As Double
            Dim Asw As Double
            Dim S As Double
            Dim VRD_C As Double
            Dim IsShearReinfNeeded As Boolean
            Dim IsMaxShearReinfNeeded As Boolean
            Dim Temp_Shear_Reinf As String


            CRDC = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)
            K_shear_beams = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            pl = Return_pl(MyCE, TempS, MyI, MyXML, True)
            SCP = return_SCP(MyCE, TempS, MyI, MyXML, Naxial)
            D = Return_D(MyCE)
            ' A circular section uses half its diameter H as the web width; every other section
            ' type uses its own Tw.
            If MyCE.Type = ConcreteSectionType.Circular Then
                Tw = MyCE.H / 2
            Else
                Tw = MyCE.Tw
            End If
            fck = MyCE.Fc
            Z = Return_Z(MyCE, TempS, MyI, MyXML)
            V1 = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)


            fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, kt)

            ' VRD1 and VRD2 receive the same CRDC, k, pl and SCP values and the same 0.15
            ' constant, so VRD_C depends on them consistently.
            VRD1 = Return_VRD1(MyCE, CRDC, K_shear_beams, pl, SCP, D, Tw, fck, 0.15, TempS, MyI, MyXML)
            VRD2 = Return_VRD2(MyCE, K_shear_beams, fck, SCP, D, Tw, 0.15, TempS, MyI, MyXML)
            VRD_C = Return_VRDC(VRD1, VRD2, TempS, MyI, MyXML)

            ' The two shear values have separate roles: VE2 decides whether stirrups are needed,
            ' while VE1 drives the VRDmax check and the spacing calculation.
            VEd = VE2
            ' The result comes back through the ByRef IsShearReinfNeeded flag. It is not a return
            ' value.
            Is_Shear_reinf_needed(VEd, VRD_C, TempS, IsShearReinfNeeded, True, MyXML)

            If IsShearReinfNeeded = False Then
                Temp_Shear_Reinf = Return_minimum_shear_reinf_String_Columns(MyCE, Asw, Tw, MyCE.Sh, MyCE.Sh_crit, Z, TempS, MyI, MyXML)
            Else
                VRDmax = Return_VRDmax(MyCE, Tw, Z, fcd, V1, 1, TempS, MyI, MyXML)
                Is_Shear_reinf_needed(VE1, VRDmax, TempS, IsMaxShearReinfNeeded, False, MyXML)
                Asw = Return_Asw(MyCE, TempS, MyI, MyXML)
                ' The spacing is read back from MyCE.Sh on the next line, so this call must come
                ' before S and the placed-reinforcement text are taken.
                Return_Calculated_Spacing_String(MyCE, Z, MyCE.Sh, TempS, MyI, MyXML, VE1, MyCode)
                S = MyCE.Sh
                Dim pwmin As Double = Return_pw_min(MyCE, TempS, MyI, MyXML)
                Temp_Shear_Reinf = Return_Placed_Shear_Reinf_String(MyCE, Asw, Tw, pwmin, MyCE.Sh, Z, TempS, MyI, MyXML, ElementType)
            End If

        End Sub

        ''' <summary>
        ''' Writes the report headings, then runs the section calculation for top and bottom with
        ''' forces fetched by the matching index. After that it stores integer spacings, fixes the
        ''' first-bar offsets and critical lengths, and builds the position table. Both section
        ''' calls must finish first, because they set Sh and Sh_crit, which everything after them
        ''' reads.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Column(ByRef MyCE As ConcreteElement, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation)


            'START TOP SIDE OF SHEAR REINFORCEMENT
            Calc_progress_S_Column_Shear_Top = " " & vbNewLine
            Calc_progress_S_Column_Shear_Top = "********************************" & vbNewLine
            Calc_progress_S_Column_Shear_Top &= "Shear Reinforcement Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Top &= "********************************" & vbNewLine
            Calc_progress_S_Column_Shear_Top &= " " & vbNewLine
            Calc_progress_S_Column_Shear_Top &= "Top Column Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Top &= "-----------------------" & vbNewLine
            '-----------------------------------
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' The XML report gets its own heading rows alongside the plain-text progress string,
            ' so both outputs describe the same steps.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(221) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='******************************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(219) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")
            '-----------------------------------
            Dim Using_code_formula_for_shear_forces(1) As Boolean
            ' Index 1 selects the top end for shear forces, axial force and moment; the same index
            ' is used for MyCE.Sections(1) below.
            Dim VE1 As Double = Return_VE1(MyCE, 1)
            Dim VE2 As Double = Return_VE2(MyCE, 1)
            Dim Naxial As Double = Return_Ned(MyCE, 1)
            Dim MEdy As Double = Return_MedY(MyCE, 1)
            ' Each end gets its own element of Using_code_formula_for_shear_forces, and both ends
            ' pass ElementType 1.
            Calculate_Shear_Reinforcement_for_Column_Section(MyCE.Sections(1), Calc_progress_S_Column_Shear_Top, MyXML, MyCode, MyI, Using_code_formula_for_shear_forces(0), VE2, VE1, Naxial, 1, MEdy)


            'END OF TOP SIDE OF SHEAR REINFORCEMENT
            'START BOTTOM SIDE OF SHEAR REINFORCEMENT
            Calc_progress_S_Column_Shear_Bot = " " & vbNewLine
            Calc_progress_S_Column_Shear_Bot &= "Bottom Column Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Bot &= "-----------------------" & vbNewLine
            '-----------------------------------
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(220) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------------------------------'/></c></row>")
            '-----------------------------------


            VE1 = Return_VE1(MyCE, 0)
            ' The same locals are reused for the bottom end, so the top values must already have
            ' been consumed by the call above.
            VE2 = Return_VE2(MyCE, 0)
            Naxial = Return_Ned(MyCE, 0)
            MEdy = Return_MedY(MyCE, 0)

            Calculate_Shear_Reinforcement_for_Column_Section(MyCE.Sections(0), Calc_progress_S_Column_Shear_Bot, MyXML, MyCode, MyI, Using_code_formula_for_shear_forces(1), VE2, VE1, Naxial, 1, MEdy)


            'END OF BOTTOM SIDE OF SHEAR REINFORCEMENT

            MyCE.Sections(1).Shear_Spacing = Int(MyCE.Sections(1).Sh)
            ' Int truncates toward zero. For example, an Sh of 17.8 is stored as 17, and an
            ' Sh_crit of 9.9 as 9.
            MyCE.Sections(1).Shear_Spacing_Critical = Int(MyCE.Sections(1).Sh_crit)
            MyCE.Sections(0).Shear_Spacing = Int(MyCE.Sections(0).Sh)
            MyCE.Sections(0).Shear_Spacing_Critical = Int(MyCE.Sections(0).Sh_crit)
            ' The non-critical spacing is the smaller of the two untruncated spacings. For
            ' example, Sh values of 15.6 and 20 give 15.6, not 15.
            MyCE.ShearReinfSpacing_NotCritical = Math.Min(MyCE.Sections(0).Sh, MyCE.Sections(1).Sh)

            ' Both ends start their first bar 0.05 in from the end, with no extra offset. These
            ' values are subtracted in the Lmid formula below.
            MyCE.L_first_bar_Start = 0.05
            MyCE.L_first_bar_End = 0.05
            MyCE.L_offser_Start = 0
            MyCE.L_offset_End = 0

            Dim L As Double = MyCE.L, Lcrit As Double, Lmid As Double

            ' Outside ACI, the stored Lcrit_Start is used for both ends. Under ACI, half the
            ' bottom section depth, scaled by ConvDX, replaces both Lcrit_Start and Lcrit_End.
            If ConcreteCodes(CurrentConcreteCode).IsACI = False Then
                Lcrit = MyCE.Lcrit_Start
                ' The middle zone is what remains after two critical zones and two first-bar
                ' offsets. For example, L=3.0 and Lcrit=0.6 give 3.0-1.2-0.05-0.05=1.7. A negative
                ' result is clamped to 0.
                Lmid = Math.Max(L - 2 * Lcrit - MyCE.L_first_bar_Start - MyCE.L_first_bar_End, 0)
            Else
                Dim D As Double = Return_D(MyCE, 0) * MyI.ConvDX
                Lcrit = D / 2
                MyCE.Lcrit_End = D / 2
                MyCE.Lcrit_Start = D / 2
                Lmid = Math.Max(L - 2 * Lcrit - MyCE.L_first_bar_Start - MyCE.L_first_bar_End, 0)
            End If

            ' L, Lcrit and Lmid go to the position table as separate values. Only MyCE carries the
            ' updated spacings and offsets.
            Calculate_shear_reinf_possition_table_columns(MyCE, L, Lcrit, Lmid, MyI)

        End Sub


        'Functions for Shear Force Calculation for Caps
        Public Function Calculate_Shear_CAP_Section_EC2(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef Naxial As Double, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef IsTopSideB As Boolean)

            ' Returns the cap shear capacity. Without stirrups this is the smaller of VRD_C and
            ' VRD_max. Unlike the column routines, CRDC is built from a fixed 1.5, and pl follows
            ' the IsTopSideB flag. Steel strength Fywd is Fy divided by gSteel.
            Dim kt As Double = Return_kt(MyI, MyCode)

            Dim CRDC As Double
            Dim K_shear_beams As Double
            Dim pl As Double
            Dim SCP As Double
            Dim D As Double
            Dim Tw As Double
            Dim fck As Double
            Dim fcd As Double
            Dim Z As Double
            Dim V1 As Double
            Dim VRD1 As Double
            Dim VRD2 As Double
            Dim VRD_C As Double
            Dim VRD_max As Double
            Dim Asw As Double
            Dim VR_steel_Calc As Double
            Dim Fywd As Double = MyCE.Fy / MyCode.gSteel
            Dim pwmin As Double
            CRDC = Return_CRDC(1.5, TempS, MyI, MyXML)
            K_shear_beams = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            pl = Return_pl(MyCE, TempS, MyI, MyXML, IsTopSideB)
            SCP = return_SCP(MyCE, TempS, MyI, MyXML, Naxial)
            D = Return_D(MyCE)
            If MyCE.Type = ConcreteSectionType.Circular Then
                Tw = MyCE.H / 2
            Else
                Tw = MyCE.Tw
            End If
            fck = MyCE.Fc
            Z = Return_Z(MyCE, TempS, MyI, MyXML)
            V1 = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)


            fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, kt)


            VRD1 = Return_VRD1(MyCE, CRDC, K_shear_beams, pl, SCP, D, Tw, fck, 0.15, TempS, MyI, MyXML)
            VRD2 = Return_VRD2(MyCE, K_shear_beams, fck, SCP, D, Tw, 0.15, TempS, MyI, MyXML)
            VRD_C = Return_VRDC(VRD1, VRD2, TempS, MyI, MyXML)
            VRD_max = Return_VRDmax(MyCE, Tw, Z, fcd, V1, 1, TempS, MyI, MyXML)

            ' This value is the result whenever Asw is 0, because the function value is only
            ' overwritten inside the If below.
            Calculate_Shear_CAP_Section_EC2 = Math.Min(VRD_C, VRD_max)

            Asw = Return_Asw(MyCE, TempS, MyI, MyXML)


            ' With stirrups present, the result is replaced by the larger of the steel capacity
            ' and VRD_C, still limited by VRD_max.
            If Asw > 0 Then
                ' VR_Steel returns 0 when Sh is not positive, so the Max below then falls back to
                ' VRD_C.
                VR_steel_Calc = VR_Steel(Asw, Fywd, MyCE.Sh, D, MyI)
                pwmin = Return_pw_min(MyCE, TempS, MyI, MyXML)
                ' Example: steel 120, VRD_C 80 and VRD_max 300 give 120. If the steel capacity
                ' were 350, the result would be capped at 300.
                Calculate_Shear_CAP_Section_EC2 = Math.Min(Math.Max(VR_steel_Calc, VRD_C), VRD_max)
            End If


        End Function


        ''' <summary>
        ''' Computes Asw·Fyd·ConvFY·d/s. For example, Asw=1, Fyd=400, ConvFY=1, d=0.5 and s=0.2 give
        ''' 1000. When s is 0 or negative the body is skipped and the Double default of 0 is
        ''' returned.
        ''' </summary>
        Public Function VR_Steel(ByRef Asw As Double, ByRef Fyd As Double, ByRef s As Double, ByRef d As Double, ByRef MyI As ProjectInformation) As Double
            If s > 0 Then
                VR_Steel = Asw * Fyd * MyI.ConvFY * d / s
            End If
        End Function

        ''' <summary>
        ''' Returns the section's design shear resistance. The axial force enters SCP only when
        ''' OptIncludeAxial is set. When OptTreatAsSlab is set, the stirrup area comes from the
        ''' vertical bar layout and VRD_c is the fallback. Every result is capped at VRD_max.
        ''' </summary>
        Public Function EC2_Column_Shear_Capacity(ByRef MyCE As ConcreteSection, ByRef OptTreatAsSlab As Boolean, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef OptIncludeAxial As Boolean, ByRef Naxial1 As Double) As Double
            '===============================================================================================================
            '=Column Section ShearCapacity            
            Dim VRD1 As Double
            Dim VRD2 As Double
            Dim VRD_c As Double
            Dim VRD_max As Double
            Dim VRD_steel As Double
            Dim VRD_Limit As Double
            Dim Asw As Double
            Dim K_Shear As Double
            Dim CRDC As Double
            Dim PL As Double
            Dim D As Double
            Dim Tw As Double
            Dim fck As Double
            Dim fcd As Double
            Dim SCP As Double
            Dim Z As Double
            Dim V1 As Double
            Dim String_Temp_place As String
            Dim fywd As Double
            Dim Naxial As Double = 0
            ' When OptIncludeAxial is off, Naxial stays 0 whatever Naxial1 holds.
            If OptIncludeAxial = True Then Naxial = Naxial1


            Dim Fi As Double
            Fi = MyCE.Theta
            Fi *= Math.PI / 180
            ' Theta is converted from degrees to radians and clamped to the range from
            ' 0.38048177693476387 to π/4. For example, 10° is raised to the lower bound, 60° is
            ' lowered to π/4, and 30° (about 0.5236 rad) is kept.
            Fi = Math.Max(Fi, 0.38048177693476387)
            Fi = Math.Min(Fi, Math.PI / 4)

            Dim kt As Double = Return_kt(MyI, MyCode)
            MyXML.Add_SimpleEqual("K", "t", Math.Round(kt, 3), " by code")


            ' The text these helpers append goes into a local string and is not returned; only the
            ' MyXML rows reach the caller.
            CRDC = Return_CRDC(MyCode.gConc, String_Temp_place, MyI, MyXML)
            K_Shear = Return_k_shear_beams(MyCE, String_Temp_place, MyI, MyXML)
            PL = Return_pl(MyCE, String_Temp_place, MyI, MyXML, True)
            SCP = return_SCP(MyCE, String_Temp_place, MyI, MyXML, Naxial)
            D = Return_D(MyCE)

            If MyCE.Type = ConcreteSectionType.Circular Then
                Tw = MyCE.H / 2
                MyXML.Add_SimpleEqual("Diameter OD", "", Math.Round(MyCE.H, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_TwoParameterMultiply("b",
                                     "w",
                                     "0.5",
                                     "",
                                     "OD",
                                     "",
                                     Math.Round(Tw, MyI.RoundDX),
                                     MyI.UnitD)
            Else
                Tw = MyCE.Tw


                MyXML.Add_SimpleEqual("Diameter b", "", Math.Round(MyCE.Tw, MyI.RoundDX), MyI.UnitD)
            End If
            fck = MyCE.Fc
            MyXML.Add_SimpleEqual("f", "ck", Math.Round(fck, MyI.RoundF), MyI.UnitE)
            Z = Return_Z(MyCE, String_Temp_place, MyI, MyXML)
            V1 = Return_V1(MyCE, String_Temp_place, MyI, MyXML, MyCode)
            fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, kt, MyXML, MyI)
            fywd = Return_Fyd(MyCode, MyCE.Fy, MyCode.gSteel, MyXML, MyI)


            VRD1 = Return_VRD1(MyCE, CRDC, K_Shear, PL, SCP, D, Tw, fck, 0.15, String_Temp_place, MyI, MyXML)
            VRD2 = Return_VRD2(MyCE, K_Shear, fck, SCP, D, Tw, 0.15, String_Temp_place, MyI, MyXML)
            VRD_c = Return_VRDC(VRD1, VRD2, String_Temp_place, MyI, MyXML)
            VRD_max = Return_VRDmax(MyCE, Tw, Z, fcd, V1, 1, String_Temp_place, MyI, MyXML)

            ' In slab mode, Asw is the bar area Rv.Ast spread over width Bf at spacing Sv. For
            ' example, Ast=0.5, Bf=100 and Sv=20 give 2.5. The area is set only when both Sh and
            ' Sv are positive, otherwise it stays 0.
            If OptTreatAsSlab = False Then
                Asw = Return_Asw(MyCE, String_Temp_place, MyI, MyXML)
            Else
                If MyCE.Sh > 0 And MyCE.Sv > 0 Then
                    Asw = MyCE.Rv.Ast * MyCE.Bf / MyCE.Sv
                End If
            End If

            ' For a column without stirrups and not in slab mode, VRD_Limit stays 0. VRD_c is used
            ' as the limit only in slab mode.
            If Asw > 0 Then
                VRD_steel = EC2_ShearCapacity_Steel(Asw, MyCE.Sh, D, fywd, Fi, MyXML, MyI)
                VRD_Limit = VRD_steel
            Else
                If OptTreatAsSlab = True Then VRD_Limit = VRD_c
            End If
            ' When the cap applies, an extra report row records that VRD_max governs.
            If VRD_Limit > VRD_max Then
                MyXML.Add_SimpleEqual("Shear strength limited by V", "Rd,max", Math.Round(VRD_max, MyI.RoundF), MyI.UnitF)
                VRD_Limit = VRD_max
            End If
            Return VRD_Limit

        End Function

        ''' <summary>
        ''' Computes the stirrup resistance (Asw/s)·0.9·d·cot θ·fywd·ConvFY and logs it as one
        ''' three-factor report row. For example, Asw/s=5, d=0.5, θ=π/4 (cot 1), fywd=435 and
        ''' ConvFY=1 give 5·0.45·435=978.75.
        ''' </summary>
        Public Function EC2_ShearCapacity_Steel(ByRef Asw As Double, ByRef s As Double, ByRef d As Double, ByRef fywd As Double, ByRef theta As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Vrds As Double

            Vrds = Asw / s * 0.9 * d * (1 / Math.Tan(theta)) * fywd * MyI.ConvFY

            MyXML.Add_ThreeParameterMultiply("Shear capacity V",
                                            "st",
                                            "0.9 (d/s) A",
                                            "sw",
                                            "f",
                                            "ywd",
                                            "cot" & "(" & GREEK_THETA & ")",
                                            "",
                                            Math.Round(Vrds, MyI.RoundF),
                                            MyI.UnitF)


            Return Vrds
        End Function

#End Region


#Region "Return Values"

        ''' <summary>
        ''' Mean concrete strength fck+8 for section 0. Fc is first scaled from the project unit
        ''' system to the unit system 1 basis, 8 is added there, and the sum is scaled back. This
        ''' keeps the +8 in the units the formula expects.
        ''' </summary>
        Public Function Return_Fcm_Slab(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation) As Double

            Dim Temp_Fck As Double
            Temp_Fck = MyCE.Sections(0).Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Return_Fcm_Slab = Temp_Fck + 8
            Return_Fcm_Slab = Return_Fcm_Slab * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End Function
        ''' <summary>
        ''' Mean tensile strength of section 0, returned in project units and rounded to 3 decimals.
        ''' Both branches work on values converted to the unit system 1 basis.
        ''' </summary>
        Public Function Return_Fctm(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation) As Double
            'Equation 1.6(1.8)
            Dim Fcm As Double
            Dim temp_fck As Double = MyCE.Sections(0).Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Fcm = Return_Fcm_Slab(MyCE, MyI)
            ' Return_Fcm_Slab returns project units, so it is converted back to the unit system 1
            ' basis before the logarithm formula uses it.
            Fcm = Fcm * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc



            'Equation 1.5
            If temp_fck < 50 Then

                ' Below 50 the power formula is used. For example, fck=30 gives
                ' 0.3·30^(2/3)=0.3·9.655≈2.897. From 50 upward, 2.12·ln(1+fcm/10) applies instead.
                Return_Fctm = 0.3 * temp_fck ^ (2 / 3)

            Else
                Return_Fctm = 2.12 * Math.Log(1 + (Fcm / 10))

            End If

            ' The result is converted back to project units before rounding, so callers such as
            ' Return_As_min_calc get project units.
            Return_Fctm = Return_Fctm * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc

            Return_Fctm = Math.Round(Return_Fctm, 3)

        End Function

        Public Function Return_Fcd_Slab(ByRef MyCE As Slab_RC,
                                          ByRef Section_index As Integer,
                                          ByRef tempCode_g As Double,
                                          ByRef tempCode_kt As Double,
                                          ByRef tempCode_acc As Double) As Double
            ' fcd = acc·Fc/γ, rounded to 3 decimals. For example, acc=1, Fc=30 and γ=1.5 give 20.
            ' kt is not applied here.
            Return_Fcd_Slab = tempCode_acc * MyCE.Sections(Section_index).Fc / tempCode_g
            Return_Fcd_Slab = Math.Round(Return_Fcd_Slab, 3)

        End Function
        Public Function Return_Fcd_Slab_with_string(ByRef MyCE As Slab_RC,
                                          ByRef Section_index As Integer,
                                          ByRef tempCode_g As Double,
                                          ByRef tempCode_kt As Double,
                                          ByRef tempCode_acc As Double,
                                          ByRef MyXML As MyXML_Result) As Double
            ' Unlike Return_Fcd_Slab, this version also multiplies by kt, so the two can differ
            ' whenever kt is not 1.
            Return_Fcd_Slab_with_string = tempCode_kt * tempCode_acc * MyCE.Sections(Section_index).Fc / tempCode_g
            Return_Fcd_Slab_with_string = Math.Round(Return_Fcd_Slab_with_string, 3)

            ' The report row is added only when Version_Show_Equations is set; the return value is
            ' the same either way.
            If Version_Show_Equations = True Then
                Dim row As Object = "<row>" &
"<c><x v='f'/><s v='cd'/><x v=' = kt · acc · '/></c>" &
"<f v='0'><n><x v='fck'/></n><d><x v='γc'/></d></f>" &
"<c><x v=' = " & Math.Round(Return_Fcd_Slab_with_string, 3) & " MPa'/></c>" &
"</row>"
                MyXML.MyRow.Add(row)
            End If

        End Function


        ''' <summary>
        ''' fyd = Fy/γ for the given section, rounded to 3 decimals. For example, 500/1.15 gives
        ''' 434.783.
        ''' </summary>
        Public Function Return_Fyd_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef MyXML As MyXML_Result) As Double
            Return_Fyd_slab = MyCE.Sections(Section_index).Fy / tempCode_g
            Return_Fyd_slab = Math.Round(Return_Fyd_slab, 3)
        End Function
        Public Function Return_Fyd_slab_with_string(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef MyXML As MyXML_Result) As Double
            Return_Fyd_slab_with_string = MyCE.Sections(Section_index).Fy / tempCode_g
            Return_Fyd_slab_with_string = Math.Round(Return_Fyd_slab_with_string, 3)
            If Version_Show_Equations = True Then
                Dim row As Object = "<row>" &
"<c><x v='f'/><s v='yd'/><x v=' = '/></c>" &
"<f v='0'><n><x v='fyk'/></n><d><x v='γs'/></d></f>" &
"<c><x v=' = " & Math.Round(Return_Fyd_slab_with_string, 3) & " MPa'/></c>" &
"</row>"
                MyXML.MyRow.Add(row)
            End If
        End Function

        ''' <summary>
        ''' Only the direction with the larger moment gets the outer bar layer. Its depth is
        ''' H−C−half its bar diameter, and the other depth is reduced by both half diameters. For
        ''' example, H=200, C=25, DiaX=12, DiaY=10 with Mx larger give Dx=169 and Dy=158. Equal
        ''' moments take the Else branch, which puts Y outermost. Only the first bar of Rx and Ry is
        ''' used.
        ''' </summary>
        Public Sub Calc_D_Slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef Dx As Double, ByRef Dy As Double, ByRef myI As ProjectInformation)
            Dim H As Double
            Dim C As Double
            Dim DiaX As Double
            Dim DiaY As Double
            H = MyCE.Sections(Section_index).h
            C = MyCE.Sections(Section_index).C
            DiaX = MyCE.Sections(Section_index).Rx(0).D
            DiaY = MyCE.Sections(Section_index).Ry(0).D

            If MyCE.Mx(1) > MyCE.Myy(1) Then
                Dx = H - C - DiaX / 2
                Dy = Dx - DiaX / 2 - DiaY / 2
            Else
                Dy = H - C - DiaY / 2
                Dx = Dy - DiaY / 2 - DiaX / 2
            End If


        End Sub

        ''' <summary>
        ''' Returns the value K 
        ''' </summary>
        ''' <param name="MyCE">Slab Element'Slab Section</param>
        ''' <param name="Msd">Design Moment</param>
        ''' <param name="d">Effective Depth</param>
        ''' <param name="TempCode_g">code multiplier g_concrete</param>
        ''' <returns>Double</returns>
        ''' <remarks></remarks>
        Public Function Return_K_Slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef Msd As Double, ByRef d As Double, ByRef TempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            ' fcd takes kt and acc from the globally selected concrete code, while γ comes from
            ' the argument.
            Dim fcd As Double
            Dim mulx As Double
            fcd = Return_Fcd_Slab(MyCE, Section_index, TempCode_g, ConcreteCodes(CurrentConcreteCode).kt, ConcreteCodes(CurrentConcreteCode).acc)
            mulx = MyI.ConvLD

            ' ConvLD appears in both numerator and denominator, so K is effectively
            ' |M|/(d²·fcd·ConvFY). The sign of the moment never affects K.
            Return_K_Slab = Math.Abs(Msd * MyI.ConvLD) / (mulx * d ^ 2 * fcd * MyI.ConvFY)

        End Function

        ''' <summary>
        ''' Returns the lever-arm ratio z/d. Callers multiply it by d in Return_Momentarm to get z.
        ''' For example, K=0.1 gives 0.5·(1+√0.647)≈0.902. When the root term is 0 or negative, 0.5
        ''' is returned instead.
        ''' </summary>
        Public Function ReturnX_d_slab(ByRef K As Double) As Double
            'REF: Reinforced Concrete Design to Eurocodes 5th Edition::::::::::::::::::::::::::Equation 3.14_3.15
            If (1 - 3.53 * K) > 0 Then
                ReturnX_d_slab = 0.5 * (1 + Math.Sqrt(1 - 3.53 * K))
            Else
                ReturnX_d_slab = 0.5
            End If

        End Function

        Public Function Return_Momentarm(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef X_d As Double, ByRef D As Double) As Double
            Return_Momentarm = X_d * D
        End Function
        Public Function As_req_slab(ByRef MyCE As Slab_RC,
                           ByRef Section_index As Integer,
                           ByRef M As Double,
                           ByRef As_min As Double,
                           ByRef TempS As String,
                           ByRef ShowString As Boolean,
                           ByRef MyI As ProjectInformation,
                           ByRef MyCode As ConcreteCode,
                           ByRef MyXML As MyXML_Result,
                           ByRef AST_Comp As Double,
                           ByRef RebarSteel() As StructuralMaterial) As Double
            ' EC2 runs a chain: K from Dx, then the ratio from K, then lever arm z = ratio·Dx,
            ' then the steel area. ACI hands |M| to the ACI rectangular routine. Under any other
            ' code the function returns 0.
            If MyCode.IsEC2 = True Then
                Dim K As Double = Return_K_Slab(MyCE, Section_index, M, MyCE.Sections(Section_index).Dx, MyCode.gConc, MyI)
                Dim X As Double = ReturnX_d_slab(K)
                Dim z As Double = Return_Momentarm(MyCE, 2, X, MyCE.Sections(Section_index).Dx)
                As_req_slab = EC2_As_req_slab(MyCE, Section_index, z, M, As_min, TempS, ShowString, MyI, MyCode, MyXML)

            ElseIf MyCode.IsACI = True Then
                As_req_slab = ACI_RECT_TensileArea(MyCE.Sections(Section_index), Math.Abs(M), MyI, MyCode, MyXML, AST_Comp, RebarSteel)
            End If


        End Function


        ''' <summary>
        ''' The parameter x holds the lever arm z computed by As_req_slab. The required area is the
        ''' larger of the moment-based value and As_min. Text is appended to TempS, so earlier
        ''' content is kept.
        ''' </summary>
        Public Function EC2_As_req_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef x As Double, ByRef M As Double, ByRef As_min As Double, ByRef TempS As String, ByRef ShowString As Boolean, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result) As Double
            'EC2 1.1.3.4 equation 6.1
            Dim fyd As Double


            ' The steel factor is a fixed 1.15 rather than MyCode.gSteel, so a code with a
            ' different steel factor does not change this result.
            fyd = Return_Fyd_slab(MyCE, Section_index, 1.15, MyXML)

            Dim As_req As Double

            ' The area is |M·ConvLD|/(fyd·z·ConvFY), rounded to RoundA. A negative moment gives
            ' the same area as a positive one.
            As_req = Math.Round(Math.Abs(M * MyI.ConvLD) / (fyd * x * MyI.ConvFY), MyI.RoundA)

            TempS += "Required longitudinal reinforcement:" & vbNewLine
            TempS += "Asreq = M / (fyd * x)= " & As_req & " " & MyI.UnitA & vbNewLine

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(300) & "'/></c></row>")
                Dim row As Object = "<row>" &
"<c><x v='A'/><s v='s,req'/><x v=' = '/></c>" &
"<f v='0'><n><x v='M'/></n><d><x v='f'/><s v='yd'/><x v=' · x'/></d></f>" &
"<c><x v=' = " & As_req & " cm'/><e v='2'/></c>" &
"</row>"
                MyXML.MyRow.Add(row)
            End If

            'Minimum longitudinal reinforcement
            As_req = Math.Max(As_req, As_min)

            ' The As_min floor is applied only after the first text line and report row, so the
            ' report shows the unfloored value before the governing one.
            TempS += "Asreq = Max{Asreq,As_min} = " & As_req & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations = True Then
                Dim row As Object = "<row>" &
"<c><x v='A'/><s v='s,req'/><x v=' = Max{A'/><s v='s,req'/><x v=',A'/><s v='s,min'/><x v='} = " & As_req & " cm'/><e v='2'/></c>" &
"</row>"
                MyXML.MyRow.Add(row)
            End If
            Return As_req

        End Function
        ''' <summary>
        ''' Computes 0.26·fctm·ConvLD·d/fyk, rounded to RoundA. For example, fctm=2.9 and fyk=500
        ''' give about 0.001508 times ConvLD·d. fyk and fctm always come from section 0, whatever
        ''' Section_index is passed.
        ''' </summary>
        Public Function Return_As_min_calc(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            '•	As_min should be maintained even if the slab is simply supported.
            '9.2.1.1 - As,min = flcm ∙ bt ∙ d / fyk


            Dim ConvLD As Double = MyI.ConvLD
            Dim fyk As Double
            Dim fctm As Double
            fyk = MyCE.Sections(0).Fy
            fctm = Return_Fctm(MyCE, MyI)

            Return_As_min_calc = 0.26 * fctm * ConvLD * d / fyk
            Return_As_min_calc = Math.Round(Return_As_min_calc, MyI.RoundA)

            TempS += "Minimum longitudinal reinforcement independently of the slab support:" & vbNewLine
            TempS += "As_min_calc = 0.26 * Fctm * b * d / Fyk= " & Return_As_min_calc & " " & MyI.UnitA & vbNewLine

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(301) & "'/></c></row>")
                Dim row As Object = "<row>" &
"<c><x v='A'/><s v='s,min,calc'/><x v=' = 0.26 · F'/><s v='ctm'/><x v=' · b · '/></c>" &
"<f v='0'><n><x v='d'/></n><d><x v='f'/><s v='yk'/></d></f>" &
"<c><x v=' = " & Return_As_min_calc & " cm'/><e v='2'/></c>" &
"</row>"
                MyXML.MyRow.Add(row)
            End If

        End Function

#End Region

    End Class
End Module
