' Implements ACI 318 design checks for reinforced concrete: minimum and maximum steel areas for
' beams and columns, maximum tension bar spacing, slab shrinkage steel and slab bar spacing, and
' the tension and compression steel a rectangular section needs for a given moment. Each function
' returns its value in project units and also writes each calculation step to the MyXML result
' object. Where the formula constants are in US units, the input is first scaled by the ratio
' UnitConvert(MyI.UnitSystem - 1) / UnitConvert(0). The result is then scaled back by the inverse
' ratio. The rectangular-section overloads take width, depth, cover, strengths and steel modulus
' from a beam or slab section and hand them to one shared solver.
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.Mod_Math


Partial Module MOD_RCsolver_Calculations
Partial Public Class RCsolver

#Region "ACI Beam Section Properties"
    ''' <summary>
    ''' Returns the minimum tension steel area for a beam. IsTopB selects the top face as the
    ''' tension side, which changes both the depth and the width used.
    ''' </summary>
    Public Function ACI_BeamMinReinforcement(ByRef AsProvided As Double, ByRef AsRequired As Double,
                                        ByRef fc As Double, ByRef fy As Double,
                                       ByRef MyS As ConcreteSection,
                                       ByRef MyXML As MyXML_Result,
                                       ByRef IsTopB As Boolean,
                                       ByRef CC As ConcreteCode,
                                        ByRef MyI As ProjectInformation) As Double

        ' When the provided steel is more than 4/3 of the required steel, the minimum is just
        ' 1.333 x AsRequired and the Eq. 10-3 terms are skipped. For example, AsRequired = 3 and
        ' AsProvided = 4.5 gives 4.5 > 4.0, so the function returns 4.0.
        If AsProvided > 1.333 * AsRequired Then
            ACI_BeamMinReinforcement = 1.333 * AsRequired
            MyXML.Add_SimpleEqual("Provided tensile steel A", "st", Math.Round(AsProvided, MyI.RoundA + 1), MyI.UnitA)
            MyXML.Add_TwoParameterMultiply("Provided steel is greater than 1.333 x A", "st.req", "1.333", "", "A", "st.req", Math.Round(ACI_BeamMinReinforcement, MyI.RoundA + 1), MyI.UnitA & " R10.5.3")
            MyXML.Add_SimpleText("Minimum reinforcement checks according to Eq. 10.3 not required.")
        Else
            ' Starts as the gross section area, which is used only if MyS.Type matches none of the
            ' cases below. Each case replaces it with width times effective depth, measured from
            ' the tension-side cover of the first bar layer.
            Dim As_lowLim As Double = MyS.A
            Dim H As Double
            Dim Bw As Double

            ' T and L beams use the web width Tw normally and Min(Bf, 2Tw) when reversed. Double-T
            ' and double-L beams do the opposite, using Min(Bf, 2Tw) normally and Tw when
            ' reversed.
            Select Case MyS.Type
                Case 0  'rectangular beam
                    Bw = MyS.Bf
                    H = MyS.H - MyS.RSbot(0).C
                    If IsTopB Then H = MyS.H - MyS.RStop(0).C 'Yes, it is a reversed Beam
                    As_lowLim = H * Bw
                Case 3  'T Beam
                    Bw = MyS.Tw
                    H = MyS.H - MyS.RSbot(0).C
                    If IsTopB Then
                        'Yes, it is a reversed Beam
                        Bw = Math.Min(MyS.Bf, 2 * MyS.Tw) 'Min(Bf, 2tw)
                        H = MyS.H - MyS.RStop(0).C
                    End If
                    As_lowLim = H * Bw
                Case 6  'double T Beam
                    Bw = Math.Min(MyS.Bf, 2 * MyS.Tw) 'Min(Bf, 2tw)
                    H = MyS.H - MyS.RSbot(0).C
                    If IsTopB Then
                        'Yes, it is a reversed Beam
                        Bw = MyS.Tw
                        H = MyS.H - MyS.RStop(0).C
                    End If
                    As_lowLim = H * Bw
                Case 1  'L-beam
                    Bw = MyS.Tw
                    H = MyS.H - MyS.RSbot(0).C
                    If IsTopB Then
                        'Yes, it is a reversed Beam
                        Bw = Math.Min(MyS.Bf, 2 * MyS.Tw) 'Min(Bf, 2tw)
                        H = MyS.H - MyS.RStop(0).C
                    End If
                    As_lowLim = H * Bw
                Case 2  'double-L Beam
                    Bw = Math.Min(MyS.Bf, 2 * MyS.Tw) 'Min(Bf, 2tw)
                    H = MyS.H - MyS.RSbot(0).C
                    If IsTopB Then
                        'Yes, it is a reversed Beam
                        Bw = MyS.Tw
                        H = MyS.H - MyS.RStop(0).C
                    End If
                    As_lowLim = H * Bw
            End Select


            Dim fyPSI As Double
            Dim fcSQRT As Double
            Dim As_lowLim1 As Double
            Dim As_lowLim2 As Double

            ' The first limit is 3·√fc·bw·d/fy, with the root taken from ACI_318_square_root_fc so
            ' the stress units match fy.
            fcSQRT = ACI_318_square_root_fc(fc, MyI)
            As_lowLim1 = 3.0 * fcSQRT * As_lowLim / fy
            Dim Eq_U As String = "Eq. 10-3"
            Dim Eq_L As String = "Eq. 10-3"
            If CC.Index = Code_ACI_318_2019 Then
                Eq_U = " section 9.6.1.2 (a)"
                Eq_L = " section 9.6.1.2 (b)"
            End If


            MyXML.Add_ThreeParameterMerge("Min. tensile steel A", "s,min1", "3 d b", "w", "", " ", "", "f", "c", "0.5", "/", "f", "y", "", "", Math.Round(As_lowLim1, MyI.RoundA + 1), MyI.UnitA & " ")


            ' The 200·bw·d/fy limit uses fy in psi, so fy is scaled to the US stress unit and
            ' multiplied by 1000 below. The area is also converted to in², reported in in², and
            ' converted back at the later step.
            fyPSI = fy * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc 'as per ACI use fy in psi
            Dim Conv_A As Double = UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A 'convert to inches2
            ' For example, bw·d = 100 in² with fy = 60 ksi gives 200·100/60000 = 0.333 in².
            As_lowLim2 = 200 * (As_lowLim * Conv_A) / (fyPSI * 1000) 'lb per 1000psi

            MyXML.Add_TwoParameterFractionExtended("but greater than A", "s,min2", "200 A (inch2)", "", "", "f", "y.ksi", "", Math.Round(As_lowLim2, 3), " in2")
            As_lowLim2 = As_lowLim2 * (1 / Conv_A)
            MyXML.Add_SimpleEqual("A", "s,min2", Math.Round(As_lowLim2, MyI.RoundA + 1), MyI.UnitA & " Eq. 10-3")
            ' The governing minimum is the larger of the two limits.
            ACI_BeamMinReinforcement = Math.Max(As_lowLim1, As_lowLim2)

            MyXML.Add_TwoParameterMaxComma("A", "s,min", "A", "s,min1", "A", "s,min2", Math.Round(ACI_BeamMinReinforcement, MyI.RoundA + 1), MyI.UnitA & " " & Eq_L)
        End If
    End Function
