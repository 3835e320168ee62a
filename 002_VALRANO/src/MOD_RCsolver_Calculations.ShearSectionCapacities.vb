' Computes the shear capacity of concrete sections, optionally with embedded steel beams, and
' writes each step to the XML result log. The composite routine picks a concrete shear routine by
' design code, sums the steel beams' shear resolved to the section angle, and blends the two using
' the plastic moment ratio Mpl/Mpls. The ACI and AS dispatchers choose a routine by section type,
' and for ACI also by whether the code is ACI 318-2019. Circular ACI sections go to ACI_Vu_CIRCOL,
' which works in kips and inches, applies the hoop spacing limits, and converts the result back to
' project units. Section types a dispatcher does not list give a capacity of zero.
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_SteelBeamCalculator
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODreinforcementProperties

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Region "Shear Section Capacities"

        ''' <summary>
        ''' Returns capacity of Composite Shear section
        ''' </summary>
        ''' <param name="C">Concrete Section Object</param>
        ''' <param name="CC">Concrete Code</param>
        ''' <param name="MyXML">XML object</param>
        ''' <param name="MyL">Load Object</param>
        ''' <param name="OptIncludeAxial">Incude Axial Effects</param>
        ''' <param name="V_RebarIsGood">Yield</param>
        ''' <param name="Smax">Maxiumum</param>
        ''' <param name="MeetsSmax">Meets Maximum Spacing</param>
        ''' <param name="MyI">Project Data object</param>
        ''' <param name="OptTreatAsSlab">Ignore Width</param>
        ''' <returns>Vc</returns>
        Function CompositeShearCapacityEC4BASE(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef Mpl As Double, ByRef Mpls As Double) As Double
            ' Vconc stays zero when the code is none of ACI, EC2 or AS3600. With positive moments
            ' the blend below then reduces to Vsteel.
            Dim Vconc, Vsteel, C1, VsteelApplied As Double

            If CC.IsACI Then
                Vconc = ACI_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf CC.IsEC2 Then
                Vconc = EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
            ElseIf CC.IsAS3600 Then
                Vconc = AS_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            End If
            ' C1 is passed as MyRv into SteelBeam_ShearCaps, which hands it to
            ' SteelBeam_SetGeneralShearCaps for every steel beam.
            C1 = 0.6 ' EC4 node

            MyXML.Add_SimpleEqual("Shear capacity for steel sections with " & GREEK_ALPHA, "v.st", Math.Round(C1, 3), " ")
            Vsteel = SteelBeam_ShearCaps(C, MyI, C1, C.Theta)
            MyXML.Add_SimpleEqual("Shear capacity due to steel V", "cap.steel", Math.Round(Vsteel, MyI.RoundF), MyI.UnitF)
            VsteelApplied = Vsteel


            ' Both plastic moments must be nonzero. Otherwise the bare steel capacity is returned
            ' and no composite line is logged. Example: Vsteel=100, Mpl=200, Mpls=100, Vconc=60
            ' gives min(100*2, 60/(1-0.5)) = min(200, 120) = 120, then max(100, 120) = 120.
            If Mpl <> 0 And Mpls <> 0 Then
                CompositeShearCapacityEC4BASE = Math.Max(VsteelApplied, Math.Min(VsteelApplied * Mpl / Mpls, Vconc * (1 / (1 - (Mpls / Mpl)))))
            Else
                CompositeShearCapacityEC4BASE = Vsteel
                Exit Function
            End If

            MyXML.Add_SimpleEqual("Composite V", "cap.comp", Math.Round(CompositeShearCapacityEC4BASE, MyI.RoundF), MyI.UnitF)

        End Function

        ''' <summary>
        ''' Returns zero when the section has no steel beams or its list is Nothing. For each beam,
        ''' SteelBeam_SetGeneralShearCaps fills MyXR. The beam's two principal capacities are then
        ''' projected onto the load direction and added in absolute value.
        ''' </summary>
        Function SteelBeam_ShearCaps(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation, ByRef MyRv As Double, ByRef THETArad As Double) As Double
            If Not C.HasSteelBeams Then Exit Function
            If C.SteelBMS Is Nothing Then Exit Function
            Dim MyXR As Beam_Check
            With New SteelBeamCalculator
                For i = 0 To C.SteelBMS.Count - 1
                    .SteelBeam_SetGeneralShearCaps(MyXR, C.SteelBMS(i).BM, MyRv, C.SteelBMS(i).BM.Fy, MyI)
                    ' Beam rotation is in degrees and THETArad in radians, so the rotation is
                    ' converted first. Example: rotation 90 and THETArad 0 give AL=π/2, so only
                    ' VcapYY contributes.
                    Dim AL As Double = C.SteelBMS(i).BM.Rotation * Math.PI / 180.0 - THETArad
                    SteelBeam_ShearCaps += Math.Abs(MyXR.VcapXX * Math.Cos(AL)) + Math.Abs(MyXR.VcapYY * Math.Sin(AL))
                Next
            End With
        End Function
        ''' <summary>
        ''' Returns zero when the section has no steel beams or the list is Nothing. Otherwise it
        ''' adds MaX from the local Beam_Check once per beam.
        ''' </summary>
        Function SteelBeam_MomentCaps(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation, ByRef MyRv As Double) As Double
            If Not C.HasSteelBeams Then Exit Function
            If C.SteelBMS Is Nothing Then Exit Function
            Dim MyXR As Beam_Check
            For i = 0 To C.SteelBMS.Count - 1
                SteelBeam_MomentCaps += MyXR.MaX
            Next
        End Function


        ''' <summary>
        ''' Dispatches AS 3600 shear by section type. Rectangular, T, reversed T and general
        ''' sections all use AS_Vcap_Rect. Circular sections use AS_Vu_CIRCOL with the section's own
        ''' spiral flag.
        ''' </summary>
        Function AS_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean) As Double

            Dim OUTtext As String
            Dim IsSpiral As Boolean
            Select Case C.Type
                Case ConcreteSectionType.Rectangle
                    ' Both branches call AS_Vcap_Rect with the same arguments, so OptTreatAsSlab
                    ' does not change the AS result.
                    If OptTreatAsSlab Then
                        AS_BeamShearCapacity = AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, IsSpiral, MyI)
                    Else
                        AS_BeamShearCapacity = AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, IsSpiral, MyI)
                    End If
                Case ConcreteSectionType.Tsection, ConcreteSectionType.ReversedT, ConcreteSectionType.General
                    AS_BeamShearCapacity = AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, IsSpiral, MyI)
                Case ConcreteSectionType.Circular
                    AS_BeamShearCapacity = AS_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, OUTtext, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                ' Any other section type leaves the result at zero.
                Case Else
            End Select


        End Function
        ''' <summary>
        ''' Dispatches ACI shear by section type, and chooses the ACI 318-2019 routines when
        ''' CC.Index matches that code. MeetsSmax is taken ByVal, so a spacing failure flagged by
        ''' the circular routine stays inside this call. V_RebarIsGood and Smax are ByRef and do
        ''' reach the caller.
        ''' </summary>
        Function ACI_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean) As Double

            Dim OUTtext As String
            Dim IsSpiral As Boolean
            Select Case C.Type
                Case ConcreteSectionType.Rectangle
                    ' Outside ACI 318-2019, slab treatment uses ACI_Vcap_Rect_Slab, which takes no
                    ' load object. Under 2019 both cases use the same routine.
                    If OptTreatAsSlab Then
                        If CC.Index = Code_ACI_318_2019 Then
                            ACI_BeamShearCapacity = ACI_Vcap_Rect_19(C, CC, MyXML, IsSpiral, MyI, MyL)
                        Else
                            ACI_BeamShearCapacity = ACI_Vcap_Rect_Slab(C, CC, MyXML, IsSpiral, MyI)
                        End If
                    Else
                        If CC.Index = Code_ACI_318_2019 Then
                            ACI_BeamShearCapacity = ACI_Vcap_Rect_19(C, CC, MyXML, IsSpiral, MyI, MyL)
                        Else
                            ACI_BeamShearCapacity = ACI_Vcap_Rect(C, CC, MyXML, IsSpiral, MyI, MyL)
                        End If
                    End If
                Case ConcreteSectionType.Tsection, ConcreteSectionType.ReversedT, ConcreteSectionType.General
                    If CC.Index = Code_ACI_318_2019 Then
                        ACI_BeamShearCapacity = ACI_Vcap_Rect_19(C, CC, MyXML, IsSpiral, MyI, MyL)
                    Else
                        ACI_BeamShearCapacity = ACI_Vcap_Rect(C, CC, MyXML, IsSpiral, MyI, MyL)
                    End If
                Case ConcreteSectionType.Circular
                    If CC.Index = Code_ACI_318_2019 Then
                        ACI_BeamShearCapacity = ACI_Vu_CIRCOL_19(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, OUTtext, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                    Else
                        ACI_BeamShearCapacity = ACI_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, OUTtext, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                    End If
                ' Other section types return zero.
                Case Else

            End Select


        End Function

        ''' <summary>
        ''' Computes the design shear strength of a circular section. The work is done in kips,
        ''' inches and ksi, and the result is converted back when the project uses another unit
        ''' system. The result is zero when steel strength exceeds twice the limit or when the tie
        ''' spacing exceeds the applicable maximum. Otherwise it is φVs + 0.5φVc.
        ''' </summary>
        Function ACI_Vu_CIRCOL(ByRef SL As ConcreteSection, Mu As Double, Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, MyU As Integer, ByRef Smax1 As Double, ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Vu_Total, Vc1, SingleLegArea, Fyb, Stie, Fv, Fv_conc, Vs, Vcs_max, Smax_hoop, dp As Double
            Stie = SL.Sv
            Dim MyUC As ModMain.UnitConversion
            ' Unit conversion is applied to the copy, so the caller's section keeps its original
            ' units. Vu, Nu and Mu are ByVal, so converting them here is local.
            Dim SLcopy As New ConcreteSection(0)
            SL.Copy(SLcopy)
            ' The bar area is doubled for the two legs a hoop presents to a shear plane.
            SingleLegArea = SL.Rv.Ast * 2

            ' Unit systems 2 and above are converted to the system at index 0. The logged units
            ' are in, k and ksi.
            If MyU >= 2 Then
                MyUC = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                SLcopy.ModifyUnits(MyUC, False)
                Vu = Vu * MyUC.F
                Nu = Nu * MyUC.F
                Mu = Mu * MyUC.M
                Stie = Stie * MyUC.Dx
                SingleLegArea = SingleLegArea * MyUC.A
            End If
            Fv = CC.Fv
            Fv_conc = CC.Fv
            Fyb = SLcopy.Fy
            ' Yield strength is capped at 60 ksi before computing Vs.
            Fyb = Math.Min(Fyb, 60.0#)
            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Math.Round(SingleLegArea, 4), "in2")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Math.Round(Fv, 3), "")
            MyXML.Add_SimpleEqual("F", "y.v", Math.Round(Fyb, 3), "ksi limited to 60 ksi by code")

            Vc1 = Vconc_Cap_Rect(SLcopy, SingleLegArea, Stie, Mu, Vu, Nu, OptionIncludeAxial, True)


            Vcs_max = Fv * Vc1
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Math.Round(Fv, 3), "", Math.Round(Vc1, 3), "", Math.Round(Vcs_max, 3), " k")
            ' The depth is the diameter minus twice the cover of the first top rebar row, floored
            ' at 0.8D. Example: D=24 and C=2 give 20, which beats 0.8*24=19.2, so d=20.
            Dim d As Double = SLcopy.H - 2 * SLcopy.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Math.Round(d, 3), " in")

            d = Math.Max(d, 0.8 * SLcopy.H)
            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Math.Round(d, 3), "in")


            ' The shear area is based on d, not the full diameter.
            Dim Area As Double = Math.PI * d ^ 2.0 / 4.0
            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Math.Round(Area, 2), "in2")

            Vs = Fv_conc * ACI_Vs_COL(Stie, SingleLegArea, Fyb, d, IsSpiral, MyXML)
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", Math.Round(Fv_conc, 3), "", "V", "s", Math.Round(Vs, 3), "k")
            '4*sqrt(f'c)*Ac
            Dim Vs_max = 4 * Math.Sqrt(SLcopy.Fc * 1000) * Area / 1000
            Dim Vs_max2 = ACI_318_Shear_stress_MaxSteelForce(SLcopy.Fc, Area, MyXML, MyI)

            ' If φVs exceeds twice this limit, Vu_Total keeps its default of zero. Smax_hoop also
            ' stays zero, so Smax1 returns zero.
            If Vs > 2 * Vs_max Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided strength steel " & GREEK_PHI & "V", "s", Math.Round(Vs, 3), "k exceeds maximym permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                OUTtext = OUTtext & "Shear reinf greater than upper limit" & vbCrLf

            Else

                Vu_Total = Vs + Vcs_max
                ' When |Vu| exceeds half of φVc, the required steel strength is checked against
                ' the limit to choose a spacing rule. Otherwise no spacing check is made.
                If Math.Abs(Vu) > Vcs_max / 2 Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k exceeds half of concrete strength 0.5Vc")
                    dp = Math.Abs(Vu) - Vcs_max / 2
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", Math.Round(dp, 3), "k")
                    ' The required steel strength is never taken below 0.05 times the shear area.
                    dp = Math.Max(dp, 0.05 * Area)




                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Math.Round(dp, 3), "k")

                    ' A lower required strength allows the looser spacing limit of min(d/2, 24). A
                    ' higher one uses min(d/4, 12). Example: d=20 gives 10 inches or 5 inches.
                    If dp < Vs_max Then

                        Smax_hoop = Math.Min(d / 2, 24)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Math.Round(Smax_hoop, 3), "inch")

                        If Stie > Smax_hoop Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_Total = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." & vbCrLf
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                        End If
                    Else
                        Smax_hoop = Math.Min(d / 4, 12)  'Mustbe less than d/4 and 12 iches
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Math.Round(Smax_hoop, 3), "inch")

                        If Stie > Smax_hoop Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_Total = 0

                            OUTtext = "Shear reinf. spacing greater than d/4." & vbCrLf
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                        End If
                    End If

                    ' When spacing passes, the capacity is steel plus half the factored concrete
                    ' strength. This also resets V_RebarIsGood to True.
                    If Not Stie > Smax_hoop Then
                        V_RebarIsGood = True
                        Vu_Total = Vs + Vcs_max / 2
                        MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", "0.5 " & GREEK_PHI & "V", "c", Math.Round(Vu_Total, 3), "k")
                    End If
                Else
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k does not exceed half of concrete strength 0.5Vc")

                    Vu_Total = Vs + Vcs_max / 2
                    V_RebarIsGood = True
                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "0.5 V", "c", Math.Round(Vu_Total, 3), "k")
                End If

            End If
            ' Smax1 is returned in the caller's units. For unit systems below 2 no conversion is
            ' done and the final two lines are not logged.
            Smax1 = Smax_hoop
            If MyU >= 2 Then
                Vu_Total = Vu_Total * (1 / MyUC.F)
                Smax1 = Smax1 * (1 / MyUC.Dx)
                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", Math.Round(Vu_Total, 3), MyI.UnitF)
            End If
            ACI_Vu_CIRCOL = Vu_Total
        End Function
#End Region

    End Class
End Module
