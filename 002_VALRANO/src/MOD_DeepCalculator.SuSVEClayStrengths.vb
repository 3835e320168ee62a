Imports VALRANO.MOD_StageClass
Imports VALRANO.ModMain
Imports VALRANO.MODsoils
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MODgeometricShapes
Imports VALRANO.MOD_ImportCPT
Imports VALRANO.MOD_SoilCodes
Imports System.Math
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_Soil_Equations
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MODwater
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Visits every wall element and passes each spring active in stage MyN to
    ''' Setup_SoilSpringStrengthCPT. Left springs get columns of SvL and right springs get columns
    ''' of SvR: column 0 goes in as MySVE and column MyN as MySVEcurrent.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCPTbase(ByRef MyW As WallResults, _
                                                ByRef MyCPT As CPTlog, _
                                                ByRef SL_EQ As Soil_Equations, _
                                                ByRef IsRad As Boolean, _
                                                ByRef MyI As ProjectInformation, _
                                                ByRef tempUserCode As General_SoilCode, _
                                                ByRef MyN As Integer, _
                                                ByRef YgroundInit As Double, _
                                                ByRef MySoils() As Soil, _
                                                ByRef MyST As Stage)

        Dim iEl As Integer

        ' The element count comes from EL, so the four spring arrays must have at least as many
        ' entries as EL.
        For iEl = 0 To MyW.EL.GetUpperBound(0)
            If (MyW.SpLI(iEl).IsActive(MyN)) Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.EL(iEl), MyW.SpLI(iEl), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(iEl, 0), IsRad, MyI, MyW.SvL(iEl, MyN), MySoils, MyST)
            End If
            If (MyW.SpLJ(iEl).IsActive(MyN)) Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.EL(iEl), MyW.SpLJ(iEl), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(iEl, 0), IsRad, MyI, MyW.SvL(iEl, MyN), MySoils, MyST)
            End If
            If (MyW.SpRI(iEl).IsActive(MyN)) Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.EL(iEl), MyW.SpRI(iEl), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(iEl, 0), IsRad, MyI, MyW.SvR(iEl, MyN), MySoils, MyST)
            End If
            If (MyW.SpRJ(iEl).IsActive(MyN)) Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.EL(iEl), MyW.SpRJ(iEl), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(iEl, 0), IsRad, MyI, MyW.SvR(iEl, MyN), MySoils, MyST)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Rewrites MySP.Fr and MySP.c for stage MyN from the CPT sample at the spring's depth. The
    ''' spring is left untouched when no sample is found or the sample's SBTn is below 1.
    ''' </summary>
    Public Sub Setup_SoilSpringStrengthCPT(ByRef YgroundInit As Double, _
                                           ByRef MyEL As Double, _
                                           ByRef MySP As SoilSpring, _
                                           ByRef MyCPT As CPTlog, _
                                           ByRef MyN As Integer, _
                                           ByRef SL_EQ As Soil_Equations, _
                                           ByRef tempUserCode As General_SoilCode, _
                                           ByRef MySVE As Double, _
                                           ByRef IsRAD As Boolean, _
                                           ByRef MyI As ProjectInformation, _
                                           ByRef MySVEcurrent As Double, _
                                           ByRef MySoils() As Soil, _
                                           ByRef MyST As Stage)

        Dim TempZ As Double
        Dim idx As Integer

        ' Depth is measured down from the initial ground level, e.g. ground 10.0 and element
        ' elevation 4.0 give TempZ = 6.0.
        TempZ = YgroundInit - MyEL

        idx = MyCPT.FindIndexAtDepth(TempZ)
        If idx >= 0 Then
            If MyCPT.Samples(idx).SBTn >= 1 Then
                Dim TempSoil As New Soil
                ' Works on a copy of the spring's soil, so the shared MySoils entry is not changed
                ' by the CPT adjustment.
                MySoils(MySP.SoilIndex(MyN)).CopyTo(TempSoil, False)

                TempSoil.FR = MySP.Fr(MyN)
                ' The spring holds the angle in radians; when IsRAD is False the soil copy is
                ' given degrees before the adjustment, and the result is converted back just
                ' below.
                If IsRAD = False Then TempSoil.FR *= (180 / PI)
                TempSoil.c = MySP.c(MyN)
                TempSoil.Su = MySP.c(MyN)

                ' The adjustment may rely on the soil-equation estimators for E and Ko/OCR passed
                ' in here.
                MyCPT.AdjustSoilAtDepth(TempSoil, TempZ, MyI, IsRAD, SL_EQ.EstimateE_FromSPT, SL_EQ.EstimateKoOCR_FromSPT)

                MySP.Fr(MyN) = TempSoil.FR
                If IsRAD = False Then MySP.Fr(MyN) *= (PI / 180)

                ' Factors the friction angle on its tangent; a factor of 1 or one not above 0
                ' leaves it unchanged. Example: 30° with F_Fr = 1.25 gives atan(0.5774 / 1.25) =
                ' atan(0.4619) ≈ 24.8°.
                If tempUserCode.S(0).F_Fr <> 1 And tempUserCode.S(0).F_Fr > 0 Then
                    MySP.Fr(MyN) = (Atan(Tan(MySP.Fr(MyN)) / tempUserCode.S(0).F_Fr)) * 1
                End If

                ' Cohesion is taken from the adjusted soil only for clay in an undrained stage; in
                ' every other case the spring keeps its existing c before the factor is applied.
                If TempSoil.SoilType = 1 Then
                    ' Undrained clay is treated as purely cohesive: no friction, strength equal to
                    ' the CPT-adjusted Su.
                    If MyST.UndrainedAnalysis > 0 Then
                        MySP.Fr(MyN) = 0
                        MySP.c(MyN) = TempSoil.Su
                    End If
                    ' Clay is divided by the Su factor even when the stage is drained, e.g. c = 40
                    ' with F_Su = 1.25 becomes 32.
                    If tempUserCode.S(0).F_Su <> 1 Then
                        MySP.c(MyN) = MySP.c(MyN) * (1 / tempUserCode.S(0).F_Su)
                    End If
                Else
                    ' Non-clay soils use the cohesion factor instead of the Su factor.
                    If tempUserCode.S(0).F_C <> 1 Then
                        MySP.c(MyN) = MySP.c(MyN) * (1 / tempUserCode.S(0).F_C)
                    End If
                End If

            End If
        End If


    End Sub


    ''' <summary>
    ''' Copies SoilType from the soil table onto each spring for stages 0 to nST inclusive, using
    ''' the soil index the spring holds for that stage.
    ''' </summary>
    Public Sub SetUp_SoilSpringSoilTypes(ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef nST As Integer)
        Dim Stage As Integer
        Dim iEl As Integer

        For Stage = 0 To nST
            ' The bound of SpLI is used for all four spring arrays, so they are expected to be the
            ' same length.
            For iEl = 0 To MyW.SpLI.GetUpperBound(0)
                MyW.SpLI(iEl).SoilType(Stage) = MySoils(MyW.SpLI(iEl).SoilIndex(Stage)).SoilType
                MyW.SpLJ(iEl).SoilType(Stage) = MySoils(MyW.SpLJ(iEl).SoilIndex(Stage)).SoilType
                MyW.SpRI(iEl).SoilType(Stage) = MySoils(MyW.SpRI(iEl).SoilIndex(Stage)).SoilType
                MyW.SpRJ(iEl).SoilType(Stage) = MySoils(MyW.SpRJ(iEl).SoilIndex(Stage)).SoilType
            Next
        Next


    End Sub

    ''' <summary>
    ''' Runs the single-stage check for each stage, with the stage's list position as its stage
    ''' number.
    ''' </summary>
    Public Sub RecheckSoilSpringAct(ByRef MyW As WallResults, ByRef MyST As List(Of Stage))
        Dim myN As Integer

        For myN = 0 To MyST.Count - 1
            RecheckSoilSpringAct(MyW, MyST(myN), myN)
        Next


    End Sub

    ''' <summary>
    ''' Switches springs on for stage MyN when their element lies below the terrain on their side;
    ''' it only ever sets IsActive to True and never switches a spring off.
    ''' </summary>
    Public Sub RecheckSoilSpringAct(ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyN As Integer)
        Dim iEl As Integer
        ' Any run-time error is skipped and execution carries on with the next statement.
        On Error Resume Next

        Dim TerrainElevationL As Double
        Dim TerrainElevationR As Double

        ' Left terrain height is taken from the last point of SurfaceL and right terrain height
        ' from the first point of SurfaceR.
        TerrainElevationL = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
        TerrainElevationR = MyST.SurfaceR(0).Y

        For iEl = 0 To MyW.SpLI.GetUpperBound(0)
            If MyW.EL(iEl) < TerrainElevationL Then MyW.SpLI(iEl).IsActive(MyN) = True
        Next
        For iEl = 0 To MyW.SpLJ.GetUpperBound(0)
            If MyW.EL(iEl) < TerrainElevationL Then MyW.SpLJ(iEl).IsActive(MyN) = True
        Next
        For iEl = 0 To MyW.SpRI.GetUpperBound(0)
            If MyW.EL(iEl) < TerrainElevationR Then MyW.SpRI(iEl).IsActive(MyN) = True
        Next
        For iEl = 0 To MyW.SpRJ.GetUpperBound(0)
            If MyW.EL(iEl) < TerrainElevationR Then MyW.SpRJ(iEl).IsActive(MyN) = True
        Next


    End Sub


    ''' <summary>
    ''' Recomputes SVE-based clay strengths for every stage except those with UndrainedAnalysis = 3.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengthsAllStages(ByRef MyNo As Integer, _
                                                  ByRef MyW As WallResults, _
                                                  ByRef MySoils() As Soil, _
                                                  ByRef MyST As List(Of Stage), _
                                                  ByRef UserSoilCode1 As General_SoilCode, _
                                                  ByRef OptUpdateSu As Boolean, _
                                                  ByRef MyI As ProjectInformation)
        Dim iStage As Integer

        ' Without the update option every stage reads the vertical stress column MyNo; with it
        ' each stage reads its own column, so strengths follow the stress of that stage.
        If OptUpdateSu = False Then
            For iStage = 0 To MyST.Count - 1
                If Not MyST(iStage).UndrainedAnalysis = 3 Then
                    SetUp_SuSVE_ClayStrengths(iStage, MyNo, MyW, MySoils, MyST(iStage), UserSoilCode1, MyI)
                End If
            Next
        Else
            For iStage = 0 To MyST.Count - 1
                If Not MyST(iStage).UndrainedAnalysis = 3 Then
                    SetUp_SuSVE_ClayStrengths(iStage, iStage, MyW, MySoils, MyST(iStage), UserSoilCode1, MyI)
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Chooses the Su partial factor for the stage, then hands over to the overload that takes the
    ''' factor directly.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, _
                                         ByRef MyNo As Integer, _
                                         ByRef MyW As WallResults, _
                                         ByRef MySoils() As Soil, _
                                         ByRef MyST As Stage, _
                                         ByRef UserSoilCode1 As General_SoilCode, _
                                         ByRef MyI As ProjectInformation)

        Dim LF_Su As Double

        ' A single active soil code reads the factor from the global SoilCodes table at the
        ' stage's code index and case; multiple codes use the first set of the user code; with no
        ' code the factor is 1.
        If MyST.SoilCode_Use And Not MyST.UseMultipleCodes Then
            LF_Su = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
        ElseIf MyST.UseMultipleCodes Then
            LF_Su = UserSoilCode1.S(0).F_Su
        Else
            LF_Su = 1
        End If

        SetUp_SuSVE_ClayStrengths(MyN, MyNo, MyW, MySoils, MyST, LF_Su, MyI)

    End Sub

    ''' <summary>
    ''' Rebuilds the cohesion of all four springs on every element from vertical stress column MyNo
    ''' of SvL or SvR, for stage MyN.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, _
                                         ByRef MyNo As Integer, _
                                         ByRef MyW As WallResults, _
                                         ByRef MySoils() As Soil, _
                                         ByRef MyST As Stage, _
                                         ByRef LF_Su As Double, _
                                         ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim j As Integer

        Dim cT() As Double
        Dim eT() As Double
        Dim TR() As Double

        ' Drained stages (UndrainedAnalysis = 0) are skipped.
        If MyST.UndrainedAnalysis = 0 Then Exit Sub

        ' The work is done only when some soil from index 1 upward is clay with the SVE slope
        ' option on; index 0 is not checked.
        For i = 1 To MySoils.GetUpperBound(0)
            If MySoils(i).SoilType = 1 And MySoils(i).UseClaySVEslope Then GoTo continueCalc
        Next

        Exit Sub