#End Region

#Region "ACI Column Section Properties"
    Public Function ACI_Column_MaximumReinforcement(ByRef MyS As ConcreteSection, ByRef MyXML As MyXML_Result,
                                           ByRef MyI As ProjectInformation) As Double
        ' Column maximum is 8% of the gross area MyS.A.
        ACI_Column_MaximumReinforcement = MyS.A * 0.08
        MyXML.Add_SimpleEqual("Max. reinforcement area A", "s,max", "0.08 A", "= " + CStr(Math.Round(ACI_Column_MaximumReinforcement, MyI.RoundA + 1)) + " " + MyI.UnitA + " Sec. 10.9.1")
    End Function
    Public Function ACI_Column_MinimumReinforcement(ByRef MyS As ConcreteSection, ByRef MyXML As MyXML_Result,
                                           ByRef MyI As ProjectInformation) As Double
        ' Column minimum is 1% of the gross area MyS.A.
        ACI_Column_MinimumReinforcement = MyS.A * 0.01
        MyXML.Add_SimpleEqual("Min. reinforcement area A", "s,min", "0.01 A", "= " + CStr(Math.Round(ACI_Column_MinimumReinforcement, MyI.RoundA + 1)) + " " + MyI.UnitA + " Sec. 10.9.1")
    End Function

