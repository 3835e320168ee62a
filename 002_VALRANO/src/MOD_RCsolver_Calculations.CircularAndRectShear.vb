' Computes shear capacity for concrete column and beam sections under ACI 318 and AS provisions,
' appending each intermediate step to a MyXML_Result report. ACI_Vu_CIRCOL_19 works on a
' unit-converted copy of a circular section. It combines the phi-factored concrete force with the
' steel term from ACI_Vs_COL, then applies an upper limit and spacing checks before converting
' back to the caller's units. AS_Vu_CIRCOL and the two ACI_Vcap_Rect variants use shared helpers
' for shear area, stirrup area and concrete stress, then cap the sum of the steel and concrete
' terms. Report entries are appended as each value is computed, so the order of the MyXML calls
' fixes the order of the printed derivation.
Imports VALRANO.Mod_Math

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        ''' <summary>
        ''' Returns phiVn in the caller's force units, or 0 when the steel term exceeds the limit or
        ''' the spacing check fails. V_RebarIsGood, MeetsSmax, Smax1 and OUTtext report the outcome
        ''' by reference. MeetsSmax is only ever set to False here, so the caller must initialise
        ''' it.
        ''' </summary>
        Public Function ACI_Vu_CIRCOL_19(ByRef CE As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double,
                                         ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyGeneralInfo As ProjectInformation) As Double
            ' Revison to CODE, April 2019, Add Nu as a variable, and include axial into design.


            Dim Fy As Double
            Dim d1 As Double
            Dim Temp As Double
            Dim Vs As Double
            Dim Vs_Smax As Double
            Dim Vc As Double
            Dim Avc As Double
            Dim phiVn As Double
            Dim Vcap As Double
            Dim Vmax As Double
            Dim K As UnitConversion
            Dim Vs_req As Double
            Dim Smax As Double
            Dim phi_v As Double
            Dim phi_c As Double
            Dim Vc_Max As Double
            Dim h2 As Double
            Dim Av_min As Double
            Dim Asv As Double
            Dim Temp_CSRC As ConcreteSection
            Dim dataString As String
            Dim dedge As Double
            ' Temp holds the spacing read from CE rather than from the copy, so it is converted by
            ' hand below, along with Avs.
            Temp = CE.Sv

            Dim Avs As Double
            Dim Compression As Boolean
            Dim pw As Double

            Dim AI As Integer
            Dim MyO As ProjectInformation

            AI = 0
            Temp_CSRC = New ConcreteSection(AI)
            ' The design values below are read from Temp_CSRC, so ModifyUnits is applied to it
            ' instead of to the caller's CE.
            CE.Copy(Temp_CSRC)


            AI = 1
            ' ACI_AvMin and ACI_318_Shear_stress_vc receive this freshly reset MyO rather than
            ' MyGeneralInfo.
            ResetProjectInfo(MyO, AI)


            ' The Rv bar area is doubled. It comes from CE, so it still needs the K.A factor
            ' below.
            Avs = CE.Rv.Ast * 2.0

            ' MyU of 2 or more converts the inputs to the units of UnitConvert(0), and K is kept
            ' so that label 100 can convert the results back. Below 2, K is never assigned and the
            ' inputs are used as given.
            If MyU >= 2 Then
                K = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))

                Temp_CSRC.ModifyUnits(K, False)
                Vu = Vu * K.F
                Nu = Nu * K.F
                Mu = Mu * K.M
                Temp = Temp * K.Dx
                Avs = Avs * K.A
            End If

            phi_v = CC.Fv
            phi_c = CC.Fv
            Fy = Temp_CSRC.Fy

            ' Caps the yield strength at 60, matching the ksi note written to the report.
            Fy = Math.Min(Fy, 60)


            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", CE.Rv.Name, "", CStr(Math.Round(Avs, 4)), "in2")

            MyXML.Add_SimpleEqual(GREEK_PHI, "v", CStr(Math.Round(phi_v, 3)), "")
            MyXML.Add_SimpleEqual("F", "y.v", CStr(Math.Round(Fy, 3)), "ksi limited to 60 ksi by code")


            ' The depth is the full height less twice the cover of the first top bar, then raised
            ' to at least 0.8H. For example, H=24 and C=2 give 20, which exceeds 19.2.
            d1 = Temp_CSRC.H - 2 * Temp_CSRC.RStop(0).C

            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", CStr(Math.Round(d1, 3)), " in")

            d1 = Math.Max(d1, 0.8 * Temp_CSRC.H)

            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", CStr(Math.Round(d1, 3)), "in")

            ' This circular area is only reported. The call further down replaces Avc, and that
            ' value is used in every later formula.
            Avc = Math.PI * d1 ^ 2 / 4

            MyXML.Add_SimpleEqual("Circular shear area A", "vc", CStr(Math.Round(Avc, 2)), "in2")

            dedge = Temp_CSRC.A

            pw = Temp_CSRC.Return_ACI_pw(d1)

            Asv = Return_Asw(Temp_CSRC, dataString, MyGeneralInfo, MyXML)

            ' With a zero longitudinal ratio, the stirrup area is zeroed so that ACI_Vs_COL
            ' contributes nothing.
            If pw = 0 Then
                Avs = 0
                MyXML.Add_SimpleText("Shear area set zero because section has Not Long reinforcement")
            End If


            Avc = ACI_ReturnConcreteShearArea(Temp_CSRC, False, MyXML, MyGeneralInfo)


            MyXML.Add_SimpleEqual("Concrete area in shear A", "vc", CStr(Math.Round(Avc, 3)), "in2")

            Av_min = ACI_AvMin(Temp_CSRC.Fc, MyXML, Avc, CC, Temp_CSRC.Sv, Temp_CSRC.Fy, d1, d1, MyO)

            h2 = Temp_CSRC.H / 2
            Compression = CE.PrestressType > 0
            ' This returns a stress, which is multiplied by Avc on the next step. Compression is
            ' true whenever PrestressType is positive.
            Vcap = ACI_318_Shear_stress_vc(Temp_CSRC.Fc, MyXML, Asv, Av_min, Nu, Temp_CSRC.A, pw, d1, CC, MyO, Compression, h2, Mu, Vu)

            Vc = Vcap * Avc
            MyXML.Add_TwoParameterMultiply("V", "c.U1", "f", "vc", "A", "vc", CStr(Math.Round(Vc, 2)), " k")

            ' Vcap is reused from here on to hold the phi-factored concrete force.
            Vcap = phi_v * Vc
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", CStr(Math.Round(phi_v, 3)), "", CStr(Math.Round(Vc, 3)), "", CStr(Math.Round(Vcap, 3)), " k")

            ' IsSpiral is a Boolean passed to a Double parameter, so True arrives as a nonzero
            ' value and selects the inclined formula. The multiplier phi_c equals phi_v, since
            ' both come from CC.Fv.
            Vs = phi_c * ACI_Vs_COL(Temp, Avs, Fy, d1, IsSpiral, MyXML)

            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", CStr(Math.Round(phi_c, 3)), "", "V", "s", CStr(Math.Round(Vs, 3)), "k")

            ' Fc is multiplied by 1000 inside the root and the result is divided by 1000, so 8
            ' sqrt(f'c) is evaluated in psi and returned in kips.
            Vc_Max = phi_v * 8 * Math.Sqrt(Temp_CSRC.Fc * 1000) * Avc / 1000
            MyXML.Add_ThreeParameterMerge("V", "2", GREEK_PHI & "v 8", "", "", "", "", "f", "c", "0.5", "", "A", "vc", "", "", CStr(Math.Round(Vc_Max, 2)), "k")

            ' Vcap appears on both sides of the test below, so it reduces to Vs > Vc_Max.
            Vmax = Vcap + Vc_Max


            MyXML.Add_TwoParameterAdd("V", "cap", GREEK_PHI & "V", "c", "V", "2", CStr(Math.Round(Vmax, 2)), "k")

            Vs_Smax = Vs + Vcap
            MyXML.Add_TwoParameterAdd("V", "cap", GREEK_PHI & "V", "c", GREEK_PHI & "V", "s", CStr(Math.Round(Vs_Smax, 2)), "k")

            ' On this branch phiVn is never assigned, so the function returns 0.
            If Vs + Vcap > Vmax Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided shear capacity " & GREEK_PHI & "V", "cap", CStr(Math.Round(Vs_Smax, 3)), "k exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                OUTtext = OUTtext & "Shear reinf greater than upper limit" & vbCrLf
            Else

                phiVn = Vs + Vcap

                ' Spacing limits apply only when |Vu| exceeds half the factored concrete strength.
                ' Otherwise Smax stays 0, and Smax1 is returned as 0.
                If Math.Abs(Vu) > Vcap / 2 Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k exceeds half of concrete strength 0.5Vc")
                    Vs_req = Math.Abs(Vu) - Vcap / 2
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", CStr(Math.Round(Vs_req, 3)), "k")

                    ' The required steel strength has a floor of 0.05 times the area. For example,
                    ' Vu=60 and phiVc=80 give 20, and with Avc=314 the floor of 15.7 does not
                    ' govern.
                    Vs_req = Math.Max(Vs_req, 0.05 * Avc)

                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", CStr(Math.Round(Vs_req, 3)), "k")

                    ' The steel demand compared with Vc_Max selects the spacing limit: min(d/2,
                    ' 24) when it is below, min(d/4, 12) otherwise. For example, d=20 gives 10 or
                    ' 5.
                    If Vs_req < Vc_Max Then
                        Smax = Math.Min(d1 / 2, 24)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", CStr(Math.Round(Smax, 3)), "inch")


                        ' Temp is the converted spacing, so it is compared in the same units as
                        ' Smax.
                        If Temp > Smax Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            phiVn = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." & vbCrLf

                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            ' The jump skips the success assignments but still reaches the
                            ' back-conversion at label 100.
                            GoTo 100
                        End If
                    Else
                        Smax = Math.Min(d1 / 4, 12)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", CStr(Math.Round(Smax, 3)), "inch")


                        If Temp > Smax Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            phiVn = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/4." & vbCrLf

                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            GoTo 100
                        End If

                    End If

                    V_RebarIsGood = True

                    phiVn = Vs + Vcap


                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", GREEK_PHI & "V", "c", CStr(Math.Round(phiVn, 3)), "k")
                Else

                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k does not exceed half of concrete strength 0.5Vc")


                    phiVn = Vs + Vcap

                    V_RebarIsGood = True


                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "V", "c", CStr(Math.Round(phiVn, 3)), "k")

                End If

            End If
