' Computes the driving apparent earth pressures on one side of a braced excavation wall for one
' stage, writes each step to an optional scratch log and to an XML report, and overwrites the
' wall's spring pressure arrays in place. The routine gathers excavation and support geometry, the
' vertical stresses at subgrade and a slope factor m. It then turns a basal safety factor into a
' stability number. Active pressures are recalculated and adjusted by the spring and
' minimum-pressure helpers before one branch picks a peak pressure or an equivalent K: a user
' H-based factor, a one-layer sand, c-phi or clay case, or a stratified case. The no-support path
' and both stratified paths return early, and all other paths end in FHWA_DistributePressures, so
' later branches read Sa values that the earlier recalculation steps have already written.
Imports VALRANO.MOD_Support_Standard
Imports VALRANO.MOD_Basic

Imports VALRANO.Mod_Math
Imports VALRANO.MOD_Math_FHWA

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN picks the result column read from every MyW array, and Side with the node range
    ''' iTop..iExc picks which half of those arrays is read and overwritten. MyXML is used without a
    ''' Nothing check, so it must be set. MyScratch may be Nothing, and then only the XML report is
    ''' written.
    ''' </summary>
    Sub AASHTO_TEMP_WORKS_PRESSURES(ByRef MyN As Integer, ByRef DS As VALRANO.MOD_DesignSectionClass.DesignSection,
                             ByRef MyI As MODprojectInfo.ProjectInformation,
                             ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData,
                             ByRef SP As List(Of MOD_Supports.Support), MyB As MOD_BoringClass.Boring,
                             ByRef SL() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                             ByRef Windex As Integer, ByVal SkipKaCalcs As Boolean,
                             ByRef UseCustomLineMode As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                             ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double,
                             ByRef MyDRside As Integer, ByRef MyWinst As MOD_WallTemplate.WallInstance,
                             ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        ' tmpStr is a reused buffer: each block either rebuilds it or appends to it and then
        ' writes it to the scratch log, so text carries over into the next write whenever a step
        ' appends instead of resetting.
        Dim tmpStr As String = ""
        Dim AuxStr As String = ""
        ' nSP starts at -1, so if the support lookup leaves it unchanged, the run takes the
        ' no-support path and returns after the active recalculation.
        Dim nSP, iTop, iExc As Integer, Side As Integer
        Dim SpacingH As String
        nSP = -1
        iTop = 0
        iExc = 0
        Side = 0
        ' Two tabs start every scratch line, and the same string is passed to the helpers so their
        ' text lines up with this routine's text.
        SpacingH = vbTab & vbTab
        ' Math.Sin works in radians, so AlphaSur is an angle in radians. Example: AlphaSur = 0.2
        ' gives sin ≈ 0.199 and mSur ≈ 1.199. A flat surface with AlphaSur = 0 gives mSur = 1, and
        ' every later scaling guarded by mSur <> 1 is then skipped.
        Dim mSur As Double = 1 + Math.Sin(AlphaSur)

        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(" ")
        End If
        MyXML.Add_SimpleText(" ")

        Dim ELexc, ELtop As Double, svtBOT, sveBOT, H As Double
        ' Every later step reads ELexc, ELtop, H, Side, iTop and iExc only after this call, so
        ' they are taken as its outputs. iTop and iExc bound the nodes from the surface down to
        ' the excavation subgrade.
        Call SetExcavationLevelsAndIndexes(ST, MyW, ELexc, ELtop, H, Side, iTop, iExc)

        ' A Side of zero from the geometry call falls back to the caller's side. From here on,
        ' Side <= 0 selects the left arrays (SvL, SpLI, SpLJ) and Side > 0 selects the right ones,
        ' in every branch.
        If Side = 0 Then
            Side = MyDRside
        End If

        ' Both stresses are read at node iExc for column MyN. The effective stress sveBOT feeds
        ' the total-force equations, and the total stress svtBOT feeds the stability number and
        ' the Ka formulas.
        If Side <= 0 Then
            sveBOT = MyW.SvL(iExc, MyN)
        Else
            sveBOT = MyW.SvR(iExc, MyN)
        End If

        Select Case Side
            Case Is <= 0
                svtBOT = MyW.SvTL(iExc, MyN)
            Case Is > 0
                svtBOT = MyW.SvTR(iExc, MyN)
        End Select

        Dim SvLI, SvTLI As Double
        ' With a single slope angle, m stays 1 + sin(alpha). Otherwise the integrated thrusts
        ' below replace it, and SvLI and SvTLI are kept for the report equation written later.
        If Not UseSingleAlpha Then
            ' Both thrusts are integrated over nodes 0 to iExc on the chosen side, so the ratio
            ' covers the full height from the top of the wall to subgrade.
            SvLI = Integrate_ActivePressures(MyW, MyN, 0, iExc, Side)
            SvTLI = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, iExc, Side)
            Dim SvClay As Double = Integrate_mClayPressures(MyW, MyN, 0, iExc, Side, ST.mClay)
            SvLI += SvClay
            SvTLI += SvClay
            If SvTLI > 0 Then
                ' When the ground is not one slope, m is the ratio of the wedge thrust to the
                ' Rankine thrust from node 0 to iExc, with clay pressures added to both. Example:
                ' 120 / 100 gives m = 1.2. If the Rankine thrust is not positive, m keeps the 1 +
                ' sin(alpha) value.
                mSur = SvLI / SvTLI
            End If
        End If


        Dim DzBase, NsIndex, SuBase As Double
        tmpStr = SpacingH + "AASHTO GUIDE DESIGN SPECIFICATIONS FOR TEMPORARY WORKS 2nd Edition, selected for driving earth pressures" + vbCrLf
        tmpStr += SpacingH + "Excavation height H= " + CStr(H) + ", Surface ELtop: = " + CStr(ELtop) +
            ", Excavation ELexc: " + CStr(Math.Round(ELexc, 3)) + vbCrLf
        tmpStr += SpacingH + "Total vertical stress at excavation svtBOT = " + CStr(Math.Round(svtBOT, 3)) + MyI.UnitS + vbCrLf
        tmpStr += SpacingH + "Effective vertical stress at excavation sveBOT = " + CStr(Math.Round(sveBOT, 3)) + MyI.UnitS

        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(tmpStr)
        End If

        ' The XML report and the scratch log carry the same facts. XML values are rounded to three
        ' decimals, while some scratch values, such as H and ELtop, are written unrounded.
        MyXML.Add_SimpleText("AASHTO GUIDE DESIGN SPEC. FOR TEMPORARY WORKS 2nd Edition, selected for driving earth pressures, stage: " + ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " + CStr(Math.Round(H, 3)) + ", Surface ELtop: = " + CStr(Math.Round(ELtop, 3)) +
                             ", Excavation ELexc: " + CStr(Math.Round(ELexc, 3)))
        MyXML.Add_SimpleEqual("Total vertical stress " + GREEK_Sigma, "vt.Bot", CStr(Math.Round(svtBOT, 3)), MyI.UnitS + " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " + GREEK_Sigma, "ve.Bot", CStr(Math.Round(sveBOT, 3)), MyI.UnitS + " at excavation level.")

        Dim ELsupTop, ELsupBot, H1, Hn As Double
        ' ELsupTop, ELsupBot and nSP are read after this call as the highest and lowest support
        ' elevations for wall Windex between ELtop and ELexc, together with the support count
        ' code.
        Call GetTopBottomSupportElevations(SP, MyN, Windex, ELsupTop, ELsupBot, ELexc, ELtop, nSP)

        Dim UseAsshoTrapesoidal As Boolean = True
        Dim HPtr, Hptrb As Double
        ' Example: ELtop = 100, ELsupTop = 97, ELsupBot = 88, ELexc = 85 and H = 15 give H1 = 3,
        ' Hn = 3 and both percentages equal to 20. These are Double divisions, so an H of zero
        ' gives Infinity or NaN percentages.
        Try
            H1 = ELtop - ELsupTop
            Hn = ELsupBot - ELexc
            HPtr = H1 / H * 100
            Hptrb = Hn / H * 100
        Catch ex As Exception
        End Try

        'Write equations for top and bot trap distribution Percentages
        If nSP > 0 Then
            ' nSP comes from GetTopBottomSupportElevations: above zero means several supports,
            ' zero means one support and below zero means none. UseAsshoTrapesoidal stays True
            ' only for one support, and it is passed to FHWA_TotalMaxPressure.
            UseAsshoTrapesoidal = False
            ' tmpStr is reset here, dropping the header already written to the log. The H1, Hn and
            ' percentage lines are appended to it further down before it is written.
            tmpStr = SpacingH + "AASHTO Trapezoidal earth pressure distribution for multiple supports is applied." + vbCrLf
            tmpStr += SpacingH + "Top support elevation ELsp1: " + CStr(ELsupTop) + ", bottom support elevation ELspn= " + CStr(ELsupBot) + vbCrLf

            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution for multiple supports is applied.")
            MyXML.Add_SimpleEqual("Top support elevation EL", "sp1", CStr(Math.Round(ELsupTop, 3)), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("Bottom support elevation EL", "spn", CStr(Math.Round(ELsupBot, 3)), P3.GeneralInfo.UnitL)
        ElseIf nSP = 0 Then
            ' With one support, only ELsupTop is reported. ELsupBot still feeds Hn, and in the
            ' stratified branch Hptrb is later replaced by a value built from H1 alone.
            tmpStr = SpacingH + "AASHTO Trapezoidal earth pressure distribution for one support is applied." + vbCrLf
            tmpStr += SpacingH + "Support elevation ELsp1: " + CStr(ELsupTop) + vbCrLf
            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution for one supports is applied.")
            MyXML.Add_SimpleEqual("Support elevation EL", "sp1", CStr(Math.Round(ELsupTop, 3)), P3.GeneralInfo.UnitL)
        Else
            ' With no support above subgrade, no apparent-pressure diagram is built. Active
            ' pressures are recomputed unless SkipKaCalcs is set, and the routine returns before
            ' the stability number, the spring Ka change and the minimum-pressure steps.
            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution is assumed by user.")
            MyXML.Add_SimpleText("AASHTO approach though is not applicable because no support is active above excavation level.")
            MyXML.Add_SimpleText("Active or other method pressures to be used.")
            UseAsshoTrapesoidal = False
            If SkipKaCalcs = False Then
                Call Drive_Ka(MyN, MyW, Side)
                If ST.UseWallFRA Then
                    tmpStr += ", with active wall friction"
                    MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                    Call Drive_ReCALC_WallFriction(MyN, Side, MyW, ST, AuxStr, SpacingH, False, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                End If
            End If
            Exit Sub
        End If

        ' Reached only with at least one support, so H1 and Hn measure the heights above the top
        ' support and below the bottom support.
        tmpStr += SpacingH + "H1= ELtop - ELsp1= " + CStr(H1) + ", Hn= ELspn - ELexc = " + CStr(Hn) + vbCrLf
        tmpStr += SpacingH + "HPtr(%)= H1/H = " + CStr(Math.Round(HPtr, 3)) + ", HptrB (%)= Hn/H = " + CStr(Math.Round(Hptrb, 3)) + vbCrLf

        MyXML.Add_TwoParameterSubtract("Top height H", "1", "EL",
                                       "top.Surface", "EL", "sp1",
                                       CStr(Math.Round(H1, 3)), MyI.UnitL)
        MyXML.Add_TwoParameterSubtract("Bottom height H", "n", "EL",
                                       "bot.support", "EL", "excavation",
                                       CStr(Math.Round(Hn, 3)), MyI.UnitL)

        MyXML.Add_TwoParameterFraction("Top height percentage HP",
                                       "trT",
                                       "H", "1", "H", "",
                                       CStr(Math.Round(HPtr, 3)), "% for trapezoidal pressure distribution.")

        MyXML.Add_TwoParameterFraction("Bottom height percentage HP",
                                       "trB",
                                       "H", "n", "H", "",
                                       CStr(Math.Round(Hptrb, 3)), "% for trapezoidal pressure distribution.")

        ' m is reported in the form that matches how it was derived: 1 + sin(alpha) for a single
        ' slope, or the thrust ratio otherwise. A value of exactly 1 writes nothing.
        If mSur <> 1 And UseSingleAlpha Then
            MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", _
                                      "slope", "1", "", "sin(" + GREEK_ALPHA + ")", "",
                                      CStr(Math.Round(mSur, 3)), " (approximate factor)")
        ElseIf UseSingleAlpha = False And mSur <> 1 Then
            MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m",
                                         "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "",
                                         CStr(Math.Round(mSur, 3)), " (approximation)", Math.Round(SvLI, 3), 1, 1, Math.Round(SvTLI, 3))
            MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
        End If

        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(tmpStr)
        End If

        ' OneLayer stays True only if the friction and cohesion of every node from iTop to iExc -
        ' 1 equal those at iTop. The values are compared exactly as Doubles, so any difference,
        ' however small, sends the run to the stratified branch.
        Dim OneLayer As Boolean = True
        Dim Fr, C, Tc, TFr As Double
        ' Tc keeps the friction value of the first layer and TFr its cohesion. The branches below
        ' test Tc as friction. The loop stops at iExc - 1, so the node at excavation level is not
        ' compared.
        If Side <= 0 Then
            ' The J end of the node springs supplies both the reference values at iTop and the
            ' values compared in the loop.
            Fr = MyW.SpLJ(iTop).Fr(MyN)
            C = MyW.SpLJ(iTop).C(MyN)
            Tc = Fr
            TFr = C
            For Ia = iTop To iExc - 1
                If MyW.SpLJ(Ia).Fr(MyN) <> Fr Then
                    OneLayer = False
                    Exit For
                End If
                If MyW.SpLJ(Ia).C(MyN) <> C Then
                    OneLayer = False
                    Exit For
                End If
            Next
        Else
            Fr = MyW.SpRJ(iTop).Fr(MyN)
            C = MyW.SpRJ(iTop).C(MyN)
            Tc = Fr
            TFr = C
            For Ia = iTop To iExc - 1
                If MyW.SpRJ(Ia).Fr(MyN) <> Fr Then
                    OneLayer = False
                    Exit For
                End If
                If MyW.SpRJ(Ia).C(MyN) <> C Then
                    OneLayer = False
                    Exit For
                End If
            Next
        End If

        ' Only the report wording changes here. The choice of formula is made later by testing
        ' OneLayer.
        If OneLayer Then
            tmpStr = SpacingH + "AASHTO solution will be applied for one layer above excavation"
            MyXML.Add_SimpleText("AASHTO solution with one layer above excavation is applied:")
        Else
            tmpStr = SpacingH + "AASHTO solution will be applied with recommendations for stratified soil layers (multiple layers)"
            MyXML.Add_SimpleText("AASHTO solution for stratified soil layers (more than one soil layer) is applied:")
        End If

        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(tmpStr)
        End If

        ' NsIndex is reset before the Try. After the block it holds either the computed value or 5
        ' from the Catch, and the later bands 4 < Ns <= 6 and Ns > 6 are tested against it.
        NsIndex = -1
        Try
            Dim FSBase As Double
            FSBase = MOD_BasalFS.Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, DzBase,
                                                  UseCustomLineMode, tmpStr, SpacingH, True, MyXML, MyWinst, P3)
            MyXML.Add_SimpleEqual("FS", "basal", Math.Round(FSBase, 3), " basal stability safety factor")

            tmpStr = SpacingH + "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " +
                CStr(Math.Round(DzBase, 3)) + MyI.UnitL + vbCrLf
            MyXML.Add_SimpleEqual("d", "base",
                                  Math.Round(DzBase, 3), MyI.UnitL + " depth to base rock or other firm layer to bottom of model.")

            ' An average undrained strength is backed out of the basal factor with the 5.7 bearing
            ' factor, so NsIndex = svtBOT / SuBase reduces to 5.7 / FSBase. Example: FSBase = 1.5
            ' and svtBOT = 300 give SuBase ≈ 78.95 and NsIndex = 3.8, and FSBase = 0.95 gives 6. A
            ' zero FSBase makes SuBase 0 and NsIndex Infinity, not an exception.
            SuBase = FSBase * svtBOT / 5.7
            NsIndex = svtBOT / SuBase
            tmpStr += SpacingH + "FS basal = " + CStr(Math.Round(FSBase, 3)) + ", SuBase(average)= FS Basal x svtBot/ 5.7 = " + CStr(Math.Round(SuBase, 3)) + MyI.UnitS + vbCrLf
            tmpStr += SpacingH + "NsIndex = svtBOT / SuBase = " + CStr(Math.Round(NsIndex))
            MyXML.Add_FractionTwoByOne("Average base undrained shear strength S",
                                       "u.Base", "FS", "basal", "",
                                       GREEK_Sigma, "vt.Bot", "", "5.7", "", "",
                                       Math.Round(SuBase, 3), MyI.UnitS)
            MyXML.Add_TwoParameterFraction("Stability number (index) N",
                                       "sIndex",
                                       GREEK_Sigma, "vt.Bot",
                                       "S", "u.Base",
                                       Math.Round(NsIndex, 3), " per FHWA.")
        Catch ex As Exception
            ' Any exception from the basal calculation lands here. NsIndex = 5 places the run in
            ' the 4-to-6 band, which for cohesive one-layer soil applies the 1 - 4 Su / svt
            ' formula.
            tmpStr = SpacingH + "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
            NsIndex = 5
            MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex",
                                  "5", " error in FSbasal or FSbasal not applicable.")
        End Try

        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(tmpStr)
        End If

        Dim mclay As Double = 1
        ' With SkipKaCalcs set, the Sa values already stored in MyW are used without
        ' recalculation.
        If SkipKaCalcs = False Then
            tmpStr = SpacingH + "AASHTO: Recalculate active earth pressures"
            MyXML.Add_SimpleText("Recalculate active earth pressures.")
            ' Active pressures are recalculated, then spring Ka changes and minimum pressures are
            ' applied. This all happens before the branches below read Sa at iExc, so they see the
            ' values after these steps.
            Call Drive_Ka(MyN, MyW, Side)
            If ST.UseWallFRA Then
                tmpStr += ", with active wall friction"
                MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                Call Drive_ReCALC_WallFriction(MyN, Side, MyW, ST, AuxStr, SpacingH, False, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            End If
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(tmpStr)
            End If
        End If

        ' The spring Ka change runs whether or not SkipKaCalcs is set, and the two
        ' minimum-pressure calls follow it. The Sa and R values read below therefore include all
        ' three adjustments.
        Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST,
                                         DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, True, MyWinst, 1)

        ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, Side, ST, DS, Windex, -1)
        ST.MinPressureOpts.SetSpringMinR(MyW, MyN, Side, ST, DS, Windex)

        ' SaMax, HTotal and FAPressureMult start at 0. In the one-layer branch, if Tc and C are
        ' both 0, none of the three cases sets SaMax, and the NsIndex bands also require C > 0, so
        ' a peak of 0 reaches FHWA_DistributePressures.
        Dim SaMax, HTotal, FAPressureMult As Double
        ' With this flag set, every derivation below is skipped: qMax is the user factor times the
        ' excavation height, as in FHWA_PRESSURES, and goes straight to FHWA_DistributePressures.
        If ST.Drive_KaTrap_UseHdefinition Then
            SaMax = H * ST.Drive_TwoStep_RM1
        Else
            If OneLayer Then
                If C = 0 And Tc > 0 Then
                    If Side <= 0 Then
                        SaMax = MyW.SpLI(iExc).Sa(MyN)
                    Else
                        SaMax = MyW.SpRI(iExc).Sa(MyN)
                    End If
                    ' HTotal here is the area of the triangle under that peak and is only
                    ' reported. It does not change SaMax.
                    HTotal = SaMax * H / 2
                    tmpStr += SpacingH + "    Total horizontal load= qMax1 x H / 2= " + CStr(Math.Round(HTotal, 3))
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                    tmpStr = SpacingH + "Active pressure at excavation (one layer with only friction) sh.active1= " + CStr(Math.Round(SaMax / ST.Drive_Ka_Mult, 3)) + MyI.UnitS + vbCrLf
                    tmpStr += SpacingH + "    qMax1 = sh.active1 = " + CStr(Math.Round(SaMax, 3)) + ", qMax = " + CStr(Math.Round(SaMax, 3)) + MyI.UnitS + vbCrLf
                    MyXML.Add_SimpleEqual("Active pressure at excavation " + GREEK_Sigma,
                                          "h.active", CStr(Math.Round(SaMax, 3)), MyI.UnitS +
                                          " (El. " + CStr(Math.Round(MyW.EL(iExc), 3)) + MyI.UnitL + ")")
                    MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active",
                                    CStr(Math.Round(HTotal, MyI.RoundF + 1)), MyI.UnitF)

                    If nSP = 0 Then
                        MyXML.Add_SimpleEqual("Max apparent pressure set to active q",
                                          "max", CStr(Math.Round(SaMax, 3)), MyI.UnitS + " for one support.")
                    ElseIf nSP >= 1 Then
                        ' With several supports, the peak is scaled by H over 1.5 H - 0.5 H1 - 0.5
                        ' Hn. Example: H = 10, H1 = 2 and Hn = 2 give 15 - 1 - 1 = 13, so Sa = 40
                        ' becomes 40 x 10 / 13 ≈ 30.77. With one support, the active value is kept
                        ' as the peak.
                        SaMax = SaMax * H / (1.5 * H - 0.5 * H1 - 0.5 * Hn)
                        MyXML.Add_FractionSimple("q", "max",
                                          "H " + GREEK_Sigma, "h.active", "", "", "",
                                          "1.5 H - 0.5 H1 - 0.5 Hn", "", "", "",
                                          CStr(Math.Round(SaMax, 3)), MyI.UnitS + " for mult. supports)")
                    End If

                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                ElseIf Tc > 0 And C > 0 Then
                    'FHWA multiplication factor for soils with cohesion and friction 
                    Dim mFactor As Double = 4 / 3
                    ' The 4/3 multiplier is applied to the stored Sa at node iExc. The scratch and
                    ' XML lines divide by mFactor to show the unfactored value.
                    If Side <= 0 Then
                        SaMax = mFactor * MyW.SpLI(iExc).Sa(MyN)
                    Else
                        SaMax = mFactor * MyW.SpRI(iExc).Sa(MyN)
                    End If

                    tmpStr = SpacingH + "Active pressure at excavation (one layer with friction and c') sh.active1= " + CStr(Math.Round(SaMax / mFactor, 3)) + MyI.UnitS + vbCrLf
                    tmpStr += SpacingH + "    qMax1 = sh.active1 x Pressure multiplier= " + CStr(Math.Round(SaMax / mFactor, 3)) + " x " + CStr(mFactor) +
                        ", qMax = " + CStr(Math.Round(SaMax, 3)) + MyI.UnitS + vbCrLf

                    HTotal = SaMax * H / 2
                    tmpStr += SpacingH + "    Total horizontal load= qMax1 x H / 2= " + CStr(Math.Round(HTotal, 3))

                    MyXML.Add_SimpleEqual("Active pressure at excavation " + GREEK_Sigma,
                                          "h.active", CStr(Math.Round(SaMax / mFactor, 3)), MyI.UnitS +
                                          " (El. " + CStr(Math.Round(MyW.EL(iExc), 3)) + MyI.UnitL + ")")
                    ' HTotal is recomputed by integrating the active pressures from node 0 to
                    ' iExc. This replaces the triangular SaMax x H / 2 written to the scratch
                    ' text. It is then multiplied by 4/3 and turned into a peak by
                    ' FHWA_TotalMaxPressure.
                    HTotal = Integrate_ActivePressures(MyW, MyN, 0, iExc, Side)
                    MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active",
                                    CStr(Math.Round(HTotal, MyI.RoundF + 1)), MyI.UnitF)
                    MyXML.Add_SimpleEqual("Multiplication factor on active forces m",
                                          "Ka.factor", CStr(Math.Round(mFactor, 3)),
                                          " deduced from total thrust equations.")
                    MyXML.Add_TwoParameterMultiply(
                                          "Total driving soil force F", "h.total",
                                          "m", "Ka.factor", "F",
                                          "h.active",
                                    CStr(Math.Round(HTotal * mFactor, MyI.RoundF + 1)), MyI.UnitF)
                    HTotal = HTotal * mFactor

                    ' The factored total force becomes a peak through FHWA_TotalMaxPressure, using
                    ' the trapezoid flag and H, H1 and Hn. Whatever tmpStr holds after the call is
                    ' prefixed and written to the log.
                    SaMax = FHWA_TotalMaxPressure(HTotal, UseAsshoTrapesoidal, H, H1, Hn, tmpStr, MyXML, MyI)
                    tmpStr = SpacingH + tmpStr
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                ElseIf Tc = 0 And C > 0 Then
                    ' Pure cohesion case: the peak is mClay times the effective vertical stress at
                    ' iExc on the chosen side, then scaled by m. Example: mClay = 0.4 and sv' =
                    ' 100 give 40, and m = 1.2 makes it 48.
                    tmpStr = SpacingH + "Active pressure at excavation (cohesive only, likely clay layer) " + vbCrLf
                    MyXML.Add_SimpleText("Calculate pressure at excavation for solution with single cohesive layer (likely clay):")

                    If Side <= 0 Then
                        SaMax = ST.mClay * MyW.SvL(iExc, MyN)
                        tmpStr += SpacingH + "    qMax1 = mClay x sveBOT (left side)= " + CStr(ST.mClay) + " x " + CStr(Math.Round(MyW.SvL(iExc, MyN), 3)) +
                            ", qMax = " + CStr(Math.Round(SaMax, 3)) + MyI.UnitS + vbCrLf
                        MyXML.Add_TwoParameterMultiply(
                                          "Max. soil apparent pressure q",
                                          "max",
                                          "m", "clay", GREEK_Sigma, "v.eff",
                                          CStr(Math.Round(SaMax, 3)), MyI.UnitS)
                    Else
                        SaMax = ST.mClay * MyW.SvR(iExc, MyN)
                        tmpStr += SpacingH + "    qMax1 = mClay x sveBOT (right side)= " + CStr(ST.mClay) + " x " + CStr(Math.Round(MyW.SvR(iExc, MyN), 3)) +
                            ", qMax = " + CStr(Math.Round(SaMax, 3)) + MyI.UnitS + vbCrLf
                        MyXML.Add_TwoParameterMultiply(
                                          "Max. soil apparent pressure q",
                                          "max",
                                          "m", "clay", GREEK_Sigma, "v.eff",
                                          CStr(Math.Round(SaMax, 3)), MyI.UnitS)
                    End If
                    If mSur <> 1 Then
                        SaMax = SaMax * mSur
                        MyXML.Add_TwoParameterMultiply(
                                          "Max. soil apparent pressure q",
                                          "max.sloped",
                                          "m", "slope", "q", "max.horizontal",
                                          CStr(Math.Round(SaMax, 3)), MyI.UnitS + " (approximation).")
                    End If
                    tmpStr += SpacingH + "Note: qMax may be later modified if NsIndex>4 and NsIndex <=6"
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                End If

                'determine earth pressure multiplier m
                If NsIndex > 4 And NsIndex <= 6 And C > 0 Then
                    ' Cohesive soil with 4 < NsIndex <= 6 overrides the SaMax set above. Ka = 1 -
                    ' 4 Su / svtBOT uses C from the layer at iTop. Example: C = 20 and svtBOT =
                    ' 200 give 0.6, and C = 50 gives 0, which is raised to 0.22. The floor is
                    ' applied before the slope factor, so a sloped result can be 0.22 x m.
                    MyXML.Add_SimpleText("Stability index is between 4 and 6, modifications to FHWA apparent pressures are applied:")
                    mclay = 1
                    FAPressureMult = 1 - 4 * C / svtBOT
                    MyXML.Add_OneParameterMergeTwoParameterFraction(
                                          "Equivalent K", "a", "1", "",
                                          "-", "4 S", "u", GREEK_Sigma, "v.total",
                                          Math.Round(FAPressureMult, 3), "")
                    If FAPressureMult < 0.22 Then
                        FAPressureMult = 0.22
                        MyXML.Add_SimpleEqual("K", "a.min",
                                              "0.22", " as set by FHWA GEC7 for Ns between 4 and 6.")
                    End If
                    ' H1 = 0.25 H and Hn = 0 replace the support-based heights.
                    ' FHWA_TotalMaxPressure and the final FHWA_DistributePressures call both
                    ' receive these new values.
                    H1 = 0.25 * H
                    Hn = 0

                    MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")

                    MyXML.Add_SimpleEqual("H",
                                          "1",
                                          "0.25 H = " + CStr(Math.Round(H1, 3)), MyI.UnitL)
                    MyXML.Add_SimpleEqual("H",
                                          "n",
                                          "0H " + CStr(Math.Round(Hn, 3)), MyI.UnitL)

                    If mSur <> 1 Then
                        FAPressureMult = FAPressureMult * mSur
                        MyXML.Add_TwoParameterMultiply(
                                          "Equivalent K",
                                          "a",
                                          "m", "slope", "K", "a.horizontal",
                                          CStr(Math.Round(FAPressureMult, 3)), " (approximation).")
                    End If
                    MyXML.Add_SimpleEqual("Stability index number N",
                                          "sIndex",
                                          CStr(Math.Round(NsIndex, 3)),
                                          " typically indicates that basal stability is not an issue.")
                    tmpStr = SpacingH + "AASHTO: NsIndex = " + CStr(Math.Round(NsIndex, 3)) + " between 4 and 6, typically indicates that basal stability is not an issue" + vbCrLf
                    tmpStr += SpacingH + "kA1 = 1 - 4 x Su / svtBOT = 1 - 4 x " + CStr(Math.Round(C, 3)) + "/" + CStr(Math.Round(svtBOT, 3)) + " = " + CStr(Math.Round(FAPressureMult, 3)) + vbCrLf
                    Try
                        ' The force uses the effective stress sveBOT, while Ka used the total
                        ' stress svtBOT. Example: Ka = 0.6, sveBOT = 120 and H = 10 give 0.875 x
                        ' 0.6 x 120 x 10 = 630.
                        HTotal = 0.875 * FAPressureMult * sveBOT * H
                        tmpStr += SpacingH + "    Total horizontal load= 0.875 x kA1 x sveBOT x  H= " + CStr(Math.Round(HTotal, 3)) + vbCrLf
                        MyXML.Add_TwoParameterMultiply(
                                          "Total horizontal soil load F",
                                          "h.total",
                                          "0.875 H K", "a", GREEK_Sigma, "v.total",
                            CStr(Math.Round(HTotal, MyI.RoundF + 1)), MyI.UnitF)

                        SaMax = FHWA_TotalMaxPressure(HTotal, UseAsshoTrapesoidal, H, H1, Hn, tmpStr, MyXML, MyI)


                        tmpStr = SpacingH + tmpStr
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(tmpStr)
                        End If
                    Catch ex As Exception
                        'Not applicable
                    End Try
                End If


                ' Cohesive soil with NsIndex > 6 uses the Henkel form instead. This band and the
                ' 4-to-6 band cannot both run, because their NsIndex ranges do not overlap.
                If NsIndex > 6 And C > 0 Then
                    tmpStr = SpacingH + "AASHTO: NsIndex = " + CStr(Math.Round(NsIndex, 3)) + " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." + vbCrLf
                    MyXML.Add_SimpleEqual("Stability index number N",
                                          "sIndex",
                                          CStr(Math.Round(NsIndex, 3)),
                                          " greater than 6 indicates that basal stability may be an issue.")

                    Try
                        ' As in the 4-to-6 band, H1 and Hn are set before the formula, so the
                        ' later distribution uses the soft-clay shape.
                        H1 = 0.25 * H
                        Hn = 0


                        MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")

                        MyXML.Add_SimpleEqual("H",
                                          "1",
                                          "0.25 H = " + CStr(Math.Round(H1, 3)), MyI.UnitL)
                        MyXML.Add_SimpleEqual("H",
                                          "n",
                                          "0H " + CStr(Math.Round(Hn, 3)), MyI.UnitL)
                        tmpStr += SpacingH + "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " + vbCrLf

                        ' Example: C = 20, svtBOT = 200, DzBase = 5, H = 10 and SuBase = 25 give 1
                        ' - 0.4 + 2.828 x 0.5 x (1 - 0.6425) ≈ 1.106. No 0.22 floor is applied in
                        ' this band, so Ka may exceed 1.
                        FAPressureMult = 1 - 4 * C / svtBOT + 2 * Math.Sqrt(2) * (DzBase / H) * (1 - 5.14 * SuBase / svtBOT)
                        'Fix from Terzaghi Peck, Kp= (B/L) Kpline + (L/B) Kp square
                        'Keq= (B/L) Keq + (L/B) Keq
                        'Kp represent K at the length of the excavation
                        'Kq represent K at the width of the excavation
                        'But L=B,  (B/L)=1, (L/B)=1
                        Dim EqEld(2) As String
                        EqEld(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1",
                                                                                "", "-", "4 c",
                                                                                "", GREEK_Sigma, "vt.Bot", "")
                        EqEld(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D",
                                                     "base", "H", "")
                        EqEld(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1",
                                                              "", "-", "5.14 S", "u.Base",
                                                              GREEK_Sigma, "vt.Bot", ")")
                        MyXML.Add_GenericEquations("Equivalent K",
                                                   "a.horizontal", EqEld,
                                                   Math.Round(FAPressureMult, 3), " (Henkel basal mechanism.")
                        If mSur <> 1 Then
                            FAPressureMult = FAPressureMult * mSur
                            MyXML.Add_TwoParameterMultiply(
                                          "Equivalent K",
                                          "a",
                                          "m", "slope", "K", "a.horizontal",
                                          CStr(Math.Round(FAPressureMult, 3)), " (approximation).")
                        End If
                        tmpStr += SpacingH + "Ka1 = 1 - 4 x " + CStr(Math.Round(C, 3)) + " / " + CStr(Math.Round(svtBOT, 3)) + " + 2 x 2^0.5 x (" + CStr(Math.Round(DzBase, 3)) + "/" + CStr(Math.Round(H, 3)) + ") x "
                        tmpStr += "(1 - 5.14 x " + CStr(Math.Round(SuBase, 3)) + "/" + CStr(Math.Round(svtBOT, 3)) + ")"
                        tmpStr += " = " + CStr(Math.Round(FAPressureMult, 3)) + vbCrLf
                    Catch ex As Exception
                        ' If the block throws, Ka falls back to 1, and the slope factor is not
                        ' applied to that value.
                        FAPressureMult = 1
                        tmpStr += SpacingH + "Likely error with zero total stress at excavation level, use Ka1= 1"
                    End Try

                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                    Try
                        'From AASHTO, H/2 acts at (H/2 to H/3= H/2.75) from base (see pg 3-61 of R21-068-6 (Jan 2010 report)
                        'AASHTO earth pressure distribution, OK for elliptical distribution
                        ' Truly ellipse (letter j of the symbol script) would have (El. to Pressure Centroid) = 0.46 H,
                        ' however AASHTO has simplified to H/3  or (El. to Pressure Centroid) = 0.333 H
                        'HL = H - (El. to Pressure Centroid) = (1 - 0.333H) = 0.666 H
                        'HL = 0.666H => (0.875 x 0.666) = 1.75/4   to FAss = 1.75/4 => 0.875
                        HTotal = 0.875 * FAPressureMult * sveBOT * H
                        tmpStr += SpacingH + "    Total horizontal load= kA1 x sveBOT x  0.875= " + CStr(Math.Round(HTotal, 3)) + vbCrLf
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(tmpStr)
                        End If

                        ' If this block throws, SaMax keeps the value set by the one-layer case
                        ' above, while H1 and Hn keep 0.25 H and 0.
                        SaMax = FHWA_TotalMaxPressure(HTotal, UseAsshoTrapesoidal, H, H1, Hn, tmpStr, MyXML, MyI)

                        tmpStr = SpacingH + tmpStr
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(tmpStr)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Else
                ' Stratified soils: with one support, the bottom triangle becomes two thirds of
                ' the height below the support. Example: H = 10 and H1 = 4 give 2 x 6 / 30 x 100 =
                ' 40%.
                If nSP = 0 Then
                    Hptrb = 2 * (H - H1) / (3 * H) * 100
                End If

                ' The 4/3 factor is used by the NsIndex <= 6 path through Drive_Ka_Trap. In the
                ' NsIndex > 6 path, the Henkel value overwrites it before it is used.
                FAPressureMult = 4 / 3
                tmpStr = SpacingH + "AASHTO Pressure multiplier for frictional soils kA= " + CStr(FAPressureMult)
                MyXML.Add_SimpleEqual("Multiplication factor on active forces m",
                                          "Ka.factor", CStr(Math.Round(FAPressureMult, 3)),
                                          " as deduced from Manual")


                ' Stratified soils with NsIndex > 6: cohesion and frictional resistance are
                ' blended into one Su for the Henkel formula, and this path distributes the
                ' pressures itself and then returns.
                If NsIndex > 6 Then

                    ' TFr and Fr are reused here as running sums, so the first-layer values stored
                    ' during the one-layer check are discarded.
                    If Side <= 0 Then
                        TFr = 0
                        Fr = 0
                        ' Cohesion and sv' x tan(phi) are averaged over the nodes iTop to iExc
                        ' inclusive, so the divisor is iExc - iTop + 1. Example: two nodes with c
                        ' 10 and 0 and sv' tan(phi) 20 and 40 give 5 + 30 = 35 as Su.Average.
                        For ISOIL = iTop To iExc
                            TFr += MyW.SpLJ(ISOIL).C(MyN)
                            Fr += MyW.SvL(ISOIL, MyN) * Math.Tan(MyW.SpLJ(ISOIL).Fr(MyN))
                        Next
                        TFr = TFr / (iExc - iTop + 1)
                        Fr = Fr / (iExc - iTop + 1)
                    ElseIf Side > 0 Then
                        TFr = 0
                        Fr = 0
                        For ISOIL = iTop To iExc
                            TFr += MyW.SpRJ(ISOIL).C(MyN)
                            Fr += MyW.SvR(ISOIL, MyN) * Math.Tan(MyW.SpRJ(ISOIL).Fr(MyN))
                        Next
                        TFr = TFr / (iExc - iTop + 1)
                        Fr = Fr / (iExc - iTop + 1)
                    End If

                    tmpStr = SpacingH + "AASHTO: NsIndex = " + CStr(Math.Round(NsIndex, 3)) + " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." + vbCrLf
                    tmpStr = tmpStr + SpacingH + " To approximate the solution, the program combines the frictional and cohesive resistances into " +
                        "SuAve= Su.temp + Average(SVeffective x tan(Friction) = " + CStr(Math.Round(TFr, 3)) + " + " + CStr(Math.Round(Fr, 3)) + vbCrLf
                    ' TFr becomes Su.Average, the mean cohesion plus the mean sv' tan(phi), and
                    ' every later use in this path reads the combined value.
                    TFr = TFr + Fr
                    MyXML.Add_SimpleEqual("Stability index number N",
                                          "sIndex",
                                          CStr(Math.Round(NsIndex, 3)),
                                          " greater than 6 indicates that basal stability may be an issue.")
                    MyXML.Add_SimpleText("With stratified soils, " + GREEK_PHI + " cohesive resistances averaged above the excavation as:")
                    MyXML.Add_ThreeParameterMerge("S", "u.Average", "S", "u", "", "+ Average ", "(", _
                                                      GREEK_Sigma, "v.Eff", "", " ", "tan(" + GREEK_PHI + ")", "", "", ")",
                                                      CStr(Math.Round(TFr, 3)), MyI.UnitS)
                    tmpStr += SpacingH + "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " + vbCrLf

                    ' This Henkel form is built from the averaged Su of stratified soil. The
                    ' one-layer form uses C from the layer at iTop.
                    FAPressureMult = 1 - 4 * TFr / svtBOT + 2 * Math.Sqrt(2) * (DzBase / H) * (1 - 5.14 * SuBase / svtBOT)
                    'Fix from Terzaghi Peck, Kp= (B/L) Kpline + (L/B) Kp square
                    'Keq= (B/L) Keq + (L/B) Keq
                    'Kp represent K at the length of the excavation
                    'Kq represent K at the width of the excavation
                    'But L=B,  (B/L)=1, (L/B)=1
                    Dim EqEld(2) As String
                    EqEld(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1",
                                                    "", "-", "4 S",
                                                    "u.Average", GREEK_Sigma, "vt.Bot", "")
                    EqEld(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D",
                                                 "base", "H", "")
                    EqEld(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1",
                                                          "", "-", "5.14 S", "u.Base",
                                                          GREEK_Sigma, "vt.Bot", ")")
                    MyXML.Add_GenericEquations("Equivalent K",
                                               "a.eq", EqEld,
                                               Math.Round(FAPressureMult, 3), " FHWA Eq. 12 (Henkel basal mechanism).")

                    tmpStr += SpacingH + "Ka1 = 1 - 4 x " + CStr(Math.Round(TFr, 3)) + " / " + CStr(Math.Round(svtBOT, 3)) + " + 2 x 2^0.5 x (" + CStr(Math.Round(DzBase, 3)) + "/" + CStr(Math.Round(H, 3)) + ") x "
                    tmpStr += "(1 - 5.14 x " + CStr(Math.Round(SuBase, 3)) + "/" + CStr(Math.Round(svtBOT, 3)) + ")"
                    tmpStr += " = " + CStr(Math.Round(FAPressureMult, 3)) + vbCrLf

                    If mSur <> 1 Then
                        FAPressureMult = FAPressureMult * mSur
                        MyXML.Add_TwoParameterMultiply(
                                          "Equivalent K",
                                          "a.eq",
                                          "m", "slope", "K", "a.eq.horizontal",
                                          CStr(Math.Round(FAPressureMult, 3)), " (approximation).")
                    End If

                    ' This path uses 0.5 instead of 0.875 for the total force and keeps the
                    ' support-based H1 and Hn rather than 0.25 H and 0. Example: Ka = 0.8, sveBOT
                    ' = 120 and H = 10 give 480.
                    HTotal = 0.5 * FAPressureMult * sveBOT * H
                    MyXML.Add_TwoParameterMultiply(
                                          "Total driving soil force F",
                                          "h.total",
                                          "0.5 H K", "a.eq", GREEK_Sigma, "vEff.bot",
                                          CStr(Math.Round(HTotal, MyI.RoundF + 1)), MyI.UnitF)

                    tmpStr += SpacingH + "    Total horizontal load= kA1 x sveBOT x  H / 2= " + CStr(Math.Round(HTotal, 3)) + vbCrLf
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If
                    SaMax = FHWA_TotalMaxPressure(HTotal, UseAsshoTrapesoidal, H, H1, Hn, tmpStr, MyXML, MyI)
                    tmpStr = SpacingH + tmpStr
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(tmpStr)
                    End If

                    'determine earth pressure multiplier m
                    Call FHWA_DistributePressures(nSP, MyW, MyN, SaMax, Side, iTop, iExc, H1,
                                                  H, Hn, ST.Use50PerCentLimitStiffProfiles)
                    ' Returning here skips Drive_Ka_Trap, the Peck clay step and the 50% option
                    ' used by the other stratified path.
                    Exit Sub
                End If


                ' Stratified soils with NsIndex <= 6, including the fallback value 5: the
                ' pressures are built by Drive_Ka_Trap along the wall rather than from a single
                ' peak.
                tmpStr = SpacingH + "FHWA: earth pressures from active x factor, with top triangular portion= " + CStr(Math.Round(HPtr, 3)) + "% of H , bottom triangular portion= " + CStr(Math.Round(Hptrb, 3)) + "% of H, and factor kA=" + CStr(Math.Round(FAPressureMult, 3))
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(tmpStr)
                End If
                MyXML.Add_SimpleEqual("Stability index number N",
                                          "sIndex",
                                          CStr(Math.Round(NsIndex, 3)),
                                          " smaller than 6 indicates that basal stability should not be an issue.")
                ' HPtr / 150 x H equals two thirds of the percentage times H: HPtr = 30 and H = 10
                ' give 2. Math.Round without a digit count reports a whole number. The bottom line
                ' uses Hptrb the same way.
                MyXML.Add_SimpleEqual("Top triangular portion percentage H",
                                          "tr.top",
                                          "0.666 Htop= " + CStr(Math.Round(HPtr / 150 * H)),
                                          MyI.UnitL)
                MyXML.Add_SimpleEqual("Bottom triangular portion percentage H",
                                          "tr.bot",
                                          "0.666 Htop= " + CStr(Math.Round(Hptrb / 150 * H)),
                                          MyI.UnitL)

                ' The percentages are reduced to two thirds before Drive_Ka_Trap, so 30% becomes
                ' 20%. This matches the lengths hr1 and hrn passed to the Peck step below.
                Call Drive_Ka_Trap(MyN, MyW, Side, FAPressureMult, HPtr * 2 / 3, Hptrb * 2 / 3,
                                   ST.UseWallFRA, ST, MyB, SL, tempUserCode, SkipKaCalcs,
                                   AuxStr, SpacingH, MyXML, DS, Windex, MyWinst, True, P3.Soils)

                ' mclay takes the stage value only on this path. hr1 and hrn are the same
                ' two-thirds portions in length units, so H = 10 and HPtr = 30 give hr1 = 2.
                mclay = ST.mClay

                Dim hr1, hrn As Double
                hr1 = H * (HPtr / 100) * 2 / 3
                hrn = H * (Hptrb / 100) * 2 / 3
                Call FHWA_SetUndrainedClaysPeck(MyN, MyW, Side, mclay, ST.Use50PerCentLimitStiffProfiles,
                                                AuxStr, SpacingH, UseSingleAlpha, AlphaSur, MyXML, hr1, hrn, NsIndex,
                                                P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)

                ' The 50% option works only on the lower triangle. Nodes below ElStart whose
                ' pressure is under half the maximum are raised linearly, and node iExc is set to
                ' the maximum. Example: Hptrb 30% of H = 10 gives a 3 high triangle and ElStart
                ' 1.5 above iExc. A maximum of 60 gives DP = 20, so a node 0.75 above iExc gets 30
                ' + 20 x 0.75 = 45.
                If ST.Use50PerCentLimitStiffProfiles Then
                    'Turned on option, default values. Most probably, a linear increase or decrease in Ka pressures should be used.
                    'Option should not allow Pk below 50% of the rectanglular pressure prism.
                    'In vertical direction, a linear change should be applied to Pk below 50%.
                    Dim MaxPressure As Double = 0
                    ' The maximum is taken over both ends of every node from 0 to iExc, after the
                    ' Ka trapezoid and Peck calls above.
                    Dim ILayer As Integer
                    If Side <= 0 Then
                        For ILayer = 0 To iExc
                            MaxPressure = Math.Max(MaxPressure, MyW.SpLI(ILayer).R(MyN))
                            MaxPressure = Math.Max(MaxPressure, MyW.SpLJ(ILayer).R(MyN))
                        Next
                    ElseIf Side > 0 Then
                        For ILayer = 0 To iExc
                            MaxPressure = Math.Max(MaxPressure, MyW.SpRI(ILayer).R(MyN))
                            MaxPressure = Math.Max(MaxPressure, MyW.SpRJ(ILayer).R(MyN))
                        Next
                    End If
                    Try
                        Dim Stressp As Double
                        Stressp = 0.5 * MaxPressure
                        tmpStr = SpacingH + "FHWA: User has selected the option not to allow hor. earth pressure smaller than 50% of the max earth pressure below the lowest support." + vbCrLf
                        tmpStr += SpacingH + "    Pressure increased on lower triangular portion from 50% =  plim= " + CStr(Math.Round(Stressp, 3)) + " to max at excavation."
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(tmpStr)
                        End If
                        Dim DP As Double = MaxPressure / (Hptrb * H / 100)
                        Dim ElStart As Double = MyW.EL(iExc) + 0.5 * Hptrb * H / 100
                        ' Only nodes above iExc are looped. A node changes only if it sits below
                        ' ElStart and its I-end R is under half the maximum, and its J end is then
                        ' given the same value.
                        For ILayer = 0 To iExc - 1
                            If MyW.EL(ILayer) < ElStart Then
                                If Side <= 0 Then
                                    If MyW.SpLI(ILayer).R(MyN) < Stressp Then
                                        MyW.SpLI(ILayer).R(MyN) = Stressp + DP * (ElStart - MyW.EL(ILayer))
                                        MyW.SpLJ(ILayer).R(MyN) = MyW.SpLI(ILayer).R(MyN)
                                    End If
                                ElseIf Side > 0 Then
                                    If MyW.SpRI(ILayer).R(MyN) < Stressp Then
                                        MyW.SpRI(ILayer).R(MyN) = Stressp + DP * (ElStart - MyW.EL(ILayer))
                                        MyW.SpRJ(ILayer).R(MyN) = MyW.SpRI(ILayer).R(MyN)
                                    End If
                                End If
                            End If
                        Next
                        ILayer = iExc
                        If Side <= 0 Then
                            MyW.SpLI(ILayer).R(MyN) = MaxPressure
                        ElseIf Side > 0 Then
                            MyW.SpRI(ILayer).R(MyN) = MaxPressure
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' This path returns without FHWA_DistributePressures, so R keeps the values left
                ' by Drive_Ka_Trap, the Peck step and the optional 50% raise.
                Exit Sub
            End If

        End If
        ' Reached by the H-definition path and by every one-layer path. SaMax is the peak chosen
        ' there. H1 and Hn are either the support-based heights or 0.25 H and 0 when a soft-clay
        ' band ran.
        Call FHWA_DistributePressures(nSP, MyW, MyN, SaMax, Side, iTop, iExc, H1,
                                          H, Hn, ST.Use50PerCentLimitStiffProfiles)


    End Sub


End Module