#End Region

#Region "ACI Reinforcement Spacing"
    ''' <summary>
    ''' Returns the maximum tension bar spacing. Service stress fs is taken as 2/3 of fy. The cover
    ''' term is c less half the bar diameter, floored at zero.
    ''' </summary>
    Public Function ACI_MaxTensileBarSpacing(ByRef fy As Double, ByRef c As Double, ByRef R As Rebar, ByRef MyXML As MyXML_Result,
                                    ByRef MyI As ProjectInformation) As Double
        Dim as_fs As Double = 2 * fy / 3
        Dim db As Double = Math.Max(c - R.D / 2, 0)
        Dim As_Sp As Double
        ' Stress and length are converted to US units only when UnitSystem is greater than 1;
        ' otherwise the inputs are used as given.
        If MyI.UnitSystem > 1 Then
            as_fs = as_fs * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            db = db * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
        End If

        ' Spacing is 600/fs − 2.5·c with fs in ksi and lengths in inches. For example, fy = 60
        ' gives fs = 40, and c = 2 then gives 15 − 5 = 10 in.
        As_Sp = 600 / as_fs - 2.5 * db

        MyXML.Add_TwoParameterFractionMergeOneParameter("Max. tension reinforcement spacing s", "", "15 x 40000", "", "f", "s.psi", "-", "2.5 c", "c", Math.Round(As_Sp, 3) & "in", " Eq. 10-4")

        ' The spacing is capped at 480/fs. With fs = 40 the cap is 12 in, so the 10 in result from
        ' the example stands.
        As_Sp = Math.Min(As_Sp, 480 / as_fs) 'from Eq.4 stays that As_Sp should not be greater than 480/fs
        MyXML.Add_TwoParameterFraction("Max. tension reinforcement spacing greater than s", "", "12 x 40000", "", "f", "s.psi", Math.Round(As_Sp, 3) & "in", " Eq. 10-4")

        If MyI.UnitSystem > 1 Then
            ' The result is converted back to the project length unit, again only for UnitSystem
            ' greater than 1.
            As_Sp = As_Sp * (UnitConvert(0).D / UnitConvert(MyI.UnitSystem - 1).D)
            MyXML.Add_SimpleEqual("Max. tension reinforcement spacing greater than s", "", Math.Round(As_Sp, 3), MyI.UnitD)
        End If

        ACI_MaxTensileBarSpacing = As_Sp
    End Function
#End Region