continueCalc:
        j = MyW.EL.GetUpperBound(0)
        ReDim cT(j)
        ReDim eT(j)
        ReDim TR(j)
        For i = 0 To MyW.EL.GetUpperBound(0)
            SetUpClaySoilSpringC_ForSuSVE(MyW.SpLI(i), MyN, LF_Su, MyW.SvL(i, MyNo), MySoils, MyST, MyI)
            SetUpClaySoilSpringC_ForSuSVE(MyW.SpLJ(i), MyN, LF_Su, MyW.SvL(i, MyNo), MySoils, MyST, MyI)

            cT(i) = MyW.SpLJ(i).c(MyN)
            TR(i) = MyW.SvL(i, MyNo)
            eT(i) = MyW.EL(i)

            SetUpClaySoilSpringC_ForSuSVE(MyW.SpRI(i), MyN, LF_Su, MyW.SvR(i, MyNo), MySoils, MyST, MyI)
            SetUpClaySoilSpringC_ForSuSVE(MyW.SpRJ(i), MyN, LF_Su, MyW.SvR(i, MyNo), MySoils, MyST, MyI)
        Next


    End Sub

    ''' <summary>
    ''' Sets one spring's cohesion as (SuStart·ConvC + fClaySVEslope·SVE_0) / Su_LSRF, then clamps
    ''' it to the range 0 to Su / LF_Su · ConvC; only the two Su terms are scaled by ConvC.
    ''' </summary>
    Public Sub SetUpClaySoilSpringC_ForSuSVE(ByRef S As SoilSpring, _
                                             ByRef MyN As Integer, _
                                             ByRef LF_Su As Double, _
                                             ByRef SVE_0 As Double, _
                                             ByRef MySoils() As Soil, _
                                             ByRef MyST As Stage, _
                                             ByRef MyI As ProjectInformation)

        Dim Su_LSRF As Double
        Dim Su_initial As Double
        Dim Su_final As Double

        ' Inactive springs, non-clay soils and clays without the SVE slope option keep their
        ' current cohesion.
        If S.IsActive(MyN) = False Then Exit Sub

        If MySoils(S.SoilIndex(MyN)).SoilType <> 1 Then Exit Sub
        If MySoils(S.SoilIndex(MyN)).UseClaySVEslope = False Then Exit Sub

        ' In mode 2, clays marked as drained are left alone.
        If MyST.UndrainedAnalysis = 2 Then
            If MySoils(S.SoilIndex(MyN)).IsDrained = True Then Exit Sub
        End If

        Su_LSRF = LF_Su

        ' Soils not used in the variation are not divided by the factor on the strength line,
        ' though the cap below still uses LF_Su.
        If MySoils(S.SoilIndex(MyN)).UseInVariation = False Then Su_LSRF = 1

        Su_initial = MySoils(S.SoilIndex(MyN)).SuStart / LF_Su
        ' Upper limit, e.g. Su = 50 with LF_Su = 1.25 gives 40.
        Su_final = MySoils(S.SoilIndex(MyN)).Su / LF_Su

        ' Example with ConvC = 1 and LF_Su = 1.25: SuStart 20, slope 0.25, SVE_0 100 gives (20 +
        ' 25) / 1.25 = 36, below the cap of 40; with SVE_0 = 200 it gives 56 and is cut to 40.
        S.c(MyN) = (MySoils(S.SoilIndex(MyN)).SuStart * MyI.ConvC + MySoils(S.SoilIndex(MyN)).fClaySVEslope * SVE_0) / Su_LSRF

        S.c(MyN) = Min(S.c(MyN), Su_final * MyI.ConvC)
        S.c(MyN) = Max(S.c(MyN), 0)

    End Sub

    ''' <summary>
    ''' Routes the standard-property setup to one of four routines. The choice depends on whether
    ''' layers come from the borehole or from custom layer lines, and on whether the design section
    ''' defines soil zones.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardProperties(ByRef MyB As Boring, _
                                                  ByRef MyW As WallResults, _
                                                  ByRef MyST As List(Of Stage), _
                                                  ByRef MyGWT As GroundWater, _
                                                  ByRef MySoils() As Soil, _
                                                  ByRef DS As DesignSection, _
                                                  ByRef CheckActivationsB As Boolean, _
                                                  ByRef Windex As Integer, _
                                                  ByRef UseCustomLineMode As Boolean, _
                                                  ByRef Winst As WallInstance, _
                                                  ByRef MyScratch As ScratchWriter, _
                                                  ByRef P3 As Project3D_Deep)

        Dim MSG As String

        ' The scratch message is written only when a writer is supplied; P3 is passed only to the
        ' custom-layer-line routines.
        If UseCustomLineMode = False Then
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("10.0.A: Soil spring standard properties for wall " & Windex & " defined from borehole " & MyB.Name)
            If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStandardProp_BASE(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst)
            Else
                SetUp_SoilSpringStandardProp_BASE_WithZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst)
            End If
        Else
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("10.0.B: Soil spring standard properties for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.x)
            If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStandardPropCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3)
            Else
                SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3)
            End If
        End If


    End Sub

End Module
