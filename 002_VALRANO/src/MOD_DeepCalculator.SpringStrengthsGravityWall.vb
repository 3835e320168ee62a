' Builds the soil spring strength parameters for a wall for every node (i, 0 to MyW.Nd) and every
' stage (j, one per entry of MyST). The values go into the four spring sets SpLI, SpLJ, SpRI and
' SpRJ held in MyW. The gravity-wall routine finds each node's soil by building an equivalent
' boring from the design section's first layer line just outside the wall's left and right limits
' at that node's elevation. The soil-zone routine instead adjusts a copy of the given boring for
' each stage and hands it to SetLeftSideSprings and SetRightSideSprings. Both routines finish with
' the same per-stage pass, which sets the activation and submergence flags and then lets the wall
' elements switch off springs above the current wall top.
Imports VALRANO.MOD_Soil2D

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Runs four passes over the nodes, one per spring set, in the order left J, left I, right J,
    ''' right I, and then the stage pass for activation and submergence. Each node-and-stage entry
    ''' gets a soil index, a layer position, factored friction in radians and factored cohesion. It
    ''' also gets unit weights, e50, k, Ko and Kx. OCR, fDM7 and the Poisson ratios are set once per
    ''' node, not per stage.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef R As MOD_RT_WALL.RT_Wall, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer, ii As Integer, n As Integer, j As Integer, z As Integer, jj As Integer, NL As Integer = MySoils.GetUpperBound(0)
        Dim GammaT As Double, GammaD As Double, ka As Double, e50 As Double, c As Double, k As Double, Ko As Double, Kx As Double
        ' Stage loops run from 0 to Count - 1, so an empty stage list gives -1 and those loops do
        ' nothing.
        Dim nSteps As Integer = MyST.Count - 1
        Dim Bol_L As New Boring(False)
        ' cant use MyB1 without creating a separate variable since assigning Boring will change pointer but not original Layer structure
        Dim TestBoring As Boring = MyB1
        Dim Zi As Double, ZWiP As Double, ZWxP As Double, xP As Double
        Dim k50 As Double, kpa As Double, kpp As Double
        Dim Undrained As Boolean, PassiveUndrained As Boolean
        Dim LayerA As Integer, LayerP As Integer, SoilIndxP As Integer, SoilIndxA As Integer
        Dim Lf As Double, Crit As Double, AddCriteria As Double, CriteriaType As Integer, LayerIndex As Integer, SiDown As Integer, LayerMidPoint As Integer, DistrUsed As Integer
        Dim locPTR As Double, LocDepth As Double, Percent As Double, PartA As Double, PartP As Double, PartTotal As Double
        Dim skipLayerYield As Double, TotalPTR As Double
        Dim A1 As Double, IntersectX As Double
        Dim SoilCode_F_C As Double, SoilCode_F_Su As Double, SoilCode_F_Fr As Double
        Dim SoilLineIndex As Integer
        Dim SearchLayer As Integer = 1
        Dim FOS As Double
        Dim fr As Double

        Dim BL1YPtA As Double, BL2YPtA As Double

        Dim D_ActiveProportion As Double

        Dim Ka0 As Double, PA As Double, Phi2 As Double, Coh2 As Double, EffectivePhi As Double
        Dim BL1Y As Double, BL1X2 As Double, BL1X As Double, BL2Y As Double, BL2X As Double, BL2X2 As Double

        ' Bol_L starts as a copy of MyB1 and is the fallback boring for the left-side passes; its
        ' layer 1 supplies the soil when no layer position is found.
        TestBoring.CopyTo(Bol_L, False, False)

        Dim CU_PC As Double
        Dim DN_PC As Double
        Dim Bflip As Integer

        Dim UP_in As Double
        Dim DN_IN As Double
        Dim m As Double

        Dim shift As Double
        Dim y0 As Double
        Dim c0 As Double
        Dim x0 As Double

        Dim Zb As Double
        Dim shift_Old As Double
        Dim Change As Double
        Dim thick As Double
        Dim d As Double
        Dim Su1 As Double
        Dim Su2 As Double
        Dim LayersToSkip As Double
        Dim P1 As Double
        Dim Zb2 As Double


        Dim ii1 As Integer
        Dim j1 As Integer, count As Integer


        SoilCode_F_C = 1.0
        SoilCode_F_Su = 1.0
        SoilCode_F_Fr = 1.0

        Dim LiY_PT As Double, LI_Y_Old As Double
        Dim LJ_Y_PT As Double, LJ_Y_OLD As Double
        Dim RiY_PT As Double, RI_Y_OLD As Double
        Dim RJ_Y_PT As Double, RJ_Y_OLD As Double

        Dim ConvC As Double = 1.0 / DS.ProjectInfo.ConvC 'tnf/kcf  1000 lb/ton 144 sqin/sqft
        Dim ConvK As Double = Math.Pow(DS.ProjectInfo.ConvLD, 2) ' 144 sqin/sqft

        SearchLayer = 1

        Dim ZeroSurface As New Boring(False)

        Dim Undrained_Test As Boolean


        ' Left J springs: the soil is sampled at the wall's left limit for each node elevation.
        For i = 0 To MyW.Nd

            Find_RT_Xlimits_AtEL(R, MyW.EL(i), BL1X, BL2X)
            ' Shifting 0.01 to the left samples the soil just outside the wall, so the wall's own
            ' region is not picked up.
            BL1X = BL1X - 0.01

            ' ZeroSurface is rebuilt from LayerLines(0) at this x for every node, so its layer
            ' list belongs to this node only.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL1X, DS, ZeroSurface, MySoils, P3)
            ' The layer is looked up once, using stage 0, and the same layer position is then used
            ' for every stage of this node. LayerP is a position in ZeroSurface's layer list, not
            ' an index into MySoils.
            SearchLayer = ModMain.LayerAt_XYZ(BL1X, BL1X, MyW.EL(i), MyST(0), ZeroSurface, Winst, DS, False, MySoils, P3)

            LayerP = SearchLayer

            For j = 0 To nSteps

                ' A negative result means no layer was found. Bol_L's first layer is then used and
                ' LayerP is set to 1, so later stages of this node read ZeroSurface layer 1.
                If LayerP < 0 Then
                    SearchLayer = Bol_L.MyLayers(1).LayerIndx

                    LayerP = 1

                Else

                    ' The layer's LayerIndx turns the layer position into the soil index used with
                    ' MySoils; SpLJ stores both values.
                    SearchLayer = ZeroSurface.MyLayers(LayerP).LayerIndx

                End If


                ' InitialUndrained is only written for cohesionless soils, so other soils keep
                ' whatever value the J array already holds.
                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then

                    MyW.SpLJ(i).InitialUndrained(j) = MySoils(SearchLayer).IsUndrained

                Else

                End If
                MyW.SpLJ(i).SoilIndex(j) = SearchLayer
                MyW.SpLJ(i).LayerIndex(j) = LayerP

                ' The factors are reset every stage, so a soil code applied in one stage does not
                ' carry into a later stage that uses none.
                SoilCode_F_C = 1.0
                SoilCode_F_Su = 1.0
                SoilCode_F_Fr = 1.0

                c = MySoils(SearchLayer).c / ConvC

                ' A stage's own soil code is used only when the stage enables codes, the soil
                ' takes part in variation and multiple codes are off. With multiple codes on, the
                ' first case of UserSoilCode1 is used instead. Otherwise all factors stay 1 and
                ' friction is unfactored.
                If (MyST(j).SoilCode_Use And MySoils(SearchLayer).UseInVariation And Not MyST(j).UseMultipleCodes) Then
                    SoilCode_F_Su = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Su
                    SoilCode_F_C = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_C
                    SoilCode_F_Fr = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Fr

                    ' Friction is factored on its tangent, then converted back to radians. For
                    ' example, 30 degrees with F_Fr 1.25 gives tan 0.5774 / 1.25 = 0.4619, atan =
                    ' 24.79 degrees, which is about 0.4327 rad.
                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                ElseIf (MySoils(SearchLayer).UseInVariation And MyST(j).UseMultipleCodes) Then

                    SoilCode_F_Su = UserSoilCode1.S(0).F_Su
                    SoilCode_F_C = UserSoilCode1.S(0).F_C
                    SoilCode_F_Fr = UserSoilCode1.S(0).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                Else
                    fr = MySoils(SearchLayer).FR * Math.PI / 180.0
                    c = MySoils(SearchLayer).c / ConvC 'tonf/kcf  1000 lb/ton 144 sqin/sqft
                End If

                ' The stage's UndrainedAnalysis mode changes strengths only for cohesionless
                ' soils. Mode 0 factors c by F_C. Mode 1 makes every such soil undrained with fr 0
                ' and c from Su / F_Su. Mode 2 does the same only for soils flagged IsUndrained,
                ' leaving their unfactored c otherwise. Mode 3 keeps the undrained friction FRu
                ' factored by F_Su and uses c from Su. Any other mode value leaves fr and c as set
                ' above.
                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then
                    MyW.SpLJ(i).SoilType(j) = SoilType.cohesionless

                    Select Case MyST(j).UndrainedAnalysis
                        Case 0

                            c = c / SoilCode_F_C

                        Case 1
                            fr = 0.0
                            ' ConvC holds the reciprocal of DS.ProjectInfo.ConvC, so dividing by
                            ' ConvC here multiplies Su by the project factor. For example, Su 2
                            ' with F_Su 1.5 gives 1.333 before that scaling.
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)

                        Case 2
                            If (MySoils(SearchLayer).IsUndrained) Then
                                c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)
                                fr = 0.0
                            End If

                        Case 3
                            fr = Math.Atan(Math.Tan(Soils(SearchLayer).FRu * Math.PI / 180.0) / SoilCode_F_Su)
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)
                    End Select

                Else
                    ' Soils that are not cohesionless always take drained cohesion divided by F_C,
                    ' whatever the stage's undrained mode.
                    c = c / SoilCode_F_C
                End If

                MyW.SpLJ(i).Fr(j) = fr
                MyW.SpLJ(i).c(j) = c

                MyW.SpLJ(i).SoilIndex(j) = SearchLayer

                ' Unit weights are scaled by the project factor the same way as cohesion.
                MyW.SpLJ(i).gT(j) = MySoils(SearchLayer).gt / ConvC
                MyW.SpLJ(i).gD(j) = MySoils(SearchLayer).gd / ConvC
                ' e50 is divided by 100, so an input of 0.5 is stored as 0.005.
                MyW.SpLJ(i).e50(j) = MySoils(SearchLayer).e50 / 100.0
                ' k is scaled by the project factor and by ConvLD squared; the soil-code factors
                ' are not applied to k.
                MyW.SpLJ(i).k(j) = MySoils(SearchLayer).kReese / ConvC * ConvK
                ' Ko comes from the boring layer at this node, while Kx comes from the soil
                ' record.
                MyW.SpLJ(i).Ko(j) = ZeroSurface.MyLayers(LayerP).Ko
                MyW.SpLJ(i).Kx(j) = MySoils(SearchLayer).Kz
            Next

            ' OCR is taken from the layer at the node's elevation and stored only in stage slot 0;
            ' a layer index that is not found falls back to layer 1.
            LayerIndex = ZeroSurface.LayerIndexAtEL(MyW.EL(i))
            If LayerIndex < 0 Then LayerIndex = 1
            MyW.SpLJ(i).OCR(0) = ZeroSurface.MyLayers(LayerIndex).OCR
            ' fDM7 and the Poisson ratio use the soil index left by the last stage of the loop
            ' above.
            MyW.SpLJ(i).fDM7 = MySoils(SearchLayer).f
            MyW.nPoissonJ(i) = MySoils(SearchLayer).v


        Next

        SearchLayer = 1

        For i = 0 To MyW.Nd


            Find_RT_Xlimits_AtEL(R, MyW.EL(i), BL1X, BL2X)
            BL1X = BL1X - 0.01

            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL1X, DS, ZeroSurface, MySoils, P3)
            SearchLayer = ModMain.LayerAt_XYZ(BL1X, BL1X, MyW.EL(i), MyST(0), ZeroSurface, Winst, DS, False, Soils, P3)

            LayerP = SearchLayer
            If LayerP < 0 Then LayerP = 1

            For j = 0 To nSteps

                If LayerP < 0 Then
                    SearchLayer = Bol_L.MyLayers(1).LayerIndx

                Else
                    SearchLayer = ZeroSurface.MyLayers(LayerP).LayerIndx
                End If

                MyW.SpLI(i).SoilIndex(j) = SearchLayer
                MyW.SpLI(i).LayerIndex(j) = LayerP

                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then
                    MyW.SpLI(i).InitialUndrained(j) = MySoils(SearchLayer).IsUndrained
                Else
                    MyW.SpLI(i).InitialUndrained(j) = False
                End If

                SoilCode_F_C = 1.0
                SoilCode_F_Su = 1.0
                SoilCode_F_Fr = 1.0

                c = MySoils(SearchLayer).c / ConvC

                If (MyST(j).SoilCode_Use And MySoils(SearchLayer).UseInVariation And Not MyST(j).UseMultipleCodes) Then
                    SoilCode_F_Su = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Su
                    SoilCode_F_C = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_C
                    SoilCode_F_Fr = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                ElseIf (MySoils(SearchLayer).UseInVariation And MyST(j).UseMultipleCodes) Then

                    SoilCode_F_Su = UserSoilCode1.S(0).F_Su
                    SoilCode_F_C = UserSoilCode1.S(0).F_C
                    SoilCode_F_Fr = UserSoilCode1.S(0).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)


                Else

                    fr = MySoils(SearchLayer).FR * Math.PI / 180.0
                    c = MySoils(SearchLayer).c / ConvC

                End If

                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then

                    MyW.SpLI(i).SoilType(j) = SoilType.cohesionless

                    Select Case MyST(j).UndrainedAnalysis


                        Case 0

                            c = c / SoilCode_F_C

                        Case 1
                            fr = 0.0
                            c = MySoils(SearchLayer).Su / (ConvC * SoilCode_F_Su)

                        Case 2
                            If (MySoils(SearchLayer).IsUndrained) Then
                                c = MySoils(SearchLayer).Su / (ConvC * SoilCode_F_Su)
                                fr = 0.0
                            End If

                        Case 3

                            fr = Math.Atan(Math.Tan(Soils(SearchLayer).FRu * Math.PI / 180.0) / SoilCode_F_Su)
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)

                    End Select

                Else

                    c = c / SoilCode_F_C

                End If


                MyW.SpLI(i).Fr(j) = fr
                MyW.SpLI(i).c(j) = c

                MyW.SpLI(i).SoilIndex(j) = SearchLayer

                MyW.SpLI(i).gT(j) = MySoils(SearchLayer).gt / ConvC
                MyW.SpLI(i).gD(j) = MySoils(SearchLayer).gd / ConvC
                MyW.SpLI(i).e50(j) = MySoils(SearchLayer).e50 / 100.0
                MyW.SpLI(i).k(j) = MySoils(SearchLayer).kReese / ConvC * ConvK
                MyW.SpLI(i).Ko(j) = ZeroSurface.MyLayers(LayerP).Ko
                MyW.SpLI(i).Kx(j) = MySoils(SearchLayer).Kz

            Next


            ' ZeroSurface is rebuilt at the same x before the OCR lookup, so the lookup reads this
            ' node's boring.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL1X, DS, ZeroSurface, MySoils, P3)
            LayerIndex = ZeroSurface.LayerIndexAtEL(MyW.EL(i))
            If LayerIndex < 0 Then LayerIndex = 1
            MyW.SpLI(i).OCR(0) = ZeroSurface.MyLayers(LayerIndex).OCR
            MyW.SpLI(i).fDM7 = MySoils(SearchLayer).f


        Next


        ' Bol_L is rebuilt from the layer line at the x of stage 0's first right-surface point and
        ' becomes the fallback boring for the right-side passes.
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST(0).SurfaceR(0).x, DS, Bol_L, MySoils, P3)

        NL = Bol_L.Nlayers

        SearchLayer = 1

        ' Right J springs: the soil is sampled just to the right of the wall limit for each node
        ' elevation.
        For i = 0 To MyW.Nd


            Find_RT_Xlimits_AtEL(R, MyW.EL(i), BL2X, BL2X)

            ' Adding 0.01 moves the sample point just right of the limit, so the wall's own region
            ' is not picked up.
            BL2X = BL2X + 0.01


            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL2X, DS, ZeroSurface, MySoils, P3)
            SearchLayer = ModMain.LayerAt_XYZ(BL2X, BL2X, MyW.EL(i), MyST(0), ZeroSurface, Winst, DS, False, Soils, P3)

            LayerP = SearchLayer
            If LayerP < 0 Then LayerP = 1

            For j = 0 To nSteps

                ' These passes test SearchLayer rather than LayerP. A failed lookup uses Bol_L's
                ' first layer in the first stage; later stages then read ZeroSurface layer 1
                ' through the clamped LayerP.
                If SearchLayer < 0 Then
                    SearchLayer = Bol_L.MyLayers(1).LayerIndx

                Else

                    SearchLayer = ZeroSurface.MyLayers(LayerP).LayerIndx
                End If

                ' This second check catches a layer whose LayerIndx is negative, so MySoils is
                ' never indexed with a negative value.
                If SearchLayer < 0 Then
                    SearchLayer = Bol_L.MyLayers(1).LayerIndx
                End If


                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then

                    MyW.SpRJ(i).InitialUndrained(j) = MySoils(SearchLayer).IsUndrained

                Else

                End If

                MyW.SpRJ(i).SoilIndex(j) = SearchLayer
                MyW.SpRJ(i).LayerIndex(j) = LayerP

                SoilCode_F_C = 1.0
                SoilCode_F_Su = 1.0
                SoilCode_F_Fr = 1.0

                c = MySoils(SearchLayer).c / ConvC

                If (MyST(j).SoilCode_Use And MySoils(SearchLayer).UseInVariation And Not MyST(j).UseMultipleCodes) Then
                    SoilCode_F_Su = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Su
                    SoilCode_F_C = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_C
                    SoilCode_F_Fr = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                ElseIf (MySoils(SearchLayer).UseInVariation And MyST(j).UseMultipleCodes) Then

                    SoilCode_F_Su = UserSoilCode1.S(0).F_Su
                    SoilCode_F_C = UserSoilCode1.S(0).F_C
                    SoilCode_F_Fr = UserSoilCode1.S(0).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                Else

                    fr = MySoils(SearchLayer).FR * Math.PI / 180.0
                    c = MySoils(SearchLayer).c / ConvC

                End If

                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then

                    MyW.SpRJ(i).SoilType(j) = SoilType.cohesionless

                    Select Case MyST(j).UndrainedAnalysis

                        Case 0


                            c = c / SoilCode_F_C

                        Case 1
                            fr = 0.0
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)

                        Case 2
                            If (MySoils(SearchLayer).IsUndrained) Then
                                c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)
                                fr = 0.0
                            End If

                        Case 3

                            fr = Math.Atan(Math.Tan(Soils(SearchLayer).FRu * Math.PI / 180.0) / SoilCode_F_Su)
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)

                    End Select

                Else

                    c = c / SoilCode_F_C

                End If

                MyW.SpRJ(i).Fr(j) = fr
                MyW.SpRJ(i).c(j) = c

                MyW.SpRJ(i).SoilIndex(j) = SearchLayer

                MyW.SpRJ(i).gT(j) = MySoils(SearchLayer).gt / ConvC
                MyW.SpRJ(i).gD(j) = MySoils(SearchLayer).gd / ConvC
                MyW.SpRJ(i).e50(j) = MySoils(SearchLayer).e50 / 100.0
                MyW.SpRJ(i).k(j) = MySoils(SearchLayer).kReese / ConvC * ConvK
                MyW.SpRJ(i).Ko(j) = ZeroSurface.MyLayers(LayerP).Ko
                MyW.SpRJ(i).Kx(j) = MySoils(SearchLayer).Kz

            Next

            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL2X, DS, ZeroSurface, MySoils, P3)
            LayerIndex = ZeroSurface.LayerIndexAtEL(MyW.EL(i))
            If LayerIndex < 0 Then LayerIndex = 1
            MyW.SpRJ(i).OCR(0) = ZeroSurface.MyLayers(LayerIndex).OCR
            MyW.SpRJ(i).fDM7 = MySoils(SearchLayer).f
            ' nPoissonJ was already written in the left J pass; because this pass runs later, the
            ' right-side value is the one that remains.
            MyW.nPoissonJ(i) = MySoils(SearchLayer).v

        Next


        SearchLayer = 1

        For i = 0 To MyW.Nd

            Find_RT_Xlimits_AtEL(R, MyW.EL(i), BL2X, BL2X)

            BL2X = BL2X + 0.01

            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, BL2X, DS, ZeroSurface, MySoils, P3)
            SearchLayer = ModMain.LayerAt_XYZ(BL2X, BL2X, MyW.EL(i), MyST(0), ZeroSurface, Winst, DS, False, Soils, P3)

            LayerP = SearchLayer
            If LayerP < 0 Then LayerP = 1

            For j = 0 To nSteps

                If SearchLayer < 0 Then
                    SearchLayer = Bol_L.MyLayers(1).LayerIndx
                Else
                    SearchLayer = ZeroSurface.MyLayers(LayerP).LayerIndx
                End If

                MyW.SpRI(i).SoilIndex(j) = SearchLayer
                MyW.SpRI(i).LayerIndex(j) = LayerP


                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then
                    MyW.SpRI(i).InitialUndrained(j) = MySoils(SearchLayer).IsUndrained
                Else
                    MyW.SpRI(i).InitialUndrained(j) = False
                End If


                SoilCode_F_C = 1.0
                SoilCode_F_Su = 1.0
                SoilCode_F_Fr = 1.0

                c = MySoils(SearchLayer).c / ConvC

                If (MyST(j).SoilCode_Use And MySoils(SearchLayer).UseInVariation And Not MyST(j).UseMultipleCodes) Then
                    SoilCode_F_Su = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Su
                    SoilCode_F_C = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_C
                    SoilCode_F_Fr = SoilCodes(MyST(j).SoilCode_Index).S(MyST(j).SoilCode_Case).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                ElseIf (MySoils(SearchLayer).UseInVariation And MyST(j).UseMultipleCodes) Then

                    SoilCode_F_Su = UserSoilCode1.S(0).F_Su
                    SoilCode_F_C = UserSoilCode1.S(0).F_C
                    SoilCode_F_Fr = UserSoilCode1.S(0).F_Fr

                    fr = Math.Atan(Math.Tan(Soils(SearchLayer).FR * Math.PI / 180.0) / SoilCode_F_Fr)

                Else

                    fr = MySoils(SearchLayer).FR * Math.PI / 180.0
                    c = MySoils(SearchLayer).c / ConvC

                End If


                If (MySoils(SearchLayer).SoilType = SoilType.cohesionless) Then

                    MyW.SpLI(i).SoilType(j) = SoilType.cohesionless
                    MyW.SpRI(i).SoilType(j) = SoilType.cohesionless

                    Select Case MyST(j).UndrainedAnalysis


                        Case 0
                            c = c / SoilCode_F_C

                        Case 1
                            fr = 0.0
                            c = MySoils(SearchLayer).Su / (ConvC * SoilCode_F_Su)

                        Case 2
                            If (MySoils(SearchLayer).IsUndrained) Then
                                c = MySoils(SearchLayer).Su / (ConvC * SoilCode_F_Su)
                                fr = 0.0
                            End If

                        Case 3

                            fr = Math.Atan(Math.Tan(Soils(SearchLayer).FRu * Math.PI / 180.0) / SoilCode_F_Su)
                            c = MySoils(SearchLayer).Su / (SoilCode_F_Su * ConvC)
                    End Select

                Else

                    c = c / SoilCode_F_C

                End If

                MyW.SpRI(i).Fr(j) = fr
                MyW.SpRI(i).c(j) = c

                MyW.SpRI(i).SoilIndex(j) = SearchLayer
                MyW.SpRI(i).gT(j) = MySoils(SearchLayer).gt / ConvC
                MyW.SpRI(i).gD(j) = MySoils(SearchLayer).gd / ConvC
                MyW.SpRI(i).e50(j) = MySoils(SearchLayer).e50 / 100.0
                MyW.SpRI(i).k(j) = MySoils(SearchLayer).kReese / ConvC * ConvK

                MyW.SpRI(i).Ko(j) = ZeroSurface.MyLayers(LayerP).Ko
                MyW.SpRI(i).Kx(j) = MySoils(SearchLayer).Kz

            Next


            LayerIndex = ZeroSurface.LayerIndexAtEL(MyW.EL(i))
            If LayerIndex < 0 Then LayerIndex = 1
            MyW.SpRI(i).OCR(0) = ZeroSurface.MyLayers(LayerIndex).OCR
            MyW.SpRI(i).fDM7 = MySoils(SearchLayer).f
            ' nPoissonI is written only in this pass.
            MyW.nPoissonI(i) = MySoils(SearchLayer).v

        Next


        ' Per-stage pass: uses the stage geometry and water levels to decide which springs act and
        ' which are below water.
        For j = 0 To nSteps


            ' The left ground level is the last point of SurfaceL, and the right ground level is
            ' the first point of SurfaceR.
            LayerA = MyST(j).SurfaceL.GetUpperBound(0)
            LayerP = 0

            ' The left side uses the water level Z and the right side uses Zexc. A custom water
            ' surface replaces both: it is read at the wall x and at the first right-surface x.
            ZWiP = MyST(j).Water.Z
            ZWxP = MyST(j).Water.Zexc

            If (MyST(j).Water.UseCustomSurface) Then
                ZWiP = MyST(j).Water.CustomSurface.Y_Surface(MyW.x)
                ZWxP = MyST(j).Water.CustomSurface.Y_Surface(MyST(j).SurfaceR(0).x)
            End If


            For i = 0 To MyW.Nd

                ' Only when CheckActivationsB is set: springs below the ground level are active,
                ' and springs above it are inactive. A node exactly at the ground level keeps only
                ' its J spring active. When the flag is off, the IsActive values are left as they
                ' were.
                If (CheckActivationsB) Then
                    If (MyW.EL(i) < MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = True
                        MyW.SpLJ(i).IsActive(j) = True
                    End If

                    If (MyW.EL(i) > MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = False
                    End If


                    If (MyW.EL(i) = MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = True
                    End If


                    If (MyW.EL(i) < MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = True
                        MyW.SpRJ(i).IsActive(j) = True
                    End If

                    If (MyW.EL(i) > MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = False
                    End If


                    If (MyW.EL(i) = MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = True
                    End If
                End If


                ' The submerged flags are cleared first, so each stage is decided only by its own
                ' water level. The test is strict, so a node exactly at the water level counts as
                ' dry.
                MyW.SpLI(i).IsSubmerged(j) = False
                MyW.SpLJ(i).IsSubmerged(j) = False

                If (MyW.EL(i) < ZWiP) Then
                    MyW.SpLI(i).IsSubmerged(j) = True
                    MyW.SpLJ(i).IsSubmerged(j) = True
                End If

                MyW.SpRI(i).IsSubmerged(j) = False
                MyW.SpRJ(i).IsSubmerged(j) = False

                If (MyW.EL(i) < ZWxP) Then
                    MyW.SpRI(i).IsSubmerged(j) = True
                    MyW.SpRJ(i).IsSubmerged(j) = True
                End If

            Next

            ' Any exception from the wall-element step is ignored, so the spring setup still
            ' finishes when no wall elements are defined.
            Try


                If Not DS.WallElements Is Nothing Then

                    ' This runs after the activation flags for stage j have been set, so it acts
                    ' on this stage's flags.
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(j, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))

                End If


            Catch ex As Exception

                ' if wall elements are undefinaed during staging or when only doing wall back calcs

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Soil-zone version: for each stage, a copy of MyB1 is adjusted for the design section's soil
    ''' zones, and the side routines fill the spring sets from it. The left side is evaluated at the
    ''' wall instance's X and the right side at the stage's first right-surface x. The closing stage
    ''' pass is the same as in the gravity-wall routine.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengths_BASE_WithSoilZones(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil)


        Dim i As Integer, n As Integer, j As Integer, z As Integer, NL As Integer
        Dim k As Integer = 1


        Dim LayerA As Integer, LayerP As Integer, SoilIndxP As Integer, SoilIndxA As Integer

        Dim SoilFound As Boolean

        Dim Zi As Double, ZWi As Double, ZWx As Double, xP As Double
        Dim NumA As Integer, NumAA As Integer


        Dim SoilCode_F_C As Double, SoilCode_F_Su As Double, SoilCode_F_Fr As Double
        Dim SearchLayer As Integer

        NumA = MyST.Count - 1

        SoilCode_F_Su = 1.0
        SoilCode_F_Fr = 1.0
        SoilCode_F_C = 1.0


        Dim Ka0 As Double, PA As Double, Phi2 As Double, Coh2 As Double

        Dim Kp_Zone As Double, Kp_FR_Zone As Double, Kp_SU_Zone As Double


        Dim TempBoring As New Boring(False)

        ' TempBoring gets its own copy of the layers, so the zone adjustment never changes MyB1.
        MyB1.CopyTo(TempBoring, False, False)

        SoilZone.AdjustBoringForZones(TempBoring, 0, Winst.X, MySoils, DS.SoilZones)


        Dim ConvC As Double = 1.0 / DS.ProjectInfo.ConvC 'tnf/kcf  1000 lb/ton 144 sqin/sqft
        Dim ConvK As Double = Math.Pow(DS.ProjectInfo.ConvLD, 2) ' 144 sqin/sqft


        Dim ffr As Double
        Dim d As Double
        Dim c As Double
        Dim LocalMin As Double
        Dim elDIF As Double

        Dim CU_PC As Double
        Dim DN_PC As Double
        Dim Bflip As Integer


        For j = 0 To NumA

            ' MyB1 is copied again before every stage, so each stage's zone adjustment starts from
            ' the unadjusted boring instead of the previous stage's result.
            MyB1.CopyTo(TempBoring, False, False)
            SoilZone.AdjustBoringForZones(TempBoring, j, Winst.X, MySoils, DS.SoilZones)

            NL = TempBoring.Nlayers

            ' The left springs for stage j come from the boring adjusted at the wall instance's X.
            SetLeftSideSprings(TempBoring, j, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)

        Next

        For j = 0 To NumA

            MyB1.CopyTo(TempBoring, False, False)
            ' On the right, the zone adjustment uses the stage's first right-surface x, which can
            ' differ from one stage to the next.
            SoilZone.AdjustBoringForZones(TempBoring, j, MyST(j).SurfaceR(0).x, MySoils, DS.SoilZones)


            SetRightSideSprings(TempBoring, j, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)

        Next


        ' Same activation, submergence and wall-top pass as in the gravity-wall routine: strict
        ' comparisons, the tie at ground level keeping only J active, Z on the left and Zexc on
        ' the right.
        For j = 0 To NumA

            LayerA = MyST(j).SurfaceL.GetUpperBound(0)
            LayerP = 0

            ZWi = MyST(j).Water.Z
            ZWx = MyST(j).Water.Zexc

            If (MyST(j).Water.UseCustomSurface) Then
                ZWi = MyST(j).Water.CustomSurface.Y_Surface(MyW.x)
                ZWx = MyST(j).Water.CustomSurface.Y_Surface(MyST(j).SurfaceR(0).x)
            End If


            For i = 0 To MyW.Nd

                If (CheckActivationsB) Then
                    If (MyW.EL(i) < MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = True
                        MyW.SpLJ(i).IsActive(j) = True
                    End If

                    If (MyW.EL(i) > MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = False
                    End If


                    If (MyW.EL(i) = MyST(j).SurfaceL(LayerA).y) Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = True
                    End If


                    If (MyW.EL(i) < MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = True
                        MyW.SpRJ(i).IsActive(j) = True
                    End If

                    If (MyW.EL(i) > MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = False
                    End If


                    If (MyW.EL(i) = MyST(j).SurfaceR(LayerP).y) Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = True
                    End If
                End If


                MyW.SpLI(i).IsSubmerged(j) = False
                MyW.SpLJ(i).IsSubmerged(j) = False

                If (MyW.EL(i) < ZWi) Then
                    MyW.SpLI(i).IsSubmerged(j) = True
                    MyW.SpLJ(i).IsSubmerged(j) = True
                End If

                MyW.SpRI(i).IsSubmerged(j) = False
                MyW.SpRJ(i).IsSubmerged(j) = False

                If (MyW.EL(i) < ZWx) Then
                    MyW.SpRI(i).IsSubmerged(j) = True
                    MyW.SpRJ(i).IsSubmerged(j) = True
                End If


            Next

            ' Exceptions from the wall-element step are ignored here as well, so setup finishes
            ' when wall elements are missing.
            Try


                If Not DS.WallElements Is Nothing Then

                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(j, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))

                End If


            Catch ex As Exception

                ' if wall elements are undefinaed during staging or when only doing wall back calcs

            End Try

        Next


    End Sub

End Module
