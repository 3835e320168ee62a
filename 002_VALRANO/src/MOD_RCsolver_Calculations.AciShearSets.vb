' Computes ACI shear checks for concrete sections and writes each step to the report object MyXML
' as it goes, with rounded values and units. The shear area from ACI_ReturnConcreteShearArea and
' the stress fvc give the concrete strength PHI·Vc. The other strength and spacing routines take
' that PHI·Vc value, the stirrup area and the depth as inputs. Limits fixed in base units are
' rescaled by ratios from the UnitConvert table whenever MyI.UnitSystem is not 1, and ConvFY and
' ConvDX bring products into output units. The beam routines read the span length, the end and
' midspan shears and the member's concrete capacity to find where the shear diagram crosses that
' capacity.
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_Tables

Partial Module MOD_RCsolver_Calculations
Partial Public Class RCsolver
#Region "ACI 'SETS' equations"
    '====================================================================================================
    ' Chapter 11 - Shear and Torsion
    ' Page 11-180
    '====================================================================================================
    Public Function ACI_ReturnConcreteShearArea(ByRef C As ConcreteSection, ByRef LookAtX As Boolean,
                                                ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
        ' Returns the area used for concrete shear. The shape chooses the formula, and for shapes
        ' other than circular, round and octagon LookAtX picks which face is multiplied. Those
        ' other shapes read the cover of layer 0, so RStop must hold at least one layer.
        Dim Av As Double
        Select Case C.Type
            Case Is = ConcreteSectionType.Circular
                'JULY-16-2013: for circular and hollow round section the area for shear is the area of a circle
                Av = PI * (C.H ^ 2) / 4
                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Case Is = ConcreteSectionType.Round
                ' The void diameter used is Dinside. With H = 20 and Dinside = 8, this gives
                ' π(400 − 64)/4 ≈ 263.9.
                Av = PI * (C.H ^ 2 - C.Dinside ^ 2) / 4
                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "(Diam-Di)", "", "2", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Case Is = ConcreteSectionType.Octagon
                ' 8·H·cos(π/16)·H·sin(π/16) equals 4·H²·sin(π/8) ≈ 1.531·H², so H = 10 gives about
                ' 153.1; this case writes no report entry.
                Av = 8 * (1 * C.H * Math.Cos(PI / 16) * C.H * Math.Sin(PI / 16))
            Case Else
                ' With LookAtX False, the web Tw is multiplied by the depth H less the cover c of
                ' the first top layer; Tw = 12, H = 24, c = 2 gives 12·22 = 264. With True, H is
                ' multiplied by Tw less cover on both sides, 24·(12 − 4) = 192.
                If LookAtX = False Then
                    Av = C.Tw * (C.H - C.RStop(0).C)
                    MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", "c", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                Else
                    Av = C.H * (C.Tw - 2 * C.RStop(0).C)
                    MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "c", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                End If
        End Select
        Return Av
    End Function
    Public Function ACI_ReturnConcreteShearArea(ByRef C As ConcreteSection, ByRef LookAtXUS As Boolean,
                                                ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal OptLookAtBot As Boolean,
                                                ByRef MyI As ProjectInformation) As Double
        ' Uses the same formulas as the first overload, but the shape is matched on the numeric
        ' type codes 4, 7 and 8. The direction flag has the opposite sense here: LookAtXUS True
        ' gives B(H − c), whereas in the first overload LookAtX False does.
        Dim Av As Double
        Select Case C.Type
            Case 4 'JULY-16-2013: for circular and hollow round section the area for shear is the area of a circle
                Av = PI * (C.H ^ 2) / 4
                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Case 7
                Av = PI * (C.H ^ 2 - C.Dinside ^ 2) / 4
                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "(Diam-Di)", "", "2", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Case 8
                Av = 8 * (1 * C.H * Math.Cos(PI / 16) * C.H * Math.Sin(PI / 16))
            Case Else
                If LookAtXUS = True Then
                    ' With OptLookAtBot False the cover comes from RStop(0), otherwise from
                    ' RSbot(0). The report label shows cTop or cBot to match.
                    If OptLookAtBot = False Then
                        Av = C.Tw * (C.H - C.RStop(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", " cTop", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                    Else
                        Av = C.Tw * (C.H - C.RSbot(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", " cBot", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                    End If
                Else
                    If OptLookAtBot = False Then
                        Av = C.H * (C.Tw - 2 * C.RStop(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "2 cTop", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                    Else
                        Av = C.H * (C.Tw - 2 * C.RSbot(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "2 cBot", "", "", ")", Math.Round(Av, MyI.RoundA), MyI.UnitA)
                    End If
                End If
        End Select
        Return Av
    End Function
    '====================================================================================================
    ' Section 11.3.1.1, Page 11-181
    '     Vc ='PHI' * (2*lamda*sqrt(fc)*Acc)                  11-3
    '     Where PHI = 0.75                                    11.3.2.3
    '====================================================================================================
    Public Function ACI_Return_PHI_Vc(ByRef Ac As Double, ByRef PHI As Double, ByRef fvc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                      ByRef MyI As ProjectInformation) As Double
        Dim vc As Double
        ' Multiplies area, concrete shear stress and PHI, then ConvFY scales the stress-times-area
        ' product into force units. Ac = 264, fvc = 0.11, PHI = 0.75 and ConvFY = 1 give 21.78.
        ' The report shows PHI to three decimals and the other values at the project's rounding.
        vc = Ac * fvc * PHI * MyI.ConvFY
        MyXML.Add_ThreeParameterMultiply(GREEK_PHI & "V", "c", GREEK_PHI, "", "A", "vc", "f", "vc", Math.Round(PHI, 3), Math.Round(Ac, MyI.RoundA), Math.Round(fvc, MyI.RoundF), Math.Round(vc, MyI.RoundF), MyI.UnitF)
        Return vc
    End Function
    Public Function ACI_Shear_Required_SteelResistance_PHI_Vs(ByRef PHI As Double, ByRef fVc As Double, ByRef Vdes As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                              ByRef MyI As ProjectInformation) As Double
        Dim Vs As Double
        'Section 11.4.7.4 to determine overall shear strength needed from steel per ACI
        Vs = (Vdes - 0.5 * fVc) / PHI
        MyXML.Add_FractionTwoByOne("Required steel strength V", "st", "V", "des", "", "- 0.5 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", Math.Round(Vs, MyI.RoundF), MyI.UnitF)
        ' The raw and the floored values are both reported. A small or negative demand is lifted
        ' here: Vdes = 12 gives 2.67, raised to 10.
        Vs = Math.Max(Vs, 0.5 * fVc) 'but it is not less than required 0.5 * Vc, P159 notes
        MyXML.Add_TwoParameterMaxComma("V", "st", "V", "s", "0.5 " & GREEK_PHI & " V", "c", Math.Round(Vs, MyI.RoundF), MyI.UnitF)
        Return Vs
    End Function
    '====================================================================================================
    ' Calculate Steel Shear Strength
    ' 'PHI' * (Astw*Fy*d/s)
    '====================================================================================================
    Public Function ACI_Shear_ResistanceSteel(ByRef PHI As Double, ByRef Astw As Double, ByRef Fy As Double, ByRef s As Double, ByRef d As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim PHIVs As Double, Fy_Max As Double, Fy_Act As Double
        '60 ksi max. steel strength for shear
        Fy_Max = 60 'ksi
        ' UnitConvert is indexed by UnitSystem − 1. System 1 keeps the 60 as written, and any
        ' other system rescales it by the ratio of the stress factor at index 0 to its own.
        If (MyI.UnitSystem <> 1) Then 'This is the only value on the US units that is different on the metric ones.
            Fy_Max = Fy_Max * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End If
        ' A stronger bar is held to the cap, so Fy = 75 under the US cap is used as 60.
        Fy_Act = Math.Min(Fy, Fy_Max)
        MyXML.Add_SimpleEqual("60 ksi max. steel strength for shear F", "y.vmax", Math.Round(Fy_Max, MyI.RoundF), MyI.UnitFy)
        MyXML.Add_SimpleEqual("Steel strength for shear F", "yv", Math.Round(Fy_Act, MyI.RoundF), MyI.UnitFy)
        ' A spacing of zero or less yields zero capacity instead of dividing by it. Otherwise PHI
        ' = 0.75, Astw = 0.4, Fy = 60, d = 22, s = 10 and ConvFY = 1 give 0.75·0.4·60·22/10 =
        ' 39.6.
        If s > 0 Then
            PHIVs = PHI * Astw * Fy_Act * (d) * MyI.ConvFY / s
        Else
            PHIVs = 0.0#
        End If
        MyXML.Add_ThreeParameterMerge("Available steel shear strength " &
                                      GREEK_PHI & " V",
                                      "r.st",
                                      GREEK_PHI & " d A",
                                      "stw", "", "", "", "F",
                                      "yv", "", "/", "s", "", "", "",
                                      Math.Round(PHIVs, MyI.RoundF), MyI.UnitF)

        Return PHIVs
    End Function
    '====================================================================================================
    ' The following function determine the maximun permittedd shear stress per ACI 318-11 Section 11.5.6.8 P11-186
    ' Vs max = 4 * lamda*sqrt(fc)*Acc
    '        where lambda = 1.0
    '====================================================================================================
    Public Function ACI_MaxShearReinforcementStrength(ByRef fVc As Double, ByRef PHI As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double
        Dim Vs As Double
        ' Because fVc carries PHI, dividing by PHI leaves four times the unreduced Vc. fVc = 20
        ' and PHI = 0.75 give 106.67.
        Vs = 4.0# * fVc / PHI
        MyXML.Add_TwoParameterFractionExtended("Max. permitted shear strengh on steel V", "s.max", "4 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", Math.Round(Vs, MyI.RoundF), MyI.UnitF)
        Return Vs
    End Function
    '====================================================================================================
    ' Determining spacing for Large Steel Shear rebars
    '     S =as needed
    '     Smax1 = 24 in
    '     Smax2 <= d/2
    '====================================================================================================
    Public Function ACI_ShearReinforcementSpacing(ByRef Vst As Double, ByRef d As Double, ByRef Astw As Double, ByRef Fy As Double,
                                                  ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim s As Double, Fy_Max As Double, Fy_Act As Double, Smax As Double
        Smax = 24 'in
        ' Rescales the 24 the same way as the stress cap, but with the length factor Dx instead of
        ' fc.
        If (MyI.UnitSystem <> 1) Then 'This is the only value on the US units that is different on the metric ones
            Smax = Smax * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If
        MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.1", Math.Round(Smax, MyI.RoundDX), MyI.UnitD)
        MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.2", Math.Round(d / 2, MyI.RoundDX), MyI.UnitD)

        '60 ksi max. steel strength for shear
        Fy_Max = 60 'ksi
        ' Repeats the cap block in ACI_Shear_ResistanceSteel. The two must stay equal so that
        ' spacing and capacity use the same yield stress.
        If (MyI.UnitSystem <> 1) Then 'This is the only value on the US units that is different on the metric ones.
            Fy_Max = Fy_Max * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End If
        Fy_Act = Math.Min(Fy, Fy_Max)
        MyXML.Add_SimpleEqual("60 ksi max. steel strength for shear F", "y.vmax", Math.Round(Fy_Max, MyI.RoundF), MyI.UnitFy)
        MyXML.Add_SimpleEqual("Steel strength for shear F", "yv", Math.Round(Fy_Act, MyI.RoundF), MyI.UnitFy)
        ' Solves spacing from Vst = Astw·Fy·d/s, with no PHI term. It uses |Vst|, so a negative
        ' demand still gives a positive spacing. Astw = 0.4, Fy = 60, d = 22 and Vst = 26.67 give
        ' 19.8, cut to d/2 = 11, then kept at 11 by Smax = 24. A zero demand skips the division
        ' and starts from d/2.
        If Math.Abs(Vst) > 0 Then
            S = Astw * Fy_Act * (d) * MyI.ConvFY / Math.Abs(Vst)
            MyXML.Add_ThreeParameterMerge("Required shear bar spacing S",
                                          "v", "d A", "stw", "", "", "", "F",
                                          "yv", "", "/", "V", "st", "", "", Math.Round(S, MyI.RoundDX), MyI.UnitD)
            S = Math.Min(S, d / 2)
        Else
            S = d / 2
        End If
        S = Math.Min(S, Smax)
        MyXML.Add_SimpleText("Shear bar spacing must be smaller than Smax1, Smax2. Therefore: ")
        MyXML.Add_SimpleEqual("Shear bar spacing S", "v", Math.Round(S, MyI.RoundDX), MyI.UnitD)
        Return S
    End Function
    '====================================================================================================
    ' Determining spacing for Minimun Shear Minimum Reinforcement
    '     Smax1 <= d/2                                   from 1
    '     Smax2 =  24 in
    '     S =as needed
    '====================================================================================================
    Public Function ACI_ShearReinforcementSpacingMinReinf(ByRef d As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                          ByRef MyI As ProjectInformation) As Double
        Dim s As Double, Smax As Double
        Smax = 24 'in
        If (MyI.UnitSystem <> 1) Then 'This is the only value on the US units that is different on the metric ones.
            Smax = Smax * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If
        MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.1", Math.Round(Smax, MyI.RoundDX), MyI.UnitD)
        MyXML.Add_SimpleEqual("Max. shear reinforcement spacing d/2= S", "max.2", Math.Round(d / 2, MyI.RoundDX), MyI.UnitD)
        ' Minimum-reinforcement spacing needs no strength term: it is the smaller of d/2 and Smax,
        ' so d = 22 gives 11.
        S = d / 2.0#
        S = Math.Min(S, Smax)
        MyXML.Add_SimpleText("Shear bar spacing must be smaller than Smax1, Smax2. Therefore: ")
        MyXML.Add_SimpleEqual("Shear bar spacing S", "v", Math.Round(S, MyI.RoundDX), MyI.UnitD)
        Return S
    End Function

    '====================================================================================================
    ' Determining spacing for Shear Ties per ACI 318-14 7.10.5.2 (P131 N)
    '     Maximum tie spacing is the smallest of:
    '       1. 16 x longitudinal bar diameter
    '       2. 48 x tie bar diameter
    '       3. Least column dimension
    '====================================================================================================
    Public Function ACI_Column_ShearTies_MaxSpacing(ByRef S As ConcreteSection, ByRef rv As Rebar, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
        ' Returns the smallest of three tie-spacing limits. dmin holds the tie-bar limit and dmax
        ' the longitudinal-bar limit; they are not an ordered range. The parameter S is the
        ' ConcreteSection, not a spacing. The longitudinal bar is taken from the first top layer,
        ' so RStop must not be empty.
        Dim d As Double, dmax As Double, dmin As Double, dH As Double

        MyXML.Add_SimpleText("Max. column tie spacing according to section 7.10.5.2:")

        dmin = rv.D * 48
        MyXML.Add_TwoParameterMultiply("From shear bars S", "max.rv", "48", "", rv.Name & ".diam", "", Math.Round(dmin, MyI.RoundDX), MyI.UnitD)

        dmax = S.RStop(0).R.D * 16
        MyXML.Add_TwoParameterMultiply("From long bars S", "max.rlong", "16", "", S.RStop(0).R.Name & ".diam", "", Math.Round(dmax, MyI.RoundDX), MyI.UnitD)

        ' Circular sections use the diameter H alone. Every other type, T-sections included, takes
        ' the smaller of H and Tw.
        Select Case S.Type
            Case ConcreteSectionType.Circular
                dH = S.H
            Case ConcreteSectionType.Tsection
                dH = Math.Min(S.H, S.Tw)
            Case Else
                dH = Math.Min(S.H, S.Tw)
        End Select
        MyXML.Add_SimpleEqual("From smallest column dimension S", "max.dim", Math.Round(dH, MyI.RoundDX), MyI.UnitD)

        ' A tie diameter of 0.375 gives 48·0.375 = 18 and a bar diameter of 1.0 gives 16. H = 20
        ' and Tw = 14 give 14, so the returned limit is 14.
        d = Math.Min(dmin, dmax)
        d = Math.Min(d, dH)
        MyXML.Add_SimpleEqual("Thus maximum tie spacing S", "max.tie", Math.Round(d, MyI.RoundDX), MyI.UnitD)
        Return d
    End Function
    ''' <summary>
    ''' Pairs the midspan position with the span ends 0 and L and with the Vyy of load entries 0 and
    ''' 2. Find_VALinBetweenX gets a target value followed by two value pairs, the same order the
    ''' critical-length routine uses. vc only supplies the zero start position.
    ''' </summary>
    Public Function Beam_ShearForce_AtCenter(ByRef MyCE As ConcreteElement) As Double
        Dim Xc, vc As Double
        Xc = MyCE.L / 2.0#
        vc = 0.0#
        Return Find_VALinBetweenX(Xc, vc, MyCE.Load_Min(0).Vyy, MyCE.L, MyCE.Load_Min(2).Vyy)
    End Function
    ''' <summary>
    ''' Finds the positions L1 and L2 where the shear diagram meets the concrete capacity VcapX near
    ''' each end. Results come back through the ByRef L1 and L2; the function itself returns no
    ''' value. Both start at midspan and stay there when a search does not apply.
    ''' </summary>
    Public Function ACI_ShearBeam_ReturnCriticalCenterLengths(ByRef MyCE As ConcreteElement,
                                                              ByRef L1 As Double, ByRef L2 As Double,
                                                              ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                              ByRef MyI As ProjectInformation)
        Dim DD As Double
        Dim vo, Vo1, Vo2, Vcap As Double
        Dim s As Integer

        L1 = MyCE.L / 2.0#
        L2 = MyCE.L / 2.0#

        ' FIRST GET THE SHEAR CAPACITY WITH NO REINFORCEMENT = Concrete capacity
        DD = Return_D(MyCE, 0): DD = DD * MyI.ConvDX

        DD = DD / 2 'HALF OF THE WIDTH OF THE CONDITION IS WHERE WITHIN CONDITION. OTHER HALF IS WITHIN.
        ' When the half-depth reaches midspan there is no end zone to search, so L1 and L2 stay at
        ' L/2.
        If DD >= L1 Then Exit Function
        Vo1 = Return_VE2(MyCE, 0) ' shear OF NODE1
        Vo2 = Return_VE2(MyCE, 2) ' shear OF NODE2
        Vo = Return_VE2(MyCE, 1) ' shear OF Mid Span
        Vcap = MyCE.Sections(1).VcapX 'GET THE SHEAR CAPACITY OF THE MEMBER
        ' s takes the sign of the end shear, so the capacity is compared on the same side of zero
        ' as the diagram.
        s = 1
        If Vo1 < 0 Then s = -1
        ' A crossing is sought only when the end shear exceeds the capacity, and L1 stays at L/2
        ' unless the target lies between the end and midspan shears. When the capacity covers the
        ' end shear, L1 is DD. Take L = 20, DD = 1, Vo1 = −30, Vo = 0 and Vcap = 15: s = −1 and
        ' the target is −15, inside [−30, 0], so L1 is sought between x = 1 and x = 10.
        If Vcap < Math.Abs(Vo1) Then
            MyXML.Add_SimpleText("Locate where shear capacity Vcap.c intersects shear diagram on the left side:")
            If Math.Min(Vo1, Vo) <= s * Vcap And s * Vcap <= Math.Max(Vo1, Vo) Then
                L1 = Find_VALinBetweenX(s * Vcap, Vo1, DD, Vo, 0.5 * MyCE.L)
            End If
        Else
            L1 = DD
        End If
        s = 1
        If Vo2 < 0 Then s = -1
        ' Mirrors the left side: the search runs from midspan to L − DD, and full capacity sets L2
        ' to L − DD, which is DD measured from the right end.
        If Vcap < Math.Abs(Vo2) Then
            MyXML.Add_SimpleText("Locate where shear capacity Vcap.c intersects shear diagram on the right side:")
            If Math.Min(Vo2, Vo) <= s * Vcap And s * Vcap <= Math.Max(Vo2, Vo) Then
                L2 = Find_VALinBetweenX(s * Vcap, Vo, 0.5 * MyCE.L, Vo2, MyCE.L - DD)
            End If
        Else
            L2 = MyCE.L - DD
        End If

    End Function


#End Region
End Class
End Module