100:

            ' Smax1 is copied before conversion, so when MyU is below 2 it stays in the input
            ' units.
            Smax1 = Smax
            If MyU >= 2 Then
                ' Dividing by the same K factors used on the inputs returns phiVn and Smax1 in the
                ' caller's units.
                phiVn = phiVn * (1 / K.F)
                Smax1 = Smax1 * (1 / K.Dx)
                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", CStr(Math.Round(Smax1, MyGeneralInfo.RoundDX)), MyGeneralInfo.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", CStr(Math.Round(phiVn, 3)), MyGeneralInfo.UnitF)
            End If


            Return phiVn
        End Function

        ''' <summary>
        ''' Works on CE directly without unit conversion; MyU is not read.
        ''' </summary>
        Public Function AS_Vu_CIRCOL(ByRef CE As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double,
                                         ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double



            Dim Vc As Double
            Dim Avc As Double
            Dim v As Double
            Dim fvc As Double

            Dim Vs As Double
            Dim s As Double
            Dim Vcap As Double
            Dim Asv As Double
            Dim dataString As String
            Dim Vcmax As Double


            Dim ChangeFc As Boolean

            ChangeFc = True
            ' ChangeFc is passed as True. The returned Vc is the concrete strength that
            ' AS_Return_PHI_Vc factors below.
            Vc = AS_BeamConcreteShearStrength(CE, Nu, Mu, MyXML, ChangeFc, MyI, False)

            ' The depth for the steel term is the height less the first top bar's cover, without
            ' the 0.8H floor used in the ACI routine.
            v = CE.H - CE.RStop(0).C

            s = CE.Sv
            Avc = AS_ReturnConcreteShearArea(CE, False, MyXML, MyI)

            fvc = AS_Return_PHI_Vc(CC.Fv, Vc, MyXML, MyI)

            Asv = Return_Asw(CE, dataString, MyI, MyXML)


            Vs = AS_Return_Shear_Reinforcement_Resistance(CE, Asv, v, CC.Fv, MyXML, MyI)

            Vcap = Vs + fvc
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", CStr(Math.Round(Vcap, MyI.RoundF)), MyI.UnitF)


            Vcmax = AS_Maximum_Shear_Strength(CE, MyI, False)

            MyXML.Add_TwoParameterMultiply("V", "u.max", "0.2 f", "c", "A", "vc", CStr(Math.Round(Vcmax, MyI.RoundF)), " max. shear capacity 8.2.6")

            ' Returns the lesser of the summed strength and CC.Fv times the maximum. For example,
            ' 300 against 0.7×400=280 returns 280.
            Vcap = Math.Min(Vcap, CC.Fv * Vcmax)
            Return Vcap


        End Function


        ''' <summary>
        ''' Returns the nominal steel shear strength. The parameters are ByRef, but none is
        ''' reassigned. A zero S divides by zero in Double arithmetic.
        ''' </summary>
        Public Function ACI_Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double, ByRef MyXML As MyXML_Result) As Double
            Dim theta As Double
            Dim Vs As Double
            ' Zero selects the straight-tie formula; any other value uses the spiral angle.
            If IsSpiral = 0 Then

                Vs = Av * Fy * d / S


                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v", "", "F", "yv", "", "S", "", "", CStr(Math.Round(Vs, 3)), " k (non spiral reinforcement)")

            Else    ' For Spiral and For Circular.....
                ' The spiral inclination is taken as atan(0.5S/d). For example, S=4 and d=20 give
                ' 0.1, so theta is about 5.71 degrees and sin+cos about 1.094, raising Vs about 9
                ' percent over the tie formula.
                theta = Math.Atan((0.5 * S / d))
                MyXML.Add_TwoParameterFraction("Spiral reinfocement step v", "", "0.5 S", "v", "d", "", CStr(Math.Round(0.5 * S / d, 3)), " ")
                MyXML.Add_SimpleEqual(GREEK_THETA, "", "atan(v)", Math.Round(theta * 180 / Math.PI, 3) & " degrees")


                ' THIS EQUATION IS NOT THE PCA NOTATIONS PLEASE NOTE!!!
                Vs = Av * Fy * (Math.Sin(theta) + Math.Cos(theta)) * d / S

                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v.st", "", "F", "yv", "", "S", "v", "", CStr(Math.Round(Vs, 3)), "k")


            End If

            Return Vs

        End Function

        ''' <summary>
        ''' With no As clause, this function returns Object holding the Double Vcap. The result is
        ''' the phi-factored steel term, capped by ACI_MaxShearReinforcementStrength, plus the
        ''' phi-factored concrete term.
        ''' </summary>
        Public Function ACI_Vcap_Rect(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean,
                                        ByRef MyI As ProjectInformation, ByRef MyL As BeamLoad)

            Dim Vp As Double
            Dim Vc As Double
            Dim v As Double
            Dim fvc As Double

            Dim Vs As Double
            Dim s As Double
            Dim Vcap As Double
            Dim Asv As Double
            Dim dataString As String
            Dim Vcmax As Double

            Dim h2 As Double

            h2 = CE.H / 2

            ' OptLookAtBot uses the first bottom bar's cover instead of the top bar's for the
            ' depth v, which also feeds Rho.
            If Not OptLookAtBot Then
                v = CE.H - CE.RStop(0).C
            Else
                v = CE.H - CE.RSbot(0).C
            End If
            Dim Rho As Double = CE.Return_ACI_pw(v)
            ' The spacing for the steel term comes from Sh, whereas the Av_min call receives Sv.
            s = CE.Sh
            ' Vc holds the concrete shear area, which ACI_Return_PHI_Vc combines with the stress
            ' Vcmax.
            Vc = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)

            ' Tw goes to ACI_AvMin in the argument position where the circular routine passes its
            ' depth a second time.
            Vp = CE.Tw
            Asv = Return_Asw(CE, dataString, MyI, MyXML)
            Vs = ACI_Shear_ResistanceSteel(CC.Fv, Asv, CE.Fy, s, v, MyXML, MyI)
            ' Vcmax is a stress. The loads come from MyL: axial P, moment Mx and shear Vx.
            Vcmax = ACI_318_Shear_stress_vc(CE.Fc, MyXML, Asv, ACI_AvMin(CE.Fc, MyXML, Vc, CC, CE.Sv, CE.Fy, v, Vp, MyI), MyL.P, CE.A, Rho, v, CC, MyI, CE.PrestressType > 0, h2, MyL.Mx, MyL.Vx)
            fvc = ACI_Return_PHI_Vc(Vc, CC.Fv, Vcmax, MyXML, MyI)

            Dim Vs_max As Double = ACI_MaxShearReinforcementStrength(fvc, CC.Fv, MyXML, MyI)
            ' Only the steel term is capped here, before it is added to fvc.
            If Vs > Vs_max Then
                MyXML.Add_SimpleEqual("Shear strength due to steel limited by maximum permitted value V", "r.max", CStr(Math.Round(Vs_max, MyI.RoundF)), MyI.UnitF)
                Vs = Math.Min(Vs, Vs_max)
            End If
            Vcap = Vs + fvc
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", CStr(Math.Round(Vcap, MyI.RoundF)), MyI.UnitF)
            Return Vcap

        End Function

        ''' <summary>
        ''' Repeats the steps of ACI_Vcap_Rect, but the limit is applied to the total rather than to
        ''' the steel term alone.
        ''' </summary>
        Public Function ACI_Vcap_Rect_19(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean,
                                        ByRef MyI As ProjectInformation, ByRef MyL As BeamLoad)
            ' Revison to CODE, April 2019, top portion added to bottom option.
            Dim Vp As Double
            Dim Vc As Double
            Dim v As Double
            Dim fvc As Double

            Dim Vs As Double
            Dim s As Double
            Dim Vcap As Double
            Dim Asv As Double
            Dim dataString As String
            Dim Vcmax As Double

            If Not OptLookAtBot Then
                v = CE.H - CE.RStop(0).C
            Else
                v = CE.H - CE.RSbot(0).C
            End If
            Dim Rho As Double = CE.Return_ACI_pw(v)
            s = CE.Sh
            Vc = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)

            Vp = CE.Tw
            Asv = Return_Asw(CE, dataString, MyI, MyXML)
            Vs = ACI_Shear_ResistanceSteel(CC.Fv, Asv, CE.Fy, s, v, MyXML, MyI)
            Vcmax = ACI_318_Shear_stress_vc(CE.Fc, MyXML, Asv, ACI_AvMin(CE.Fc, MyXML, Vc, CC, CE.Sv, CE.Fy, v, Vp, MyI), MyL.P, CE.A, Rho, v, CC, MyI, CE.PrestressType > 0, CE.H / 2, MyL.Mx, MyL.Vx)
            fvc = ACI_Return_PHI_Vc(Vc, CC.Fv, Vcmax, MyXML, MyI)

            ' A factor of 8 gives the stress for the second concrete term, reported as f_vc2.
            Dim BigVc As Double = ACI_318_Shear_stress_vc_times_Factor(CE.Fc, MyXML, MyI, 8, "2")

            ' Vc is an area here, so area times stress times phi gives a force, scaled by ConvFY.
            Dim Vc2 As Double = Vc * BigVc * CC.Fv * MyI.ConvFY
            MyXML.Add_TwoParameterMultiply("V", "c2", GREEK_PHI & "A", "c", "f", "vc2", CStr(Math.Round(Vc2, 2)), MyI.UnitF)
            Dim Umax As Double = fvc + Vc2
            MyXML.Add_TwoParameterAdd("V", "u.max", GREEK_PHI & "V", "c", "V", "c2", CStr(Math.Round(Umax, MyI.RoundF + 1)), MyI.UnitF)

            Vcap = Vs + fvc
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", CStr(Math.Round(Vcap, MyI.RoundF)), MyI.UnitF)

            ' Capping the total at fvc + Vc2 is the same as capping Vs at Vc2. For example,
            ' fvc=50, Vc2=100 and Vs=130 give 180, which is reduced to 150.
            If Vcap > Umax Then
                MyXML.Add_SimpleEqual("Shear strength limited by maximum permitted value V", "u.max", CStr(Math.Round(Umax, MyI.RoundF)), MyI.UnitF)
                Vcap = Umax
            End If

            Return Vcap

        End Function

    End Class

End Module
