' Implements ACI-based slab design checks: top reinforcement along slab edges, minimum slab
' thickness from the span, slab shear capacity per unit length, and the ACI 318-19 concrete shear
' stress formulas with the size-effect factor and a prestressed approximate method. Each routine
' appends its steps to the MyXML report, and the edge routine also appends text to TempS. The
' shear-stress functions copy their inputs, scale them into the base unit system, and work in psi.
' They then clamp the result, return to ksi and scale back to the user's stress unit.
' ACI_Slab_ShearCap relies on an older shear-stress routine and a phi-capacity helper for its
' result.
Imports VALRANO.MOD_YieldLinks
Imports VALRANO.MOD_RC_Slab.Slab_Section
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODprojectInfo

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        ''' <summary>
        ''' Designs top reinforcement for the two opposite edges of one direction. For each edge it
        ''' gets the required area, and when that is positive it gets a maximum spacing and stores
        ''' it, rounded down, in S_add(0) of the edge section. Results go to the report and, through
        ''' ByRef, back into MyCE and TempS.
        ''' </summary>
        Sub ACI_Calculate_Reinf_For_edges(ByRef MyCE As MOD_RC_Slab.Slab_RC, ByRef Direction As Integer, ByRef As_min As Double, ByRef TempS As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCode As MOD_Concrete.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef AS_MinX As Double, ByRef DIVx As Double, ByRef RebarSteel() As MOD_Materials.StructuralMaterial)
            ' Index 0 holds the first edge of the chosen direction (left or bottom) and index 1
            ' the second (right or top); Asmin_edge is filled by As_req_slab through ByRef.
            Dim AS_edge(1) As Double
            Dim Asmin_edge(1) As Double
            Dim Smax_edge(1) As Double

            ' Only 0 and 1 are handled; any other Direction leaves the slab, TempS and the report
            ' untouched.
            Select Case Direction
                Case 0 ' left
                    TempS = TempS & "Left Edge Calculations" & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(327) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The left edge is section 3 and is designed for moment Mx(0); As_req_slab
                    ' also writes that edge's minimum area into Asmin_edge(0).
                    AS_edge(0) = As_req_slab(MyCE, 3, MyCE.Mx(0), As_min, TempS, True, MyI, MyCode, MyXML, Asmin_edge(0), RebarSteel)
                    ' A required area of zero or less skips the spacing step, so S_add(0) keeps
                    ' whatever value it already had.
                    If AS_edge(0) > 0 Then
                        Smax_edge(0) = Return_Smax_slab_Place(MyCE, 3, MyCE.Sections(3).Rx(0), MyCE.Mx(0), As_min, AS_edge(0), TempS, MyI, MyCode, MyXML, Asmin_edge(0), RebarSteel)
                        ' The spacing is rounded down to a whole multiple of DIVx, so it never
                        ' exceeds the maximum; e.g. Smax 237 with DIVx 25 gives Int(9.48) = 9, so
                        ' 225.
                        MyCE.Sections(3).S_add(0) = Int(Smax_edge(0) / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Left edge rebars (top) : ", MyCE.Sections(3).Rx(0), MyCE.Sections(3).S_add(0), MyXML, MyI)
                    Else : MyXML.Add_SimpleText("No reinforcement is required on the left edge.")
                    End If

                    TempS = TempS & "Right Edge Calculations" & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(329) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The right edge is section 4 and uses the moment at the opposite end, Mx(2).
                    AS_edge(1) = As_req_slab(MyCE, 4, MyCE.Mx(2), As_min, TempS, True, MyI, MyCode, MyXML, Asmin_edge(1), RebarSteel)
                    If AS_edge(1) > 0 Then
                        Smax_edge(1) = Return_Smax_slab_Place(MyCE, 4, MyCE.Sections(4).Rx(0), MyCE.Mx(2), As_min, AS_edge(1), TempS, MyI, MyCode, MyXML, Asmin_edge(1), RebarSteel)
                        MyCE.Sections(4).S_add(0) = Int(Smax_edge(1) / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Right edge rebars (top) : ", MyCE.Sections(4).Rx(0), MyCE.Sections(4).S_add(0), MyXML, MyI)
                    Else
                        MyXML.Add_SimpleText("No reinforcement is required on the right edge.")
                    End If

                ' In this direction the bottom edge is section 2 with Myy(2), and the top edge is
                ' section 1 with Myy(0).
                Case 1 'bot

                    TempS = TempS & "Bottom Edge Calculations" & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(323) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    AS_edge(0) = As_req_slab(MyCE, 2, MyCE.Myy(2), As_min, TempS, True, MyI, MyCode, MyXML, Asmin_edge(0), RebarSteel)
                    If AS_edge(0) > 0 Then
                        Smax_edge(0) = Return_Smax_slab_Place(MyCE, 2, MyCE.Sections(2).Rx(0), MyCE.Myy(2), As_min, AS_edge(0), TempS, MyI, MyCode, MyXML, Asmin_edge(0), RebarSteel)
                        MyCE.Sections(2).S_add(0) = Int(Smax_edge(0) / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Bottom edge rebars (top) : ", MyCE.Sections(2).Rx(0), MyCE.Sections(2).S_add(0), MyXML, MyI)
                    Else : MyXML.Add_SimpleText("No reinforcement is required on the bottom edge.")
                    End If

                    TempS = TempS & "Top Edge Calculations" & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(325) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    AS_edge(1) = As_req_slab(MyCE, 1, MyCE.Myy(0), As_min, TempS, True, MyI, MyCode, MyXML, Asmin_edge(1), RebarSteel)
                    If AS_edge(1) > 0 Then
                        Smax_edge(1) = Return_Smax_slab_Place(MyCE, 1, MyCE.Sections(1).Rx(0), MyCE.Myy(0), As_min, AS_edge(1), TempS, MyI, MyCode, MyXML, Asmin_edge(1), RebarSteel)
                        MyCE.Sections(1).S_add(0) = Int(Smax_edge(1) / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Top edge rebars (top) : ", MyCE.Sections(1).Rx(0), MyCE.Sections(1).S_add(0), MyXML, MyI)
                    Else : MyXML.Add_SimpleText("No reinforcement is required on the top edge.")
                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Checks slab depth against span/20 and reports whether the first section's h reaches it;
        ''' the limit is returned whether or not the check passes.
        ''' </summary>
        Function ACI_Slab_MinSlabThickness(ByRef S As MOD_RC_Slab.Slab_RC, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            ' The longer of the two spans governs, giving the larger and more demanding minimum.
            Dim L As Double = Math.Max(S.Lx, S.Ly)
            Dim tmin As Double
            Dim C As Double
            Dim TempS As String

            MyXML.Add_SimpleText("Examine slab thickness against min. required:")
            MyXML.Add_SimpleEqual("Max. slab span L", "max", Math.Round(L, 3), MyI.UnitL)
            Dim OptNoneTouri = False

            C = 20
            TempS = "Slab is not fixed on all sides, " 'code Table 7.3.1.1

            ' ConvLD turns the span length into the depth unit used for h; e.g. L = 6 with ConvLD
            ' = 100 gives 6 / 20 * 100 = 30.
            tmin = L / C * MyI.ConvLD
            MyXML.Add_TwoParameterFractionExtended(TempS & " min. slab thickness h", "min", "L", "max", "", C, "", "", Math.Round(tmin, MyI.RoundDX), MyI.UnitD & " ACI Chapter 9.5")

            ' A thickness exactly equal to tmin falls into the passing branch.
            If S.Sections(0).h < tmin Then
                MyXML.Add_SimpleEqual("Slab thickness h", "slab", Math.Round(S.Sections(0).h, MyI.RoundDX), MyI.UnitD & " is smaller than min. permitted.")
            Else
                MyXML.Add_SimpleEqual("Slab thickness h", "slab", Math.Round(S.Sections(0).h, MyI.RoundDX), MyI.UnitD & " exceeds min. permitted.")
            End If

            MyXML.Add_SimpleText("Other more stringent requirements may apply for min. slab thickness. Please check code.")

            Return tmin
        End Function

        ''' <summary>
        ''' Gives the design shear capacity of the slab per unit length, combining a concrete shear
        ''' stress with the governing effective depth.
        ''' </summary>
        Function ACI_Slab_ShearCap(ByRef S As MOD_RC_Slab.Slab_Section, ByRef MyC As MOD_Concrete.ConcreteCode, ByRef OptIncludeAxial As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim DD As Double
            Dim vc As Double
            Dim vcu As Double

            MyXML.Add_SimpleText("Examine slab shear capacity:")

            ' The smaller of the two effective depths is used, so the weaker direction controls,
            ' and it is scaled into the depth unit.
            DD = MyI.ConvLD * Math.Min(S.Dx, S.Dy)
            vc = ACI_318_2011_Shear_stress_vc(S.Fc, MyXML, MyI)

            vcu = ACI_Return_PHI_Vc(DD, MyC.Fv, vc, MyXML, MyI)
            MyXML.Add_SimpleEqual("Slab shear capacity V", "cap.slab", Math.Round(vcu, MyI.RoundF), MyI.UnitF & "/" & MyI.UnitL)

            Return vcu
        End Function
        ''' <summary>
        ''' Computes the ACI 318-19 concrete shear stress, including an axial term, and returns it
        ''' in the user's stress unit. The formula changes with whether Av reaches Avmin.
        ''' </summary>
        Function ACI_318_2019_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            '9.6.48
            Dim vc As Double
            Dim Vs2 As Double
            ' Working copies keep the ByRef inputs unchanged in the caller while they are scaled.
            Dim fc2 As Double = fc
            Dim Nu2 As Double = Nu
            Dim Ag2 As Double = Ag
            Dim d2 As Double = d

            ' Unit systems above 1 are scaled into the base system (UnitConvert index 0); systems
            ' 0 and 1 are used as passed.
            If MyI.UnitSystem > 1 Then
                fc2 *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                Nu2 *= UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F
                Ag2 *= UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
                d2 *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If

            ' The base system works in kips and ksi, so these factors give pounds and psi for the
            ' empirical formulas.
            Nu2 *= 1000
            fc2 *= 1000

            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(fc2, 2), " psi")

            ' The upper limit is 5 sqrt(fc); e.g. fc = 4 ksi is 4000 psi, sqrt is 63.25, so vc_max
            ' = 316.2 psi.
            Dim vc_max As Double = 5 * Math.Sqrt(fc2)
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.max", "5", "", "f", "c", "0.5", Math.Round(vc_max, 2), " psi")
            ' The axial term is capped at 0.05 fc (200 psi for 4000 psi); a negative Nu passes
            ' through Min unchanged and lowers vc.
            Vs2 = Math.Min((Nu2 / (6 * Ag2)), 0.05 * fc2)
            MyXML.Add_TwoParameterFraction("f", "vc.2", "N", "u", "6 A", "g", Math.Round(Nu2 / (6 * Ag2), 2), "psi, smaller equal to 0.05 fc")

            ' With enough shear reinforcement the simpler 2 sqrt(fc) form is used; e.g. 4000 psi
            ' and Nu = 0 give 126.5 psi.
            If Av >= Avmin Then
                MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "2", "", "f", "c", "0.5", Math.Round(2 * Math.Sqrt(fc2), 2), " psi")
                vc = 2 * Math.Sqrt(fc2) + Vs2
            Else
                '9.4.1.2 Approx eq
                Dim lamda_s As Double = Math.Min(Math.Sqrt(2 / (1 + d2 / 10)), 1)
                MyXML.Return_FractionSimple(Mod_Math.GREEK_Lamda, "s", "", "2", "", "", "", "1 +d/10", "", "", "0.5")
                ' Here d = 20 gives lamda_s = 0.816, and pw = 0.008 has a cube root of 0.2, so vc1
                ' = 8 * 0.816 * 0.2 * 63.25 = 82.6 psi for 4000 psi concrete.
                Dim vc1 As Double = 8 * lamda_s * (pw) ^ (1 / 3) * Math.Sqrt(fc2)
                Dim TxtPre(2) As String
                Dim TxtMain(2) As String
                Dim TxtSub(2) As String
                Dim TxtPow(2) As String
                TxtMain(0) = "8 " & Mod_Math.GREEK_Lamda
                TxtSub(0) = "s"
                TxtMain(1) = "p"
                TxtSub(1) = "w"
                TxtPow(1) = "1/3"
                TxtMain(2) = "f"
                TxtSub(2) = "c"
                TxtPow(2) = "0.5"
                MyXML.Add_MergeGeneric("f", "vc1", TxtPre, TxtMain, TxtSub, TxtPow, Math.Round(vc1, 2), " ")
                vc = vc1 + Vs2
            End If

            MyXML.Add_TwoParameterAdd("f", "vc", "f", "vc1", "f", "vs2", Math.Round(vc, 2), " psi")

            ' The 5 sqrt(fc) cap is applied after the axial term is added, so compression cannot
            ' lift vc above vc_max.
            vc = Math.Min(vc, vc_max)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc", "f", "vc.max", Math.Round(vc, 2), " psi")

            vc *= 0.001 'convert to ksi
            ' Flooring at zero stops a large tensile Nu from returning a negative stress.
            vc = Math.Max(vc, 0)
            ' Reverses the input scaling; for systems 0 and 1 both factors are index 0, so the
            ' ratio is 1.
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc

            MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Return vc
        End Function
        ''' <summary>
        ''' Returns the ACI size-effect factor for depth d, with d first scaled into the base
        ''' system, where it is in inches.
        ''' </summary>
        Function ACI_318_19_SizeFactorShear(ByRef d As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            '9.6.48 4th row
            'lamda
            Dim d2 As Double = d
            If MyI.UnitSystem > 1 Then
                d2 *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If
            ' Here lamda_s = (2/(1 + d/10))^0.5 with d in inches, e.g. d 20 gives 0.816.
            Dim lamda_s As Double = Math.Sqrt(2 / (1 + d2 / 10))
            MyXML.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Lamda, "s", "2", "", "", "1+ 0.1 d (inches)", "", "", Math.Round(lamda_s, 3), " size effect factor", 2, 1, 1, 1 + 0.1 * d2, 1)

            ' Shallow members would get a factor above 1, so it is capped; e.g. d = 5 gives sqrt(2
            ' / 1.5) = 1.155, which becomes 1.
            lamda_s = Math.Min(lamda_s, 1)
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_Lamda, "s", Math.Round(lamda_s, 3), " but smaller or equal to 1")

            Return lamda_s
        End Function

        ''' <summary>
        ''' Gives the approximate concrete shear stress for prestressed members from fc and the
        ''' ratio Vu dp / Mu, bounded by two upper limits, and returns it in the user's stress unit.
        ''' </summary>
        Function ACI_318_2019_Shear_stress_vc_PrestressAprox(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Mu As Double, ByRef Vu As Double, ByRef dp1 As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            '9.6.48

            Dim vc As Double


            Dim vc1 As Double, veff As Double
            Dim vc_max As Double

            Dim vc_limit_upper_1 As Double
            Dim vc_limit_upper_2 As Double

            Dim fc2 As Double = fc
            Dim d As Double = dp1
            ' Only fc and the depth are scaled into the base system; Vu and Mu are used as passed.
            If MyI.UnitSystem > 1 Then
                fc2 *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                d *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If

            fc2 *= 1000
            '3.27.1
            MyXML.Add_SimpleText("Calculate shear capacity approximate method Table 22.5.6.2")
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(fc2, 2), " psi")

            vc_max = 5 * Math.Sqrt(fc2)
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.max", "5", "", "f", "c", "0.5", Math.Round(vc_max, 2), " psi")

            ' Capping at 0.6 sqrt(fc) + 700 limits the moment-shear term to 700, that is |Vu d /
            ' Mu| of at most 1.
            vc_limit_upper_1 = 0.6 * Math.Sqrt(fc2) + 700
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.b", "700 + 0.6", "", "f", "c", "0.5", Math.Round(vc_limit_upper_1, 2), " psi")


            vc_limit_upper_2 = 0.6 * Math.Sqrt(fc2)
            vc1 = vc_max

            ' A zero moment would divide by zero, so vc1 keeps vc_max and the upper limits decide.
            If Mu <> 0 Then
                ' Abs makes the result independent of the signs of Vu and Mu.
                veff = 700 * Math.Abs(Vu * d / Mu)
                MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "0.6", "", "f", "c", "0.5", Math.Round(vc_limit_upper_2, 2), " psi")

                MyXML.Add_FractionTwoByOne("f", "vc.2", "700 V", "u", "", "d", "p", "", "M", "u", "", Math.Round(veff, 3), " psi")

                vc1 = vc_limit_upper_2 + veff

                MyXML.Add_TwoParameterAdd("f", "vc.a", "f", "vc1", "f", "vs2", Math.Round(vc1, 2), " psi")
            Else
                MyXML.Add_SimpleEqual("f", "ca", "set to fvc.max value because Mu=0", " ")
            End If

            ' Worked case: fc = 5000 psi, sqrt 70.71, ratio 0.5 gives vc1 = 42.4 + 350 = 392.4,
            ' below 742.4, then capped to vc_max 353.6.
            vc = Math.Min(vc1, vc_limit_upper_1)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc.a", "f", "vc.b", Math.Round(vc, 2), " psi")


            vc = Math.Min(vc, vc_max)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc", "f", "vc.max", Math.Round(vc, 2), " psi")

            vc *= 0.001
            vc = Math.Max(vc, 0)

            ' Converts from ksi in the base system to the user's stress unit, mirroring the input
            ' scaling.
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Return vc
        End Function

    End Class
End Module
