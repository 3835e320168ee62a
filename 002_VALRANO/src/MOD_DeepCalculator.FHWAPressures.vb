Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_StageClass
Imports VALRANO.MODwater
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MODsoils
Imports VALRANO.Mod_Math

Partial Module MOD_DeepCalculator

#Region "FHWA Solutions  "

    ''' <summary>
    ''' Works on one wall (MyN) for one stage. Results are written into the spring arrays of MyW for
    ''' the side chosen by MyTopIndex. Nothing is changed when no support is active above the
    ''' excavation.
    ''' </summary>
    Public Sub FHWA_PRESSURES(ByRef MyN As Int32, ByRef DS As DesignSection, ByRef MyI As ProjectInformation,
                              ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData,
                              ByRef SP As List(Of Support), ByVal MyB As Boring, ByRef SL() As Soil, ByRef tempUserCode As General_SoilCode,
                              ByRef Windex As Int32, ByVal SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double,
                              ByRef MyDRside As Int32, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        'This routine calculates the driving FHWA earth pressure solution applicable to the excavation level only.
        'The program calculates the FHWA solution for trapezoidal earth pressures for 2 cases:
        '   (1) A single support above excavation and (2) two or more supports above excavation.
        Dim Sn As String = ""
        Dim ST1 As String
        Dim MyTB As Boolean
        Dim I As Int32

        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(" ")    'empty line.
        I = -1
        Dim MyLayersAboveIndex As Int32 = 0, MyFinishIndex As Int32 = 0, MyTopIndex As Int32 = 0
        Dim LL As Double

        ' Two tabs indent every scratch-log line written by this routine.
        ST1 = vbTab & vbTab
        ' Default slope factor m = 1 + sin(AlphaSur), with AlphaSur in radians because Math.Sin
        ' takes radians. A level surface (AlphaSur = 0) gives exactly 1.0, which every later "Not
        ' AlphaMultFactor = 1.0" test reads as no slope correction.
        Dim AlphaMultFactor As Double = 1.0 + Math.Sin(AlphaSur)

        MyXML.Add_SimpleText(" ")
        Dim ELexc As Double, ELtop As Double, H As Double
        ' Fills ELexc, ELtop, H and the node indexes. MyFinishIndex is the node at the excavation
        ' level, where stresses and pressures are read. MyLayersAboveIndex is the first node used
        ' when the layers above are compared or averaged.
        SetExcavationLevelsAndIndexes(ST, MyW, ELexc, ELtop,
                                         H, MyTopIndex,
                                         MyLayersAboveIndex, MyFinishIndex)

        ' A zero top index falls back to MyDRside. From here on, MyTopIndex > 0 selects the
        ' right-side arrays (SvR, SvTR, SpRI, SpRJ) and anything else selects the left side.
        If MyTopIndex = 0 Then MyTopIndex = MyDRside
        Dim Str As String
        Dim SvT_temp As Double, Svte_temp As Double

        ' The effective vertical stress at the excavation node, from the same side as the total
        ' stress below, is the sveBOT used in the load formulas.
        If MyTopIndex > 0 Then
            Svte_temp = MyW.SvR(MyFinishIndex, MyN)  'effective stress at excavation
        Else
            Svte_temp = MyW.SvL(MyFinishIndex, MyN)  'effective stress at excavation
        End If

        Select Case MyTopIndex
            Case Is <= 0 'left
                SvT_temp = MyW.SvTL(MyFinishIndex, MyN)
            Case Is > 0 'right
                SvT_temp = MyW.SvTR(MyFinishIndex, MyN)
        End Select

        'stress area for slope modification factor for active earth pressures.
        Dim StressAreaTotal As Double
        Dim StressAreaActiveRankine As Double
        Dim StressAreaCLine As Double

        ' With a varying surface slope, m becomes the ratio of the integrated active pressure to
        ' the integrated Rankine active pressure from the wall top to the excavation. For example,
        ' areas 130 and 100 give m = 1.3. If the Rankine area is not positive, m keeps its 1 +
        ' sin(AlphaSur) value.
        If Not UseSingleAlpha Then

            StressAreaTotal = Integrate_ActivePressures(MyW, MyN, 0, MyFinishIndex, MyTopIndex)
            StressAreaActiveRankine = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, MyFinishIndex, MyTopIndex)
            StressAreaCLine = Integrate_mClayPressures(MyW, MyN, 0, MyFinishIndex, MyTopIndex, ST.mClay)
            ' The same mClay-line area is added to both areas, so it counts in numerator and
            ' denominator alike and pulls the ratio toward 1 where it dominates.
            StressAreaTotal = StressAreaTotal + StressAreaCLine
            StressAreaActiveRankine = StressAreaActiveRankine + StressAreaCLine

            If StressAreaActiveRankine > 0 Then
                AlphaMultFactor = StressAreaTotal / StressAreaActiveRankine
            End If

        End If

        ' Header for the scratch log; it is written before the support case is known.
        Str = ST1 + "FHWA (Federal Highway Administration) selected for driving earth pressures" & vbCrLf
        Str &= ST1 & "Excavation height H= " & H & ", Surface ELtop: = " & ELtop & ", Excavation ELexc: " & Math.Round(
                ELexc, 3) & vbCrLf
        Str &= ST1 & "Total vertical stress at excavation svtBOT = " & Math.Round(SvT_temp, 3) & MyI.UnitS & vbCrLf
        Str &= ST1 & "Effective vertical stress at excavation sveBOT = " & Math.Round(Svte_temp, 3) & MyI.UnitS
        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

        MyXML.Add_SimpleText("FHWA (Federal Highway Administration) selected for driving earth pressures, stage: " & ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " & System.Math.Round(H, 3) & ", Surface ELtop: = " & System.Math.Round(ELtop, 3) & ", Excavation ELexc: " & System.Math.Round(ELexc, 3))
        MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", System.Math.Round(SvT_temp, 3), MyI.UnitS & " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", System.Math.Round(Svte_temp, 3), MyI.UnitS & " at excavation level.")

        Dim ELsp1 As Double, ELspn As Double
        ' Returns the top (ELsp1) and bottom (ELspn) active support elevations between ELtop and
        ' ELexc, and the support-case indicator I.
        GetTopBottomSupportElevations(SP, MyN, Windex, ELsp1, ELspn, ELexc, ELtop, I)

        Dim H1 As Double, Hn As Double
        Dim EpTrH1_percent As Double, EpTrHn_percent As Double
        Dim SelectMultipleFHWA As Boolean = True
        Dim DistP As Double

        'define H1 and Hn here:
        Try
            ' H1 runs from the surface to the top support and Hn from the lowest support to the
            ' excavation, each also as a percentage of H. For example, ELtop 100, ELsp1 97, ELspn
            ' 92, ELexc 90 and H 10 give H1 = 3 (30%) and Hn = 2 (20%).
            H1 = ELtop - ELsp1
            Hn = ELspn - ELexc
            EpTrH1_percent = (H1 / H) * 100.0
            EpTrHn_percent = (Hn / H) * 100.0
        Catch ex As Exception
        End Try

        ' SelectMultipleFHWA is set False here and in the no-support branch, so it stays True only
        ' in the single-support case; its only use is as an argument to FHWA_TotalMaxPressure.
        If I > 0 Then
            SelectMultipleFHWA = False
            Str = ST1 + "FHWA Trapezoidal earth pressure distribution for multiple supports is applied." & vbCrLf
            Str &= ST1 & "Top support elevation ELsp1: " & ELsp1 & ", bottom support elevation ELspn= " & ELspn & vbCrLf
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution for multiple supports is applied.")
            MyXML.Add_SimpleEqual("Top support elevation EL", "sp1", Math.Round(ELsp1, 3), DS.ProjectInfo.UnitL)

            MyXML.Add_SimpleEqual("Bottom support elevation EL", "spn", Math.Round(ELspn, 3), DS.ProjectInfo.UnitL)
        ElseIf I = 0 Then '0=single support
            Str = ST1 + ("FHWA Trapezoidal earth pressure distribution for one support is applied.") & vbCrLf
            Str &= ST1 & "Support elevation ELsp1: " & ELsp1 & vbCrLf
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution for one supports is applied.")
            MyXML.Add_SimpleEqual("Support elevation EL", "sp1", Math.Round(ELsp1, 3), DS.ProjectInfo.UnitL)

        Else
            ' No active support above the excavation: only explanatory notes go to the XML, and
            ' the routine returns before any active pressure or spring value is touched.
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution is assumed by user.")
            MyXML.Add_SimpleText("FHWA approach though is not applicable because no support is active above excavation level.")
            MyXML.Add_SimpleText("Active or other method pressures to be used.")
            SelectMultipleFHWA = False
            Exit Sub
        End If

        ' This text reaches the scratch log only through the write at the end of the
        ' non-H-definition branch below.
        Str = Str & ST1 & "H1= ELtop - ELsp1= " & H1 & ", Hn= ELspn - ELexc = " & Hn & vbCrLf
        Str &= ST1 & "HPtr(%)= H1/H = " & Math.Round(EpTrH1_percent, 3) & ", HptrB (%)= Hn/H = " & Math.Round(EpTrHn_percent, 3) & vbCrLf

        MyXML.Add_TwoParameterSubtract("Top height H", "1", "EL", "top.Surface", "EL", "sp1", Math.Round(H1, 3), DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterSubtract("Bottom height H", "n", "EL", "bot.support", "EL", "excavation", Math.Round(Hn, 3), DS.ProjectInfo.UnitL)

        MyXML.Add_TwoParameterFraction("Top height percentage HP", "trT", "H", "1", "H", "", Math.Round(EpTrH1_percent, 3), "% for trapezoidal pressure distribution.")
        MyXML.Add_TwoParameterFraction("Bottom height percentage HP", "trB", "H", "n", "H", "", Math.Round(EpTrHn_percent, 3), "% for trapezoidal pressure distribution.")

        Dim PressureAtTopGl As Double

        ' In the H-definition mode the peak pressure is simply H times the user factor; for
        ' example, H = 10 and RM1 = 6.5 give 65. The layer branches further down are then skipped,
        ' so this value goes unchanged to FHWA_DistributePressures.
        If ST.Drive_KaTrap_UseHdefinition Then

            PressureAtTopGl = H * ST.Drive_TwoStep_RM1
            MyXML.Add_TwoParameterMultiply("Maximum pressure defined from q", "max", "B", "", "H", "exc", Math.Round(PressureAtTopGl, 3), MyI.UnitS, Math.Round(ST.Drive_TwoStep_RM1, 6), Math.Round(H, 3))

        Else
            ' These entries only report m; the factor itself is applied later, and only in the
            ' cohesive and Henkel branches.
            If Not AlphaMultFactor = 1.0 And UseSingleAlpha Then

                MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1", "", "sin(" & GREEK_ALPHA & ")", "", Math.Round(AlphaMultFactor, 3), " (approximate factor)")

            ElseIf Not UseSingleAlpha And Not AlphaMultFactor = 1.0 Then

                MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "", Math.Round(AlphaMultFactor, 3), " (approximation)", Math.Round(StressAreaTotal, 3), 1.0, 1.0, Math.Round(StressAreaActiveRankine, 3))
                MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
            End If

            If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
        End If

        'Determine whether the soil above excavation acts as one layer (equal properties) or as stratified layers.
        MyTB = True
        Dim II As Int32
        Dim ActiveFrLayers1 As Double
        Dim ActiveCLayers1 As Double
        Dim ActiveCLayers2 As Double
        Dim ActiveFrLayers2 As Double

        ' The soil counts as one layer only if every node from MyLayersAboveIndex to MyFinishIndex
        ' - 1 has exactly the first node's Fr and c. The comparison uses exact Double equality, so
        ' any difference, however small, selects the stratified path. The ...Layers2 copies keep
        ' the first node's values for the single-layer branches.
        If MyTopIndex <= 0 Then
            'left side of excavation
            ActiveFrLayers1 = MyW.SpLJ(MyLayersAboveIndex).Fr(MyN)
            ActiveCLayers1 = MyW.SpLJ(MyLayersAboveIndex).c(MyN)
            ActiveFrLayers2 = ActiveFrLayers1
            ActiveCLayers2 = ActiveCLayers1

            ' The excavation node itself is left out of this uniformity test.
            For II = MyLayersAboveIndex To MyFinishIndex - 1
                If Not MyW.SpLJ(II).Fr(MyN) = ActiveFrLayers1 Then
                    MyTB = False
                    Exit For
                End If
                If Not MyW.SpLJ(II).c(MyN) = ActiveCLayers1 Then
                    MyTB = False
                    Exit For
                End If
            Next
        Else      'if on the right, use right side.
            ActiveFrLayers1 = MyW.SpRJ(MyLayersAboveIndex).Fr(MyN)
            ActiveCLayers1 = MyW.SpRJ(MyLayersAboveIndex).c(MyN)
            ActiveFrLayers2 = ActiveFrLayers1
            ActiveCLayers2 = ActiveCLayers1

            For II = MyLayersAboveIndex To MyFinishIndex - 1
                If Not MyW.SpRJ(II).Fr(MyN) = ActiveFrLayers1 Then
                    MyTB = False
                    Exit For
                End If
                If Not MyW.SpRJ(II).c(MyN) = ActiveCLayers1 Then
                    MyTB = False
                    Exit For
                End If
            Next
        End If

        ' MyTB decides between the single-layer branch and the stratified branch after the common
        ' active-pressure recalculation.
        If MyTB Then
            Str = ST1 & "FHWA solution will be applied for one layer above excavation"
            MyXML.Add_SimpleText("FHWA solution with one layer above excavation is applied:")
        Else
            Str = ST1 & "FHWA solution will be applied with recommendations for stratified soil layers (multiple layers)"
            MyXML.Add_SimpleText("FHWA solution for stratified soil layers (more than one soil layer) is applied:")
        End If

        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

        'get NsIndex first, needed for stress correction analysis.
        Dim FHWA_PECK_NsStabilityIndex As Double
        Dim stabNum As Double = -1
        Dim dBase As Double, SubBase As Double

        Try
            ' Returns the basal safety factor and, through dBase, the depth to the firm base used
            ' later in the Henkel term.
            FHWA_PECK_NsStabilityIndex = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI,
                                                                       SL, tempUserCode, DS,
                                                                       dBase, UseCustomLineMode,
                                                                       Str,
                                                                       ST1,
                                                                       True,
                                                                       MyXML,
                                                                       MyWinst,
                                                                       P3)

            MyXML.Add_SimpleEqual("FS", "basal", Math.Round(FHWA_PECK_NsStabilityIndex, 3), " basal stability safety factor")

            Str = ST1 & "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " & Math.Round(dBase, 3) & MyI.UnitL & vbCrLf

            MyXML.Add_SimpleEqual("d", "base", Math.Round(dBase, 3), MyI.UnitL & " depth to base rock or other firm layer to bottom of model.")

            'Ns= svtBOT/SuBase, FSbasal = SuBase x 5.7 / svtBOT

            SubBase = FHWA_PECK_NsStabilityIndex * SvT_temp / 5.7

            ' SubBase inverts FS = 5.7 Su / svt, so the stability number reduces to 5.7 / FS. For
            ' example, FS = 1.425 and svtBOT = 200 give SubBase = 50 and Ns = 4.
            stabNum = SvT_temp / SubBase

            Str = Str & ST1 & "FS basal = " & Math.Round(FHWA_PECK_NsStabilityIndex, 3) & ", SuBase(average)= FS Basal x svtBot/ 5.7 = " & Math.Round(SubBase, 3) & MyI.UnitS & vbCrLf
            Str = Str & ST1 & "NsIndex = svtBOT / SuBase = " & Math.Round(stabNum)

            MyXML.Add_FractionTwoByOne("Average base undrained shear strength S", "u.Base", "FS", "basal", "", GREEK_Sigma, "vt.Bot", "", "5.7", "", "", Math.Round(SubBase, 3), MyI.UnitS)
            MyXML.Add_TwoParameterFraction("Stability number (index) N", "sIndex", GREEK_Sigma, "vt.Bot", "S", "u.Base", Math.Round(stabNum, 3), " per FHWA.")

        Catch ex As Exception
            ' Any failure fixes Ns at 5. That value lies in the 4-to-6 range, so a cohesive single
            ' layer takes the 1 - 4 Su / svt branch, and neither Henkel branch (which needs
            ' SubBase) is reached.
            Str = ST1 & "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
            stabNum = 5
            MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex", "5", " error in FSbasal or FSbasal not applicable.")

        End Try

        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
        Dim ActiveMult As Double = 1.0

        ' Unless skipped, active pressures are rebuilt here because the single-layer branches read
        ' Sa at the excavation node and integrate the active pressures afterwards.
        If SkipKaCalcs Then
            'nothing to do
        Else
            Str = ST1 & "FHWA: Recalculate active earth pressures"
            MyXML.Add_SimpleText("Recalculate active earth pressures.")
            Call Drive_Ka(MyN, MyW, MyTopIndex)

            If ST.UseWallFRA Then
                Str = Str & ", with active wall friction"
                MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                Call Drive_ReCALC_WallFriction(MyN, MyTopIndex, MyW, ST, Sn, ST1, False,
                                               MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            End If
            If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
        End If

        ' The spring and minimum-pressure adjustments run on every path that reaches this point,
        ' whether or not the active recalculation was skipped, and before any envelope value is
        ' set.
        MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST,
                                           DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, True, MyWinst, 1.0)

        ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MyTopIndex, ST, DS, Windex, -1)
        ST.MinPressureOpts.SetSpringMinR(MyW, MyN, MyTopIndex, ST, DS, Windex)

        ' The H-definition mode keeps the peak pressure set earlier. If a uniform layer has
        ' neither friction nor cohesion, no branch below assigns PressureAtTopGl, so it stays at
        ' the Double default of zero.
        If ST.Drive_KaTrap_UseHdefinition Then
        ElseIf MyTB Then
            '**************************************************************************************************************
            'Single layer above excavation (only 1 soil layer or several layers with equal properties)
            '**************************************************************************************************************
            If ActiveCLayers2 = 0 And ActiveFrLayers2 > 0 Then  'ONLY friction layer above'
                ' Frictional single layer: qMax1 is the side's active pressure Sa at the
                ' excavation node times Drive_Ka_Mult. The LL = qMax1 H / 2 computed next is only
                ' logged; the driving load is replaced by the integrated active force.
                If MyTopIndex > 0 Then
                    PressureAtTopGl = ST.Drive_Ka_Mult * MyW.SpRI(MyFinishIndex).Sa(MyN)
                Else
                    PressureAtTopGl = ST.Drive_Ka_Mult * MyW.SpLI(MyFinishIndex).Sa(MyN)
                End If

                Str = ST1 & "Active pressure at excavation (one layer with only friction) sh.active1= " & Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3) & MyI.UnitS & vbCrLf
                Str = Str & ST1 & "    qMax1 = sh.active1 x Pressure multiplier= " & Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3) & " x " & ST.Drive_Ka_Mult & ", qMax = " & Math.Round(PressureAtTopGl, 3) & MyI.UnitS & vbCrLf

                LL = PressureAtTopGl * H / 2.0
                Str = Str & ST1 & "    Total horizontal load= qMax1 x H / 2= " & Math.Round(LL, 3)
                If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                MyXML.Add_SimpleEqual("Active pressure at excavation " & GREEK_Sigma, "h.active", Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3), MyI.UnitS & " (El. " & Math.Round(MyW.EL(MyFinishIndex), 3) & MyI.UnitL & ")")

                ' The driving force is the active pressure integrated from node 0 to the
                ' excavation node, times Drive_Ka_Mult. For example, an integrated force of 100
                ' with a multiplier of 1.2 gives 120.
                LL = Integrate_ActivePressures(MyW, MyN, 0, MyFinishIndex, MyTopIndex)
                MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", Math.Round(LL, MyI.RoundF + 1), MyI.UnitF)
                MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", Math.Round(ST.Drive_Ka_Mult, 3), " user defined value (1.1 to 1.3 recommended range.)")
                MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "m", "Ka.factor", "F", "h.active", Math.Round(LL * ST.Drive_Ka_Mult, MyI.RoundF + 1), MyI.UnitF)

                'each LL is multiplied to get the driving value.
                LL = LL * ST.Drive_Ka_Mult
                ' FHWA_TotalMaxPressure spreads the total load over H with the H1 and Hn triangles
                ' and returns the peak pressure of the trapezoid.
                PressureAtTopGl = FHWA_TotalMaxPressure(LL, SelectMultipleFHWA, H, H1, Hn, Str, MyXML, MyI)
                Str = ST1 & Str

                If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

            Else
                '******************************************************************************************************************
                'Layer above excavation level has both friction and cohesion.
                '******************************************************************************************************************
                If ActiveFrLayers2 > 0 And ActiveCLayers2 > 0 Then

                    ' Frictional-cohesive single layer: computed exactly like the frictional case.
                    ' The stability-number blocks below also run for c > 0 and can replace this
                    ' peak and H1, Hn.
                    If MyTopIndex > 0 Then
                        PressureAtTopGl = ST.Drive_Ka_Mult * MyW.SpRI(MyFinishIndex).Sa(MyN)
                    Else
                        PressureAtTopGl = ST.Drive_Ka_Mult * MyW.SpLI(MyFinishIndex).Sa(MyN)
                    End If

                    Str = ST1 & "Active pressure at excavation (one layer with friction and c') sh.active1= " & Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3) & MyI.UnitS & vbCrLf
                    Str = Str & ST1 & "    qMax1 = sh.active1 x Pressure multiplier= " & Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3) & " x " & ST.Drive_Ka_Mult & ", qMax = " & Math.Round(PressureAtTopGl, 3) & MyI.UnitS & vbCrLf

                    LL = PressureAtTopGl * H / 2.0
                    Str = Str & ST1 & "    Total horizontal load= qMax1 x H / 2= " & Math.Round(LL, 3)

                    MyXML.Add_SimpleEqual("Active pressure at excavation " & GREEK_Sigma, "h.active", Math.Round(PressureAtTopGl / ST.Drive_Ka_Mult, 3), MyI.UnitS & " (El. " & Math.Round(MyW.EL(MyFinishIndex), 3) & MyI.UnitL & ")")

                    LL = Integrate_ActivePressures(MyW, MyN, 0, MyFinishIndex, MyTopIndex)

                    MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", Math.Round(LL, MyI.RoundF + 1), MyI.UnitF)
                    MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", Math.Round(ST.Drive_Ka_Mult, 3), " user defined value (1.1 to 1.3 recommended range.)")
                    MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "m", "Ka.factor", "F", "h.active", Math.Round(LL * ST.Drive_Ka_Mult, MyI.RoundF + 1), MyI.UnitF)
                    LL = LL * ST.Drive_Ka_Mult
                    PressureAtTopGl = FHWA_TotalMaxPressure(LL, SelectMultipleFHWA, H, H1, Hn, Str, MyXML, MyI)
                    Str = ST1 & Str

                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
                End If

                '******************************************************************************************************************
                'Layer above excavation level is cohesive without friction.
                '******************************************************************************************************************
                If ActiveFrLayers2 = 0 And ActiveCLayers2 > 0 Then

                    Str = ST1 & "Active pressure at excavation (cohesive only, likely clay layer) " & vbCrLf

                    MyXML.Add_SimpleText("Calculate pressure at excavation for solution with single cohesive layer (likely clay):")
                    ' Purely cohesive layer: the peak is mClay times the effective vertical stress
                    ' at the excavation, set directly rather than from a total load. For example,
                    ' mClay 0.3 and sveBOT 150 give 45.
                    If Not MyTopIndex > 0 Then
                        'LEFT SIDE CASE:
                        PressureAtTopGl = ST.mClay * MyW.SvL(MyFinishIndex, MyN)

                        Str = Str & ST1 & "    qMax1 = mClay x sveBOT (left side)= " & ST.mClay & " x " & Math.Round(MyW.SvL(MyFinishIndex, MyN), 3) & ", qMax = " & Math.Round(PressureAtTopGl, 3) & MyI.UnitS & vbCrLf
                        MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", Math.Round(PressureAtTopGl, 3), DS.ProjectInfo.UnitS)

                    Else
                        'RIGHT SIDE CASE:
                        PressureAtTopGl = ST.mClay * MyW.SvR(MyFinishIndex, MyN)
                        Str = Str & ST1 & "    qMax1 = mClay x sveBOT (right side)= " & ST.mClay & " x " & Math.Round(MyW.SvR(MyFinishIndex, MyN), 3) & ", qMax = " & Math.Round(PressureAtTopGl, 3) & MyI.UnitS & vbCrLf
                        MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", Math.Round(PressureAtTopGl, 3), DS.ProjectInfo.UnitS)

                    End If

                    ' A sloped surface scales the cohesive peak; for example, m = 1.2 turns 45
                    ' into 54.
                    If Not AlphaMultFactor = 1.0 Then
                        PressureAtTopGl = PressureAtTopGl * AlphaMultFactor
                        MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max.sloped", "m", "slope", "q", "max.horizontal", Math.Round(PressureAtTopGl, 3), DS.ProjectInfo.UnitS & " (approximation).")
                    End If

                    Str = Str & ST1 & "Note: qMax may be later modified if NsIndex>4 and NsIndex <=6"
                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
                End If

                '******************************************************************************************************************
                'Cohesive layer, stability index between 4 and 6: k = 1 - 4 Su/svt
                '******************************************************************************************************************
                If stabNum > 4 And stabNum <= 6 And ActiveCLayers2 > 0 Then
                    ' This block runs for any single layer with c > 0 and 4 < Ns <= 6, including
                    ' frictional-cohesive ones, and overwrites the peak set above.
                    MyXML.Add_SimpleText("Stability index is between 4 and 6, modifications to FHWA apparent pressures are applied:")
                    ActiveMult = 1.0

                    ' Example: Su = 30 and svtBOT = 200 give Ka = 1 - 0.6 = 0.4. Su = 45 would
                    ' give 0.1, which the floor below raises to 0.22.
                    DistP = 1.0 - 4.0 * ActiveCLayers2 / SvT_temp
                    MyXML.Add_OneParameterMergeTwoParameterFraction("Equivalent K", "a", "1", "", "-", "4 S", "u", GREEK_Sigma, "v.total", Math.Round(DistP, 3), "")

                    If DistP < 0.22 Then
                        DistP = 0.22
                        MyXML.Add_SimpleEqual("K", "a.min", "0.22", " as set by FHWA GEC7 for Ns between 4 and 6.")
                    End If

                    ' H1 and Hn are replaced by 0.25 H and 0, and FHWA_DistributePressures later
                    ' receives these values instead of the support-based heights.
                    H1 = 0.25 * H
                    Hn = 0.0

                    MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                    MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & Math.Round(H1, 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("H", "n", "0H " & Math.Round(Hn, 3), MyI.UnitL)

                    If Not AlphaMultFactor = 1.0 Then
                        DistP = DistP * AlphaMultFactor
                        MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", Math.Round(DistP, 3), " (approximation).")
                    End If

                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(stabNum, 3), " typically indicates that basal stability is not an issue.")

                    Str = ST1 & "FHWA: NsIndex = " & Math.Round(stabNum, 3) & " between 4 and 6, typically indicates that basal stability is not an issue" & vbCrLf
                    Str = Str & ST1 & "kA1 = 1 - 4 x Su / svtBOT = 1 - 4 x " & Math.Round(ActiveCLayers2, 3) & "/" & Math.Round(SvT_temp, 3) & " = " & Math.Round(DistP, 3) & vbCrLf

                    Try
                        ' The load uses the effective stress at the excavation. For example, Ka
                        ' 0.4, sveBOT 150 and H 10 give 0.875 × 0.4 × 150 × 10 = 525.
                        LL = 0.875 * DistP * Svte_temp * H
                        Str = Str & ST1 & "    Total horizontal load= 0.875 x kA1 x sveBOT x  H= " & Math.Round(LL, 3) & vbCrLf
                        MyXML.Add_TwoParameterMultiply("Total horizontal soil load F", "h.total", "0.875 H K", "a", GREEK_Sigma, "v.total", Math.Round(LL, MyI.RoundF + 1), MyI.UnitF)

                        PressureAtTopGl = FHWA_TotalMaxPressure(LL, SelectMultipleFHWA, H, H1, Hn, Str, MyXML, MyI)
                        Str = ST1 & Str

                        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                    Catch ex As Exception
                    End Try
                End If

                '******************************************************************************************************************
                'Cohesive layer, stability index above 6: Henkel equation (Eq. 12 FHWA)
                '******************************************************************************************************************
                If stabNum > 6 And ActiveCLayers2 > 0 Then
                    ' For Ns > 6 with c > 0, Henkel's Ka includes the base term and replaces any
                    ' peak computed above.
                    Str = ST1 & "FHWA: NsIndex = " & Math.Round(stabNum, 3) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf
                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(stabNum, 3), " greater than 6 indicates that basal stability may be an issue.")

                    Try
                        H1 = 0.25 * H
                        Hn = 0.0
                        MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                        MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & Math.Round(H1, 3), MyI.UnitL)
                        MyXML.Add_SimpleEqual("H", "n", "0H " & Math.Round(Hn, 3), MyI.UnitL)

                        Str = Str & ST1 & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                        ' Example: Su 20, svtBOT 200, dBase 5, H 10 and SubBase 25 give 1 - 0.4 +
                        ' 2.828 × 0.5 × (1 - 0.6425) ≈ 0.6 + 0.506 = 1.106.
                        DistP = 1.0 - 4.0 * ActiveCLayers2 / SvT_temp + 2.0 * Math.Sqrt(2.0) * (dBase / H) * (1.0 - 5.14 * SubBase / SvT_temp)

                        Dim EqParts(2) As String
                        EqParts(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 c", "", GREEK_Sigma, "vt.Bot", "")
                        EqParts(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                        EqParts(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                        MyXML.Add_GenericEquations("Equivalent K", "a.horizontal", EqParts, Math.Round(DistP, 3), " (Henkel basal mechanism.")

                        If Not AlphaMultFactor = 1.0 Then
                            DistP = DistP * AlphaMultFactor
                            MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", Math.Round(DistP, 3), " (approximation).")
                        End If
                        Str = Str & ST1 & "Ka1 = 1 - 4 x " & Math.Round(ActiveCLayers2, 3) & " / " & Math.Round(SvT_temp, 3) & " + 2 x 2^0.5 x (" & Math.Round(dBase, 3) & "/" & Math.Round(H, 3) & ") x "
                        Str = Str & "(1 - 5.14 x " & Math.Round(SubBase, 3) & "/" & Math.Round(SvT_temp, 3) & ")"
                        Str = Str & " = " & Math.Round(DistP, 3) & vbCrLf
                    Catch ex As Exception
                        ' On failure Ka falls back to 1, so the load becomes 0.875 sveBOT H.
                        DistP = 1.0
                        Str = Str & ST1 & "Likely error with zero total stress at excavation level, use Ka1= 1"

                    End Try

                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                    Try
                        ' Same load form as the 4-to-6 range: 0.875 Ka sveBOT H.
                        LL = 0.875 * DistP * Svte_temp * H
                        Str = Str & ST1 & "    Total horizontal load= kA1 x sveBOT x  0.875= " & Math.Round(LL, 3) & vbCrLf
                        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                        PressureAtTopGl = FHWA_TotalMaxPressure(LL, SelectMultipleFHWA, H, H1, Hn, Str, MyXML, MyI)
                        Str = ST1 & Str

                        If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)
                    Catch ex As Exception
                    End Try
                End If
            End If
        Else
            '******************************************************************************************************************
            'Stratified soil layers above excavation (more than one soil layer)
            '******************************************************************************************************************
            If I = 0 Then EpTrHn_percent = 2.0 * (H - H1) / (3.0 * H) * 100.0

            ' For stratified soil with one support, the bottom share was just reset to two-thirds
            ' of the height below the support as a percentage of H. For example, H = 10 and H1 = 4
            ' give 2 × 6 / 30 × 100 = 40%.
            If ST.Drive_KaTrap_UseHdefinition Then
            Else
                ' Drive_Ka_Mult is the multiplier handed to Drive_Ka_Trap in the Ns <= 6 path; the
                ' Henkel path overwrites DistP.
                DistP = ST.Drive_Ka_Mult
                Str = ST1 & "FHWA: Pressure multiplier for frictional soils kA= " & DistP

                MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", Math.Round(ST.Drive_Ka_Mult, 3), " user defined value (1.1 to 1.3 recommended range.)")

                ' For Ns > 6, c and sv' tan(Fr) are averaged over nodes MyLayersAboveIndex to
                ' MyFinishIndex inclusive, dividing by the node count; this range includes the
                ' excavation node, unlike the uniformity test. Math.Tan takes radians, so Fr is
                ' read as radians here.
                If stabNum > 6 Then

                    Select Case MyTopIndex
                        Case Is <= 0
                            ActiveCLayers2 = 0.0
                            ActiveFrLayers1 = 0.0
                            For II = MyLayersAboveIndex To MyFinishIndex
                                ActiveCLayers2 = ActiveCLayers2 + MyW.SpLJ(II).c(MyN)
                                ActiveFrLayers1 = ActiveFrLayers1 + MyW.SvL(II, MyN) * Math.Tan(MyW.SpLJ(II).Fr(MyN))
                            Next
                            ActiveCLayers2 = ActiveCLayers2 / (MyFinishIndex - MyLayersAboveIndex + 1)
                            ActiveFrLayers1 = ActiveFrLayers1 / (MyFinishIndex - MyLayersAboveIndex + 1)

                        Case Is > 0
                            ActiveCLayers2 = 0.0
                            ActiveFrLayers1 = 0.0
                            For II = MyLayersAboveIndex To MyFinishIndex
                                ActiveCLayers2 = ActiveCLayers2 + MyW.SpRJ(II).c(MyN)
                                ActiveFrLayers1 = ActiveFrLayers1 + MyW.SvR(II, MyN) * Math.Tan(MyW.SpRJ(II).Fr(MyN))
                            Next
                            ActiveCLayers2 = ActiveCLayers2 / (MyFinishIndex - MyLayersAboveIndex + 1)
                            ActiveFrLayers1 = ActiveFrLayers1 / (MyFinishIndex - MyLayersAboveIndex + 1)
                    End Select

                    Str = ST1 & "FHWA: NsIndex = " & Math.Round(stabNum, 3) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf
                    Str = Str & ST1 & " To approximate the solution, the program combines the frictional and cohesive resistances into SuAve= Su.temp + Average(SVeffective x tan(Friction) = " & Math.Round(ActiveCLayers2, 3) & " + " & Math.Round(ActiveFrLayers1, 3) & vbCrLf

                    ' The average cohesion and the average frictional strength are summed into one
                    ' equivalent Su for the Henkel formula.
                    ActiveCLayers2 = ActiveCLayers2 + ActiveFrLayers1

                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(stabNum, 3), " greater than 6 indicates that basal stability may be an issue.")
                    MyXML.Add_SimpleText("With stratified soils, " & GREEK_PHI & " cohesive resistances averaged above the excavation as:")

                    MyXML.Add_ThreeParameterMerge("S", "u.Average", "S", "u", "", "+ Average ", "(", GREEK_Sigma, "v.Eff", "", " ", "tan(" & GREEK_PHI & ")", "", "", ")", Math.Round(ActiveCLayers2, 3), MyI.UnitS)

                    Str = Str & ST1 & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                    ' The Henkel form matches the single-layer case, but with the averaged Su.
                    DistP = 1.0 - 4.0 * ActiveCLayers2 / SvT_temp + 2.0 * Math.Sqrt(2.0) * (dBase / H) * (1.0 - 5.14 * SubBase / SvT_temp)

                    Dim HenkelParts(2) As String
                    HenkelParts(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 S", "u.Average", GREEK_Sigma, "vt.Bot", "")
                    HenkelParts(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                    HenkelParts(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                    MyXML.Add_GenericEquations("Equivalent K", "a.eq", HenkelParts, Math.Round(DistP, 3), " FHWA Eq. 12 (Henkel basal mechanism).")

                    Str = Str & ST1 & "Ka1 = 1 - 4 x " & Math.Round(ActiveCLayers2, 3) & " / " & Math.Round(SvT_temp, 3) & " + 2 x 2^0.5 x (" & Math.Round(dBase, 3) & "/" & Math.Round(H, 3) & ") x "
                    Str = Str & "(1 - 5.14 x " & Math.Round(SubBase, 3) & "/" & Math.Round(SvT_temp, 3) & ")"
                    Str = Str & " = " & Math.Round(DistP, 3) & vbCrLf

                    If Not AlphaMultFactor = 1.0 Then
                        DistP = DistP * AlphaMultFactor

                        MyXML.Add_TwoParameterMultiply("Equivalent K", "a.eq", "m", "slope", "K", "a.eq.horizontal", Math.Round(DistP, 3), " (approximation).")

                    End If

                    ' Here the load is 0.5 Ka sveBOT H rather than the 0.875 factor of the
                    ' single-layer branches. For example, Ka 1.0, sveBOT 150 and H 10 give 750.
                    LL = 0.5 * DistP * Svte_temp * H
                    MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "0.5 H K", "a.eq", GREEK_Sigma, "vEff.bot", Math.Round(LL, MyI.RoundF + 1), MyI.UnitF)
                    Str = Str & ST1 & "    Total horizontal load= kA1 x sveBOT x  H / 2= " & Math.Round(LL, 3) & vbCrLf
                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                    PressureAtTopGl = FHWA_TotalMaxPressure(LL, SelectMultipleFHWA, H, H1, Hn, Str, MyXML, MyI)
                    Str = ST1 & Str

                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                Else
                    'Stability index not above 6: active pressures times factor with trapezoidal distribution.
                    Str = ST1 & "FHWA: earth pressures from active x factor, with top triangular portion= " & Math.Round(EpTrH1_percent, 3) & "% of H , bottom triangular portion= " & Math.Round(EpTrHn_percent, 3) & "% of H, and factor kA=" & Math.Round(DistP, 3)
                    ' For Ns <= 6 in stratified soil, the trapezoid is written to the springs
                    ' directly instead of through FHWA_DistributePressures.
                    If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(stabNum, 3), " smaller than 6 indicates that basal stability should not be an issue.")
                    ' Dividing the percentage by 150 equals taking two-thirds of it over 100. For
                    ' example, 30% of H = 10 gives 30 / 150 × 10 = 2 = 2/3 × 3.
                    MyXML.Add_SimpleEqual("Top triangular portion percentage H", "tr.top", "0.666 Htop= " & Math.Round(EpTrH1_percent / 150.0 * H), DS.ProjectInfo.UnitL)

                    ' The bottom share is normally two-thirds of the Hn percentage.
                    Dim BotTrPercent As Double = EpTrHn_percent * 2.0 / 3.0
                    Dim TopTrHeight As Double, BotTrHeight As Double

                    ' With one support the percentage was already scaled by two-thirds above, so
                    ' it is used as is. For example, 40% of H = 10 gives a bottom triangle height
                    ' of 4.
                    If I = 0 Then
                        BotTrPercent = EpTrHn_percent
                        BotTrHeight = 2.0 * (H - H1) / 3.0
                        MyXML.Add_SimpleEqual("Bottom triangular portion percentage H", "tr.bot", "0.666 (H-h1)= " & Math.Round(BotTrPercent / 100.0 * H), DS.ProjectInfo.UnitL)
                    Else
                        MyXML.Add_SimpleEqual("Bottom triangular portion percentage H", "tr.bot", "0.666 (H-h1)= " & Math.Round(EpTrHn_percent / 150.0 * H), DS.ProjectInfo.UnitL)
                        BotTrHeight = H * (EpTrHn_percent / 100.0) * 2.0 / 3.0
                    End If

                    ' Drive_Ka_Trap receives the top share as two-thirds of the H1 percentage (30%
                    ' becomes 20%) and the bottom share just computed, along with the multiplier
                    ' DistP.
                    Drive_Ka_Trap(MyN, MyW, MyTopIndex, DistP, EpTrH1_percent * 2.0 / 3.0, BotTrPercent, ST.UseWallFRA, ST, MyB, SL, tempUserCode, SkipKaCalcs, Sn, ST1, MyXML, DS, Windex, MyWinst, True, P3.Soils)

                    ' mClay is passed as the multiplier, and the triangle heights are passed in
                    ' length units, so that FHWA_SetUndrainedClaysPeck can treat the clay layers
                    ' within the same trapezoid.
                    ActiveMult = ST.mClay
                    TopTrHeight = H * (EpTrH1_percent / 100.0) * 2.0 / 3.0
                    FHWA_SetUndrainedClaysPeck(MyN, MyW, MyTopIndex, ActiveMult, ST.Use50PerCentLimitStiffProfiles, Sn, ST1, UseSingleAlpha, AlphaSur, MyXML, TopTrHeight, BotTrHeight, stabNum, P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)

                    'limit pressures below the lowest support to 50% of the maximum pressure:
                    If ST.Use50PerCentLimitStiffProfiles Then
                        Dim RMax As Double
                        Dim PSlope As Double, ELlimit As Double, PLimit As Double

                        ' RMax is the largest R on both spring ends of the side, from node 0 to
                        ' the excavation node; it starts from the Double default of zero.
                        Select Case MyTopIndex
                            Case Is <= 0
                                For II = 0 To MyFinishIndex
                                    RMax = Math.Max(RMax, MyW.SpLI(II).R(MyN))
                                    RMax = Math.Max(RMax, MyW.SpLJ(II).R(MyN))
                                Next
                            Case Is > 0
                                For II = 0 To MyFinishIndex
                                    RMax = Math.Max(RMax, MyW.SpRI(II).R(MyN))
                                    RMax = Math.Max(RMax, MyW.SpRJ(II).R(MyN))
                                Next
                        End Select

                        Try
                            ' The limit is half the peak. The slope raises it linearly from half
                            ' the bottom-triangle height above the excavation to RMax at the
                            ' excavation. For example, RMax 40, Hn 30% and H 10 give PSlope = 40 /
                            ' 3 ≈ 13.3 and ELlimit = ELexc + 1.5.
                            PLimit = 0.5 * RMax
                            Str = ST1 & "FHWA: User has selected the option not to allow hor. earth pressure smaller than 50% of the max earth pressure below the lowest support." & vbCrLf
                            Str = Str & ST1 & "    Pressure increased on lower triangular portion from 50% =  plim= " & Math.Round(PLimit, 3) & " to max at excavation."
                            If Not (MyScratch Is Nothing) Then MyScratch.WriteMSG(Str)

                            PSlope = RMax / (EpTrHn_percent * H / 100.0)
                            ELlimit = MyW.EL(MyFinishIndex) + 0.5 * EpTrHn_percent * H / 100.0

                            ' Only nodes above the excavation that lie below ELlimit and whose R
                            ' is under PLimit are raised. Both spring ends are set to the same
                            ' value. Continuing the example, a node 0.5 above ELexc gets 20 + 13.3
                            ' × 1 ≈ 33.3.
                            For II = 0 To MyFinishIndex - 1
                                If MyW.EL(II) < ELlimit Then
                                    Select Case MyTopIndex
                                        Case Is <= 0
                                            If MyW.SpLI(II).R(MyN) < PLimit Then
                                                MyW.SpLI(II).R(MyN) = PLimit + PSlope * (ELlimit - MyW.EL(II))
                                                MyW.SpLJ(II).R(MyN) = MyW.SpLI(II).R(MyN)
                                            End If
                                        Case Is > 0
                                            If MyW.SpRI(II).R(MyN) < PLimit Then
                                                MyW.SpRI(II).R(MyN) = PLimit + PSlope * (ELlimit - MyW.EL(II))
                                                MyW.SpRJ(II).R(MyN) = MyW.SpRI(II).R(MyN)
                                            End If
                                    End Select
                                End If
                            Next

                            II = MyFinishIndex
                            Select Case MyTopIndex
                                Case Is <= 0
                                    MyW.SpLI(II).R(MyN) = RMax
                                Case Is > 0
                                    MyW.SpRI(II).R(MyN) = RMax
                            End Select
                        Catch ex As Exception
                        End Try
                    End If

                    ' Returning here skips FHWA_DistributePressures, so on this path the springs
                    ' hold only what Drive_Ka_Trap, the Peck routine and the 50% limit wrote.
                    Exit Sub
                End If
            End If
        End If

        ' Every remaining path ends here with its peak pressure and H1, Hn. These are the
        ' support-based heights, or 0.25 H and 0 when a cohesive stability-number branch replaced
        ' them.
        FHWA_DistributePressures(I, MyW, MyN, PressureAtTopGl, MyTopIndex, MyLayersAboveIndex,
                                 MyFinishIndex, H1, H, Hn, ST.Use50PerCentLimitStiffProfiles)

    End Sub
#End Region
End Module