#Region "ACI Shrinkage and Temperature Reinforcement"
    ''' <summary>
    ''' Shrinkage steel ratio depends on fy in ksi. Above 55 it is 0.108/fy, which equals
    ''' 0.0018·60/fy; at or below 55 it is 0.002. If fy_k is NaN, neither comparison holds and the
    ''' function returns 0.
    ''' </summary>
    Public Function ACI_Slab_ShrinkageReinforcement(ByRef Fy As Double, ByRef b As Double, ByRef h As Double, ByRef MyXML As MyXML_Result,
                               ByRef MyI As ProjectInformation) As Double

        Dim as_k As Double
        Dim fy_k As Double = Fy
        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then fy_k = Fy * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
        If fy_k > 55 Then
            as_k = 0.108 / fy_k
            ' For example, fy = 60 ksi gives a ratio of 0.0018, so b = 12 and h = 6 give 0.1296.
            ACI_Slab_ShrinkageReinforcement = as_k * b * h
            MyXML.Add_FractionTwoByOne("Min. shrinkage steel area A", "s,min", "0.0018 b h", "", "", "60 ksi", "", "", "f", "y.ksi", "", Math.Round(ACI_Slab_ShrinkageReinforcement, MyI.RoundA), MyI.UnitA)
        ElseIf fy_k <= 55 Then
            as_k = 0.002
            ACI_Slab_ShrinkageReinforcement = as_k * b * h
            MyXML.Add_TwoParameterMultiply("Min. shrinkage steel area A", "s,min", "0.002 b ", "", "h", "", Math.Round(ACI_Slab_ShrinkageReinforcement, MyI.RoundA), MyI.UnitA)
        End If
    End Function
#End Region

#Region "ACI Slab Section Properties"
    Public Function ACI_Slab_MaxReinforcementSpacing(ByRef S As Slab_Section,
                                           ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        ' Slab spacing limit is the smaller of 18 in, converted to the project length unit, and
        ' twice the slab thickness. For example, h = 6 in gives 12 in.
        Dim Sp As Double = 18
        Dim Sp2 As Double = S.h * 2
        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then Sp = Sp * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx

        ACI_Slab_MaxReinforcementSpacing = Math.Min(Sp, Sp2)
        MyXML.Add_TwoParameterMaxComma("Max. slab reinforcement spacing S", "max", "18 inches", "", "2 h", "", Math.Round(ACI_Slab_MaxReinforcementSpacing, MyI.RoundDX), MyI.UnitD)
    End Function
#End Region

#Region "ACIRectangularBeam"
    ''' <summary>
    ''' Converts fc to the US stress unit and multiplies by 1000, giving the psi value that the β1
    ''' formula expects.
    ''' </summary>
    Public Function ACI_ReturnFCinPSI(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
        ACI_ReturnFCinPSI = fc
        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then
            ACI_ReturnFCinPSI = ACI_ReturnFCinPSI * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
        End If
        ACI_ReturnFCinPSI = ACI_ReturnFCinPSI * 1000
    End Function
    Public Function ACI_ReturnB1(ByRef fc As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim fc_corr As Double = ACI_ReturnFCinPSI(fc, MyI)
        ' β1 drops 0.05 for each 1000 psi above 4000 and is then clamped to the range 0.65 to
        ' 0.85. For example, 6000 psi gives 0.75, 10000 psi gives 0.65, and 3000 psi gives 0.85.
        ACI_ReturnB1 = 0.85 - 0.05 * (fc_corr - 4000) / (1000)
        ACI_ReturnB1 = Math.Max(ACI_ReturnB1, 0.65)
        ACI_ReturnB1 = Math.Min(ACI_ReturnB1, 0.85)
    End Function

    ''' <summary>
    ''' Beam overload: width is the web width Tw, depth comes from Return_D, and the
    ''' compression-steel cover is the first top bar layer. Steel modulus is looked up by the
    ''' section's rebar material index.
    ''' </summary>
    Public Function ACI_RECT_TensileArea(MyCE As ConcreteSection, ByRef Mu As Double,
                                            ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                            ByRef Ast_Comp As Double, ByRef RebarSteel() As StructuralMaterial) As Double
        Dim D As Double = Return_D(MyCE)
        Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
        ACI_RECT_TensileArea = ACI_RECT_TensileArea(MyCE.Tw, D, MyCE.RStop(0).C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)
    End Function
    ''' <summary>
    ''' Slab overload: MyI.ConvLD is passed as the width, and depth is thickness minus cover.
    ''' </summary>
    Public Function ACI_RECT_TensileArea(MyCE As Slab_Section, ByRef Mu As Double,
                                           ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                           ByRef Ast_Comp As Double, ByRef RebarSteel() As StructuralMaterial) As Double
        Dim D As Double = MyCE.h - MyCE.C
        Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
        ACI_RECT_TensileArea = ACI_RECT_TensileArea(MyI.ConvLD, D, MyCE.C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)
    End Function
    ''' <summary>
    ''' Same as the slab overload, except the caller supplies the effective depth D instead of
    ''' deriving it from the section.
    ''' </summary>
    Public Function ACI_RECT_TensileArea_Slab(MyCE As Slab_Section, ByRef Mu As Double,
                                            ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                            ByRef Ast_Comp As Double, ByRef D As Double, ByRef RebarSteel() As StructuralMaterial) As Double
        Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
        ACI_RECT_TensileArea_Slab = ACI_RECT_TensileArea(MyI.ConvLD, D, MyCE.C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)
    End Function
    Public Function ACI_RECT_TensileArea(ByRef b As Double, ByRef d As Double, ByRef Ctop As Double, ByRef Fc As Double, ByRef Fy As Double, ByRef Mu As Double,
                                            ByRef MyC As ConcreteCode, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result,
                                            ByRef Ast_comp As Double, ByRef Esteel As Double) As Double
        ' Compression steel is reset so it stays 0 on every path that needs only tension steel.
        ' When Mu is 0, the function returns its default value of 0.
        Ast_comp = 0
        If Mu = 0 Then
            MyXML.Add_SimpleEqual("Required steel area A", "st", "0", MyI.UnitA & " since Moment M= 0 " & MyI.UnitM)
        Else
            MyXML.Add_SimpleEqual("Design moment M", "u", Math.Round(Mu, MyI.RoundM), MyI.UnitM)
            ' Stress block depth comes from solving φ·0.85·fc·b·α·(d − α/2) = |Mu| for α. ConvLD
            ' and ConvFY scale moment and force units. The term under the root is floored at 0, so
            ' an oversized moment yields α = d rather than NaN. The sign of Mu is ignored.
            Dim alpha As Double = d - Math.Sqrt(Math.Max(d ^ 2 - 2 * Math.Abs(Mu * MyI.ConvLD) / (0.85 * Fc * MyC.Fb * b * MyI.ConvFY), 0))
            MyXML.Add_ParameterParenthesesParamMergeParameterFractionExponent("Stress block size " & GREEK_ALPHA, "", "d", "", "-", "d", "", "2", "-", "2|Mu|", "", "", GREEK_PHI & " b 0.85 f", "c", "0.5", Math.Round(alpha, MyI.RoundDX + 1), MyI.UnitD & " ACI 10.2")

            Dim eps_c, eps_s As Double
            eps_c = 0.003
            eps_s = 0.005
            MyXML.Add_SimpleEqual(GREEK_Epsilon, "c,max", eps_c, " ACI 10.2.3")
            MyXML.Add_SimpleEqual(GREEK_Epsilon, "s,min", eps_s, " ACI 10.3.4")

            Dim B_1 As Double = ACI_ReturnB1(Fc, MyI, MyXML)
            ' The maximum neutral axis depth follows from strain compatibility with a concrete
            ' strain of 0.003 and a minimum steel strain of 0.005, giving Cu = 0.375·d. For
            ' example, d = 20 gives Cu = 7.5, and β1 = 0.85 then gives αmax = 6.375.
            Dim Cu As Double = eps_c * d / (eps_c + eps_s)
            MyXML.Add_FractionTwoByTwo("c", "max", GREEK_Epsilon, "c,max", "", "d", "", "", GREEK_Epsilon, "c,max", "", GREEK_Epsilon, "s,min", "", Math.Round(Cu, MyI.RoundDX + 1), MyI.UnitD & " ACI 10.2.2", " ", "+")

            Dim alpha_max As Double = B_1 * Cu
            MyXML.Add_TwoParameterMultiply(GREEK_ALPHA, "max", GREEK_BETA, "1", "c", "max", Math.Round(alpha_max, MyI.RoundDX + 1), MyI.UnitD & " ACI 19.2.7.1")

            If alpha <= alpha_max Then
                'tensile reinforcement only
                MyXML.Add_SimpleText(GREEK_ALPHA & " is smaller than " & GREEK_ALPHA & "max, thus tensile reinforcement is only required.")
                ' With the block within its limit, tension steel alone carries the moment: As =
                ' |Mu| / (φ·fy·(d − α/2)).
                ACI_RECT_TensileArea = Math.Abs(Mu) * MyI.ConvLD / (MyI.ConvFY * MyC.Fb * Fy * (d - alpha / 2))
                MyXML.Add_FractionOneByTwo("Required steel area A", "s.req", "M", "u", "", GREEK_PHI & "f", "y", "", "(D - 0.5" & GREEK_ALPHA & ")", "", "", Math.Round(ACI_RECT_TensileArea, MyI.RoundA), MyI.UnitA)

            Else
                'compressive and tensile reinforcement
                MyXML.Add_SimpleText(GREEK_ALPHA & " is greater than " & GREEK_ALPHA & "max. Tensile and compressive reinforcement are both required.")

                ' Otherwise the concrete block is held at αmax. The moment it can take, reduced by
                ' φ, is found first, and the remainder is then assigned to a steel couple.
                Dim Cc As Double = 0.85 * Fc * b * alpha_max * MyI.ConvFY
                MyXML.Add_TwoParameterMultiply("Concrete comp. force C", "f", "0.85 f", "c", "b " & GREEK_ALPHA, "max", Math.Round(Cc, MyI.RoundF), MyI.UnitF & " ACI 10.2.7.1")
                Dim Mu_conc As Double = Cc * (d - alpha_max / 2) * MyC.Fb
                MyXML.Add_ThreeParameterMerge("Moment due to concrete comp. M", "uc", GREEK_PHI & " C", "f", "", "", "(", "d", "", "", "-", "0.5" & GREEK_ALPHA, "", "", ")", Math.Round(Mu_conc, MyI.RoundDX), MyI.UnitF & "-" & MyI.UnitD)


                ' Part of |Mu| not taken by the concrete block; a steel couple must resist it.
                Dim Mu_steel As Double = Math.Abs(Mu) * MyI.ConvLD - Mu_conc 'This is natural for a double reinforced beam
                MyXML.Add_TwoParameterSubtract("Moment resisted by steel M", "us", "M", "u", "M", "uc", Math.Round(Mu_steel, MyI.RoundDX), MyI.UnitF & "-" & MyI.UnitD)

                Dim dc As Double = Ctop
                Dim Es As Double = Esteel
                ' Compression steel stress comes from strain compatibility at depth dc below the
                ' top and is clamped between 0 and Fy. For example, Es = 29000, Cu = 7.5 and dc =
                ' 2.5 give 29000·0.003·5/7.5 = 58, which stays below Fy = 60.
                Dim fs As Double = Es * eps_c * (Cu - dc) / Cu
                fs = Math.Max(Math.Min(fs, Fy), 0)

                ' Compression steel uses fs − 0.85·fc to allow for the concrete it displaces.
                ' Tension steel is split into the part that balances the concrete block (At) and
                ' the part that balances the steel couple at Fy (Ac2).
                Dim Ac As Double = Mu_steel / (MyI.ConvFY * (fs - 0.85 * Fc) * (d - dc) * MyC.Fb)
                Dim At As Double = Mu_conc / (Fy * MyI.ConvFY * (d - alpha_max / 2) * MyC.Fb)
                Dim Ac2 As Double = Mu_steel / (Fy * MyI.ConvFY * (d - dc) * MyC.Fb)

                ' The function returns the total tension area. The compression area goes back to
                ' the caller through the ByRef parameter Ast_comp.
                ACI_RECT_TensileArea = At + Ac2
                Ast_comp = Ac
            End If

        End If
    End Function
#End Region
End Class


End Module
