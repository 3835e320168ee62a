Option Strict Off
Imports Microsoft.VisualBasic.Strings
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.mod_ConcreteSteel
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_Section_Properties
Imports VALRANO.MOD_MaterialPropertyTypes
Imports VALRANO.MOD_ShellSectionsX
Imports VALRANO.MOD_GlobalProgram
Imports VALRANO.mod_BeamMoment
Imports VALRANO.MOD_Loads

Partial Module MOD_RCsolver_Calculations

    Partial Class RCsolver

        Function ACI_Vcap_Rect_Slab(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation)
            Dim cVc As Double
            Dim fVc As Double
            Dim AVcap As Double
            Dim d As Double

            Dim Ast As Double
            Dim Vs1 As Double

            cVc = ACI_318_2011_Shear_stress_vc(CE.Fc, MyXML, MyI)

            'Ensure to use the correct Ash and A_steel
            If (OptLookAtBot = False) Then
                ' d uses the cover of the first bar row of the chosen face, so that row list must
                ' not be empty.
                d = CE.H - CE.RStop(0).C
            Else
                d = CE.H - CE.RSbot(0).C
            End If
            Dim s As Double
            s = CE.Sh

            fVc = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            AVcap = ACI_Return_PHI_Vc(fVc, CC.Fv, cVc, MyXML, MyI)

            ' With either spacing at zero, Vs1 stays 0 and the capacity is concrete only. This
            ' also keeps the division by Sh below off zero.
            If (CE.Sh > 0 And CE.Sv > 0) Then
                ' For example, Rv.Ast = 0.2, Bf = 12 and Sh = 6 give 0.4.
                Ast = CE.Rv.Ast * CE.Bf / CE.Sh ' The area from each face per distance.
                Vs1 = ACI_Shear_ResistanceSteel(CC.Fv, Ast, CE.Fy, s, d, MyXML, MyI)
                Dim maxVc As Double

                maxVc = ACI_MaxShearReinforcementStrength(AVcap, CC.Fv, MyXML, MyI)
                ' The steel part is capped at maxVc, and the report line is written only when the
                ' cap applies.
                If (Vs1 > maxVc) Then
                    MyXML.Add_SimpleEqual("Shear strength due to steel limited by maximum permitted value V", "r.max", Math.Round(maxVc, MyI.RoundF), MyI.UnitF)
                    Vs1 = Math.Min(Vs1, maxVc)
                End If
            End If

            ACI_Vcap_Rect_Slab = Vs1 + AVcap

            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Math.Round(ACI_Vcap_Rect_Slab, MyI.RoundF), MyI.UnitF)

        End Function
        Function GFRP_LRFD_ShearCapacity(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef M As MOD_GFRP_Material.GFRP_Material, ByRef CC As MOD_Concrete.ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByRef MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef LookAtX As Boolean, ByRef OptLookAtBot As Boolean, ByRef PHI_MAT As Double) As Double
            'It wil also verify that the reinforcing is good for the strength I calculate.   It will be good if I use the minimum reinforcing.  if not

            Dim Av As Double
            'We need to calculate the stress in the concrete and finally the contribution of the rebar.

            Av = GFRP_DesignCode.ReturnConcreteShearArea(C, LookAtX, OptLookAtBot, MyXML, MyI) 'This is the shear area here

            Dim fc As Double = C.Fc


            Dim fVs As Double = 0  'Notice that fV is in psi
            Dim fVc As Double = GFRP_Shear_stress_vc(C, fc, MyXML, MyI, M)

            Dim Vc As Double = fVc * Av
            Dim PHI_Vs As Double


            Dim Vf As Double

            PHI_Vs = GFRP_DesignCode.Return_Vf_LRFD(M, PHI_MAT, C, MyI, OptLookAtBot, MyXML, OptTreatAsSlab, Vf)

            ' The 0.75 factor multiplies both the rebar and the concrete parts.
            GFRP_LRFD_ShearCapacity = 0.75 * (PHI_Vs + Vc) 'The Phi V capacity.  This is full capacity for design. Service limit is much lower.

            ' Slabs always run the spacing, size and area checks. A non-slab with Vf = 0 skips
            ' them all, so Smax keeps the caller's value.
            Dim CheckSmax As Boolean = True  'If we are treating the section as a slab then we don't have to check Smax.  Smax = 0.5d IF NOT A SLAB IT CAN NEVER EXCEED 18 INCHES ACCORDING TO ACI 440 APPENDIX C.4
            If OptTreatAsSlab = False Then
                If Vf = 0 Then
                    CheckSmax = False ' No check required, but the section is not good for the loading.
                    MeetsSmax = True
                End If
            End If

            ' This is reset on every call. Only the minimum size or minimum area checks below can
            ' clear it.
            V_RebarIsGood = True

            If CheckSmax = True Then
                Dim VMin As Double
                Smax = GFRP_DesignCode.MaxShearReinfSpacing(C, MyI)

                If C.Sv > Smax Then
                    MeetsSmax = False
                Else
                    MeetsSmax = True
                End If

                Dim MeetsMinSize As Boolean =
           GFRP_DesignCode.MeetsMinShearReinfSize(C, MyI, VMin)

                If MeetsMinSize = False Then
                    V_RebarIsGood = False
                End If

                'Check for minimum area of steel that we have to have for the shear provided.

                Dim Avf_Minimum As Double = GFRP_DesignCode.MinShearReinfArea(C, M, MyI)  'Minimum area per distance.

                'What limits PHI_Vs is whether our reinforcing is large enough (or min enough)
                If Vf < Avf_Minimum Then
                    V_RebarIsGood = False
                End If

            End If

        End Function
        Function GFRP_Shear_stress_vc(ByRef C As ConcreteSection, ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef M As GFRP_Material) As Double
            'Calcualate the shear stress resisted by the GFR.

            Dim convertedfc As Double = fc
            ' The stress formula works in base units, so fc is scaled into them first and the
            ' result is scaled back at the end. For UnitSystem 1 the ratio is 1.
            If MyI.UnitSystem > 1 Then  'Not in DEEPEX dimensions so convert to it.
                convertedfc = convertedfc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc  'convert the value of fc to MPA.
            End If
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(convertedfc, 2), " psi")

            Dim vc1 As Double
            Dim vs2 As Double
            Dim Kstandard As Double
            Dim Kfactor As Double

            vc1 = 5 * Math.Sqrt(convertedfc)
            Kfactor = GFRP_Kfactor(M, C, MyI)
            Kstandard = 5 * Kfactor 'Note that for all practical purposes, the GFRP K value is considered to be smaller than 1 according to ACI440 section 8.6.5
            ' This gives 0.158 K sqrt(fc). For example, K = 0.0613 and fc = 4000 give 0.158 *
            ' 0.0613 * 63.25, about 0.61.
            vs2 = 0.0316 * Kstandard * Math.Sqrt(convertedfc)

            MyXML.Add_TwoParameterAdd("f", "vc", "f", "vc1", "f", "vs2", Math.Round(vs2, 2), " psi")

            Dim convertedVs2 = Math.Max(vs2, 0)  'This cannot go negative.
            ' This always runs; for UnitSystem 1 both factors are UnitConvert(0) and the value is
            ' unchanged.
            convertedVs2 = convertedVs2 * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc

            MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(convertedVs2, MyI.RoundF), MyI.UnitFy)

            GFRP_Shear_stress_vc = convertedVs2
        End Function
        Function GFRP_Kfactor(ByRef M As GFRP_Material, ByRef C As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            'This is the ACI 440 Calculation for the K factor.
            'K = sqrt(2pn + (pn)^2)

            Dim p As Double  'The area ratio in terms of the overall Area
            Dim n As Double  'ratio of modulus of elasticity E(GFRP)/E(concrete)

            'n value
            Dim Afrp As Double = C.ReturnTotalLongBarArea
            Dim BestBar As Rebar = C.ReturnMaxBar 'Use this as the reference bar
            Dim Efrp As Double = M.E

            ' C.E must be nonzero or n becomes infinite.
            n = Efrp / C.E

            'p value
            p = Afrp / C.Return_Area(False, MyI)

            'Back to calculate K

            ' K = sqrt(2pn + (pn)^2) - pn. For example, p = 0.01 and n = 0.2 give pn = 0.002,
            ' sqrt(0.004004) = 0.06328, so K is about 0.0613.
            GFRP_Kfactor = Math.Pow(((2 * p * n) + Math.Pow((p * n), 2)), 0.5) - (p * n)
        End Function

    End Class


End Module
