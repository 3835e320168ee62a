' Computes the apparent earth pressure at a point from a Peck-style trapezoidal diagram for
' cohesive soil, and re-scales active spring pressures from Rankine to Coulomb values to account
' for wall friction. PpeckFHWA picks a stiff-clay or soft-clay peak pressure from the ratio of
' gamma H to cohesion, then locates the point within the top triangle, the constant middle or the
' bottom triangle of the diagram. Drive_ReCALC_WallFriction walks every depth node on one side and
' passes each active frictional spring to Drive_ReCalc_WallFrictionSoilSpring, which overwrites
' that spring's Sa and R in place. Every routine appends readable steps to the tempECHO text and,
' when the report option is set, to MyXML.
Imports System.Data.SqlTypes
Imports VALRANO.MOD_ANG_Point
Imports VALRANO.MOD_DeepCalcTypes
Imports VALRANO.MOD_SR_SEG
Imports VALRANO.MOD_XmlResults
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Devices

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Returns the cohesive apparent pressure at depth Hcur in an excavation of height H. It
    ''' returns 0 for rock, or unless the soil has c &gt; 0 with zero friction. mClay is the
    ''' stiff-clay coefficient m and is only read. The soft-clay branch is chosen when gamma H over
    ''' c exceeds 4.
    ''' </summary>
    Public Function PpeckFHWA(ByRef MyS As SoilSpring, MyN As Integer, gH As Double, Hcur As Double, H As Double,
                              DK As Double, ByRef mClay As Double, ByRef Use50PerCentLimitModification As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Mangle As Double, ByRef AlphaSur As Double, ByRef OptRecordXML As Boolean,
                              ByRef MyXML As MyXML_Result, ByRef HtrTOP As Double, ByRef HtrBOT As Double, ByRef NsIndex As Double, ByRef Soils() As Soil, ByRef MyI As ProjectInformation,
                              ghTOT As Double, OptGHmethodSoftClays As Integer) As Double
        'g*h coming in is for the current material

        Dim result As Double = 0.0
        ' ApparentPressure is the peak ordinate pA1 of the diagram; MaxStrPress is the value at
        ' Hcur, which becomes the result.
        Dim ApparentPressure As Double = 0.0
        Dim f As Double = 0.0
        Dim MaxStrPress As Double = 0.0
        Dim denom As Double = 1
        ' oClay keeps the stiff-clay coefficient m, used for the stiff peak and as the lower bound
        ' on the soft-clay peak.
        Dim oClay As Double = mClay
        Dim mClay_f As Double
        Dim ratio As Double
        Dim strField As Double = 0

        Dim Val_STR As String
        Dim par1 As String
        Dim tempS As String
        Dim tempSS As String
        Dim par0 As String
        Dim par2 As String

        ' Zero excavation height ends the function before any echo text, so it returns the default
        ' 0.0.
        If H = 0 Then Exit Function

        ' Rock layers skip the whole calculation and return 0.
        If Soils(MyS.SoilIndex(MyN)).SoilType <> SoilType.ROCK Then
            'Pressure from soft clay, Fr = 0 and Su > 0
            If MyS.c(MyN) > 0 And MyS.Fr(MyN) = 0 Then
                ' Friction is held in radians, so it is converted to degrees for the echo text.
                tempECHO = tempECHO & MySpaceS & "* Peck solution with c' or Su = " & System.Math.Round(MyS.c(MyN), 3) & ", Friction= " & System.Math.Round(MyS.Fr(MyN) * 180 / 3.141592653589793, 3) & " deg" & vbCrLf
                If OptRecordXML = True Then
                    par2 = "Peck solution with effective cohesion or undrained shear strength, c"
                    par0 = CStr(MyN)
                    par1 = CStr(System.Math.Round(MyS.c(MyN), 3))
                    MyXML.Add_SimpleEqual(par2, par0, par1, MyI.UnitS)
                    MyN = CInt(par0)
                    MyXML.Add_SimpleEqual(Mod_Math.GREEK_GAMMA + " H", "", CStr(System.Math.Round(gH, 3)), MyI.UnitS + " according to Peck is based on effective vertical stress at point.")
                End If

                'correction for small depth of excavation in stiff clays
                ratio = gH / MyS.c(MyN)
                ' Stability ratio gamma H / c; any option value of 1 or more switches it to total
                ' stress. Example: gH = 120 and c = 40 give 3 (stiff branch), while c = 20 gives 6
                ' (soft branch).
                If OptGHmethodSoftClays >= 1 Then
                    ratio = ghTOT / MyS.c(MyN)
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Peck gamma H formulation and soft clay limit defined with total stress")
                    End If
                End If
                If OptRecordXML = True Then
                    MyXML.Add_TwoParameterFraction("rat", "stiff.clay", Mod_Math.GREEK_GAMMA + " H", "exc.", "c or Su", "", CStr(System.Math.Round(ratio, 3)), " using gamma H as effective stress at excavation level.")
                End If

                'apparent pressures
                If ratio <= 4 Then
                    '22.02.17 For stiff clays, the maximum pressure should be at least equal to a Rankine active trapezoid:
                    ApparentPressure = oClay * gH
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("ratio is smaller equal than 4, thus stiff clay apparent earth pressure diagram applies:")
                        MyXML.Add_TwoParameterMultiply("Maximum apparent earth pressure p", "a.1", "m", "stiff.clays", Mod_Math.GREEK_GAMMA + " H", "exc.", CStr(System.Math.Round(ApparentPressure, 3)), MyI.UnitS, CStr(System.Math.Round(oClay, 3)), CStr(System.Math.Round(gH, 3)))
                    End If
                    ' Stiff-clay peak is m times gamma H, e.g. m = 0.3 and gH = 120 give pA1 = 36.
                    tempECHO = tempECHO & MySpaceS & "* Stiff clay solution max pressure pA1 = mClay x gH = " & System.Math.Round(oClay, 3) & " x " & System.Math.Round(gH, 3) & "= " & System.Math.Round(ApparentPressure, 3) & MyI.UnitS & vbCrLf

                    '22.02.19 triangular stress within HtrTop
                    If Hcur < HtrTOP Then
                        ' Inside the top band, pressure rises linearly from 0 at the surface to
                        ' pA1 at HtrTOP. Example: pA1 = 60, HtrTOP = 2, Hcur = 1 gives f = 30 and
                        ' p = 30.
                        f = ApparentPressure / HtrTOP
                        MaxStrPress = f * Hcur
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Point falls within top triangular excavation height, thus apparent pressure:")
                            MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", " H", "triangle.top", "", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                            MyXML.Add_SimpleEqual("H", "cur", CStr(System.Math.Round(Hcur, 3)), MyI.UnitL)
                        End If
                    Else
                        ' Inside the bottom band, pressure falls linearly from pA1 at H - HtrBOT
                        ' to 0 at H. Example: H = 10, HtrBOT = 2.5, pA1 = 60, Hcur = 9 gives f =
                        ' 24 and p = 60 - 24 x 1.5 = 24.
                        If Hcur > H - HtrBOT Then
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Point falls within bottom triangular pressure height, thus apparent pressure:")
                            End If
                            f = ApparentPressure / HtrBOT
                            MaxStrPress = ApparentPressure - f * (Hcur - (H - HtrBOT))
                            If OptRecordXML = True Then
                                MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hcur - HstartBOT)) p", "a.1", "H", "triangle.bot", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                                MyXML.Add_SimpleEqual("H", "cur", CStr(System.Math.Round(Hcur, 3)), MyI.UnitL)
                            End If
                            ' With the modification on, points no higher than HtrTOP/2 above the
                            ' base use the distance to the base instead. Example: HtrTOP = 2, Hcur
                            ' = 9.5 passes the test (9.5 >= 9) and p becomes 60 - 24 x 0.5 = 48
                            ' instead of 60 - 24 x 2 = 12.
                            If Use50PerCentLimitModification = True Then
                                If Hcur >= H - HtrTOP / 2 Then
                                    MaxStrPress = ApparentPressure - f * (H - Hcur)
                                    If OptRecordXML = True Then
                                        MyXML.Add_SimpleText("50% minimum apparent earth pressure modification applied.")
                                        MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hexc- Hcur) p", "a.1", "H", "triangle.bot", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                                    End If
                                End If
                            End If
                        Else
                            ' Between the two triangles the diagram is constant at pA1.
                            MaxStrPress = ApparentPressure
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleEqual("Point falls within constant pressure Hexc, thus apparent pressure p", "c1", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                            End If
                        End If
                    End If
                Else

                    'Soft Clay formulation
                    'p = Gamma*H*(1-0.4*4Su/(GammaH)+DK)
                    denom = 1.0
                    ' The reduction factor on 4c is 0.4, raised to 1.0 when NsIndex is below 6.
                    Dim factor4 As Double = 0.4
                    If NsIndex < 6 Then factor4 = 1.0

                    Dim gh_for_class As Double = gH
                    Dim gh_eff As Double = gH
                    If OptGHmethodSoftClays = 1 Then
                        gh_for_class = ghTOT
                        gh_eff = ghTOT
                    End If
                    If OptGHmethodSoftClays = 2 Then
                        gh_eff = gh_for_class
                        gh_for_class = ghTOT
                    End If
                    ' Soft-clay peak gH x (1 - factor x 4c / gH + DK). Example with effective gH =
                    ' 100, c = 20, DK = 0: factor 0.4 gives 100 x (1 - 0.32) = 68, while factor
                    ' 1.0 gives 20.
                    ApparentPressure = gh_eff * (1 - factor4 * 4 * MyS.c(MyN) / gh_for_class + DK)
                    tempECHO = tempECHO & MySpaceS & "* Soft clay solution, max pressure pA1 = gH (1- " & System.Math.Round(factor4, 3) & " x 4 x (c or Su)/gH +DK = " & vbCrLf
                    If OptRecordXML = True Then
                        Select Case OptGHmethodSoftClays
                            Case 0
                                MyXML.Add_ThreeParameterMerge("p", "a.1", Mod_Math.GREEK_GAMMA + " H", "exc.", "", "-", "", CStr(factor4) + " x 4 x c", "", "", "+", Mod_Math.GREEK_DELTA_CAP + "K " + Mod_Math.GREEK_GAMMA + " H", "", "", "", CStr(System.Math.Round(ApparentPressure, 3)), MyI.UnitS)
                            Case 1
                                MyXML.Add_SimpleText("Soft clay approach using total gamma x h")
                                MyXML.Add_SimpleEqual(Mod_Math.GREEK_GAMMA + " H", "tot", CStr(System.Math.Round(ghTOT, 3)), MyI.UnitS)
                                MyXML.Add_ThreeParameterMerge("p", "a.1", Mod_Math.GREEK_GAMMA + " H", "exc.", "", "-", "", CStr(factor4) + " x 4 x c", "", "", "+", Mod_Math.GREEK_DELTA_CAP + "K " + Mod_Math.GREEK_GAMMA + " H.tot", "", "", "", CStr(System.Math.Round(ApparentPressure, 3)), MyI.UnitS)
                            Case 2
                                MyXML.Add_SimpleText("Soft clay approach using total gamma x h for classification")
                                MyXML.Add_SimpleText("Soft clay approach using effective gamma x h for pressure")
                                MyXML.Add_SimpleEqual(Mod_Math.GREEK_GAMMA + " H", "tot", CStr(System.Math.Round(ghTOT, 3)), MyI.UnitS)
                                MyXML.Add_ThreeParameterMerge("p", "a.1", Mod_Math.GREEK_GAMMA + " H", "eff.exc.", "", "-", "", CStr(factor4) + " x 4 x c", "", "", "+", Mod_Math.GREEK_DELTA_CAP + "K " + Mod_Math.GREEK_GAMMA + " H.tot", "", "", "", CStr(System.Math.Round(ApparentPressure, 3)), MyI.UnitS)
                        End Select
                    End If

                    ' The soft-clay peak is floored at the stiff-clay value m x gH, e.g. m = 0.3,
                    ' gH = 100 lifts a peak of 20 to 30.
                    If ApparentPressure < oClay * gH Then
                        ApparentPressure = oClay * gH
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("Pressure smaller than stiff clay apparent earth pressure diagram not permitted p", "a.1", CStr(System.Math.Round(ApparentPressure, 3)), MyI.UnitS)
                        End If
                    End If

                    ' The soft-clay diagram has only the top triangle; below HtrTOP the pressure
                    ' stays at pA1 down to the base, with no bottom taper.
                    If Hcur < HtrTOP Then
                        f = ApparentPressure / HtrTOP
                        MaxStrPress = f * Hcur
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleText("Point falls within top triangular pressure height, thus apparent pressure:")
                            MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "H", "triangle.TOP", "", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                            MyXML.Add_SimpleEqual("H", "cur", CStr(System.Math.Round(Hcur, 3)), MyI.UnitL)
                        End If
                    Else
                        MaxStrPress = ApparentPressure
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("Point falls below in bottom pressure part, thus apparent pressure p", "c1", CStr(System.Math.Round(MaxStrPress, 3)), MyI.UnitS)
                        End If
                    End If


                End If
                ' Mangle scales either branch's result for a sloped ground surface; the report
                ' shows it as 1 + sin of the surface angle AlphaSur.
                MaxStrPress = MaxStrPress * Mangle

                If Mangle <> 1 And OptRecordXML = True Then
                    MyXML.Add_SimpleText("Ground surface is sloped, increase apparent pressure:")
                    MyXML.Add_TwoParameterMultiply("p", "c", "(1 + sin(" + CStr(System.Math.Round(AlphaSur * 180 / Math.PI, 2)) + "deg))", "", "p", "c1", CStr(Math.Round(MaxStrPress, 3)), MyI.UnitS)
                End If
            End If
            ' Negative values, e.g. from a negative Mangle or a point below the base in the bottom
            ' triangle, are clamped to 0 so no tensile pressure is returned.
            MaxStrPress = Math.Max(MaxStrPress, 0.0)


            ' Only a positive cohesive pressure gets an echo line and an XML entry.
            If MaxStrPress > 0 Then
                tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & System.Math.Round(MaxStrPress, 3) & MyI.UnitS & vbCrLf
                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Apparent pressure at point due to cohesive component p", "c", CStr(Math.Round(MaxStrPress, 3)), MyI.UnitS)
                End If
            End If
        End If

fine:
        ' MaxStrPress stays 0 when no branch set it, so unmatched soils give a zero result.
        PpeckFHWA = MaxStrPress
    End Function

    Public Sub Drive_ReCALC_WallFriction(MyN As Integer, DR_Side As Integer, ByRef MyW As WallResults,
                                          ByRef MyST As Stage, ByRef tempECHO As String, ByRef MySpaceS As String,
                                          ByRef OptReportXML As Boolean, ByRef MyXML As MyXML_Result,
                                          ByRef Winst As WallInstance, ByRef Soils() As Soil, ByRef MyI As ProjectInformation)
        Dim i As Integer
        Dim FrictionUs As Double
        Dim iL As Integer = -1
        Dim tBeta As Double = Math.PI / 2

        ' iL is passed by reference, so the last soil index reported carries over from spring to
        ' spring and node to node, and each soil's header is written only when the soil changes.
        If DR_Side = eDR.DR_Left Then
            For i = 0 To MyW.Nd
                'Rankine earth pressure
                If MyW.SpLI(i).IsActive(MyN) = True Then
                    If MyW.SpLI(i).Fr(MyN) > 0 Then
                        Drive_ReCalc_WallFrictionSoilSpring(MyW.SpLI(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "left", Winst, Soils, MyI)
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        FrictionUs = MyW.SpLJ(i).Fr(MyN)
                        Drive_ReCalc_WallFrictionSoilSpring(MyW.SpLJ(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "left", Winst, Soils, MyI)
                    End If
                End If
            Next i
        End If

        ' iL is reset to -1 so the first right-side spring always writes its soil header.
        If DR_Side = eDR.DR_Right Then
            iL = -1
            For i = 0 To MyW.Nd
                'Rankine earth pressure
                If MyW.SpRI(i).IsActive(MyN) = True Then
                    If MyW.SpRI(i).Fr(MyN) > 0 Then
                        Drive_ReCalc_WallFrictionSoilSpring(MyW.SpRI(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "right", Winst, Soils, MyI)
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then
                        Drive_ReCalc_WallFrictionSoilSpring(MyW.SpRJ(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "right", Winst, Soils, MyI)
                    End If
                End If
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Rewrites SP.Sa and SP.R for stage MyN from Rankine to Coulomb active values with a cohesion
    ''' correction, and reports the coefficients when the soil index changes. Must run once per
    ''' spring per stage, since a second call would scale the already adjusted values again.
    ''' </summary>
    Public Sub Drive_ReCalc_WallFrictionSoilSpring(ByRef SP As SoilSpring, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i As Integer, ByRef iL As Integer,
                                                   ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MySideS As String,
                                                   ByRef Winst As WallInstance, ByRef Soils() As Soil, ByRef MyI As ProjectInformation)
        Dim FrictionUS As Double
        Dim tR As Double
        Dim tSa As Double
        Dim tBeta As Double = Math.PI / 2
        Dim DFric As Double  'wall friction angle
        Dim DeltaEp As Double
        Dim kRank As Double
        Dim kCoul As Double
        Dim addc As Double
        Dim Myc As Double
        Dim Mys As Double
        Dim MyO() As String

        FrictionUS = SP.Fr(MyN)
        tR = SP.R(MyN)
        tSa = SP.Sa(MyN)
        ' tBeta = pi/2 is a vertical back face. Check of the formulas below: at phi = 30 deg with
        ' zero wall friction, kRank = 0.5/1.5 = 1/3 and kCoul = 0.75 / (1 + sqrt(0.25))^2 = 1/3,
        ' so the scale factor is 1 and addc = 2c(sqrt(1/3) - sqrt(1/3)) = 0, leaving Sa and R
        ' unchanged.
        DFric = Return_WallFriction(FrictionUS, Winst, tBeta, DeltaEp, True, Winst.OptUseDifferentActiveDelta)
        'Rankine pressure coefficient
        kRank = (1 - Math.Sin(FrictionUS)) / (1 + Math.Sin(FrictionUS))
        'Coulomb earth pressure coefficients for failure wedge
        kCoul = Math.Cos(FrictionUS) * Math.Cos(FrictionUS) / (Math.Cos(DFric) *
                                                               ((1 + Math.Sqrt(Math.Sin(DFric + FrictionUS) *
                                                               Math.Sin(FrictionUS) / Math.Cos(DFric))) ^ 2)) * Math.Cos(DFric)
        'Correction of cohesion
        addc = 2 * SP.c(MyN) * (kCoul / Math.Sqrt(kRank) - Math.Sqrt(kCoul))
        'driving part adjust: resisting part adjust:
        SP.Sa(MyN) = Math.Max(tSa * kCoul / kRank + addc, 0)
        ' Sa becomes tSa x kCoul/kRank + addc, floored at 0. R is scaled by the same ratio as Sa,
        ' cohesion term included; when the old Sa is 0 that ratio cannot be formed, so the plain
        ' kCoul/kRank ratio is used.
        If tSa = 0 Then
            SP.R(MyN) = tR * kCoul / kRank
        Else
            SP.R(MyN) = tR * SP.Sa(MyN) / tSa
        End If

        ' A header is written when the soil differs from the last one reported, and also at the
        ' last node Nd, so the deepest spring is always reported.
        If iL <> SP.SoilIndex(MyN) Or i = MyW.Nd Then
            tempECHO = tempECHO & vbCrLf
            tempECHO = tempECHO & MySpaceS & "Soil type for " & MySideS & " springs: " & Soils(SP.SoilIndex(MyN)).Name & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & System.Math.Round(FrictionUS * 180 / Math.PI, 2) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & System.Math.Round(DFric * 180 / Math.PI, 2) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & System.Math.Round(kRank, 3) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & System.Math.Round(kCoul, 3) & vbCrLf
            tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & System.Math.Round(addc, 3) & vbCrLf
            ' Records the reported soil so that following springs of the same soil skip the
            ' header.
            iL = SP.SoilIndex(MyN)
            If OptReportXML = True Then
                MyXML.Add_SimpleText("Adjust driving active earth pressures for wall friction at El. " + CStr((System.Math.Round(MyW.EL(i), 3))) + MyI.UnitL + ", soil type: " + Soils(SP.SoilIndex(MyN)).Name)

                MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "", CStr((System.Math.Round(FrictionUS * 180 / Math.PI, 2))), "deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "wall", CStr((System.Math.Round(DFric * 180 / Math.PI, 2))), "deg (wall friction)")
                MyXML.Add_SimpleEqual("c", "", CStr((System.Math.Round(SP.c(MyN), 3))), MyI.UnitS + " (cohesion or undrained shear strength)")

                MyXML.Add_SimpleEqual("K", "a.Rankine", CStr((System.Math.Round(kRank, 3))), " ")
                ' Coulomb_Ka is called here only so that its derivation is written into the XML
                ' report; its return value is not used.
                MODsoils.Coulomb_Ka(FrictionUS, tBeta, 0, DFric, True, True, MyXML)

                ' Five fragments are put together into one displayed equation for the cohesion
                ' adjustment, with the computed addc as its value.
                ReDim MyO(4)
                MyO(0) = MyXML.Return_OneParameter("2 c (", "", "")
                MyO(1) = CStr(MyXML.Return_TwoParameterFractionExtended("K", "a.h.Coulomb.0", "", "K", "a.Rankine", "0.5"))
                MyO(2) = MyXML.Return_OneParameter("-", "", "")
                MyO(3) = MyXML.Return_OneParameter("-K", "a.Rankine", "0.5")
                MyO(4) = MyXML.Return_OneParameter(")", "", "")
                MyXML.Add_GenericEquations("c", "corrected", MyO, CStr((System.Math.Round(addc, 3))), MyI.UnitS + " (adjustment for cohesion)")

                ' Reports the adjusted Sa just stored in the spring, i.e. after the floor at zero.
                MyXML.Add_OneParameterMergeTwoParameterFraction(Mod_Math.GREEK_Sigma, "h.a", "c", "corrected", "+", Mod_Math.GREEK_Sigma + "h.a K", "a.Coulomb", "K", "a.Rankine", CStr(Math.Round(SP.Sa(MyN), 3)), MyI.UnitS)


            End If
        End If


    End Sub

End Module
