Imports VALRANO.MOD_DesignSectionClass

' A gravity wall made by the wizard or registered as the wizard does, analysed by Calculate >
' Analyze (the window's CalculateCurrentSection), as a licensed copy with the gravity-wall module.
Public Class GravityWallTests

    ' Calculate > Analyze in the main window, with the gravity-wall and pile-abutment modules on (put back
    ' after); the window's log.
    Friend Shared Function Analyze(ByVal P3 As MOD_3D_Project.Project3D_Deep) As String
        ModMain.Enable_RT_Wall = True : ModMain.Enable_PILE_ABUTMENTS = True
        Try
            Return MainWindowTests.AnalyzeInWindow(P3)
        Finally
            ModMain.Enable_RT_Wall = False : ModMain.Enable_PILE_ABUTMENTS = False
        End Try
    End Function

    ' Section > Wizard..., the problem type tile Tile, wall height Height, OK, Yes (or No) to sizing the
    ' gravity wall and No to the wave and seismic settings; the project.
    Private Shared Function WizardWall(ByVal Tile As Integer, ByVal Yes As Boolean, Optional ByVal Height As String = "4") As MOD_3D_Project.Project3D_Deep
        Dim P3 = TestProjects.SandProject()
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick, Sub()
                                    For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If Not F.Visible OrElse Not F.GetType.Name.Contains("MessageBox") Then Continue For
                                        F.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = If(Yes AndAlso F.Text.EndsWith("size"), "Yes", "No")).PerformClick()
                                        Exit For
                                    Next
                                End Sub
        Answer.Start()
        Try
            FormTests.OnDialog(Of FRM_Wizard)(Sub(W)
                                                  W.GAL_PROB_TYPE.SelectedItem = W.GAL_PROB_TYPE.Items(Tile)
                                                  W.TXT_Hwall.Text = Height
                                                  For Page As Integer = 1 To 20
                                                      If W.DialogResult = DialogResult.None Then W.BTN_Next.PerformClick()
                                                  Next
                                              End Sub, Sub()
                                                           Dim Wiz As New FRM_Wizard(0)
                                                       End Sub)
        Finally
            Answer.Dispose()
        End Try
        Return P3
    End Function

    ' Job: the wizard's "Caisson walls" (tile 14), height 10, sized by Yes, then Analyze. The sized wall is
    ' the sizing's plain section, with no key or slopes left from the default gravity wall (its outline
    ' crossed itself: weight 3252, sliding factor 1.1e16): B 8, toe and heel 1.5, stem 5, weight
    ' (8 x 1.5 + 5 x 8.5) x 24 = 1308 in each of the four stages. Stage 1: earth 183.32 (Coulomb, delta 16,
    ' Ka cos 16 = 0.2674 on 2.5 dry and 7.5 submerged) + water 292.5 - 187.2 + the wizard's mooring load
    ' 80 (0.02 below the top, 9.98 above the base) = 368.62; overturning 6463.6 / (2625.2 + 80 x 9.98)
    ' = 1.888; sliding 1080.05 tan(0.66 x 32) / 368.62 = 1.132.
    <Fact>
    Public Sub WizardCaissonWallIsAnalysedAndItsStabilityShown()
        Dim P3 = WizardWall(14, True, "10")
        Dim Log As String = Analyze(P3)
        Assert.Equal(8.0, P3.DesignSections(0).Staging(0).RT_Wal.B)
        Assert.Equal(4, Split(Log, "  Gravity wall 0: weight 1308 kN/m, ").Length - 1)
        Assert.Contains("  Gravity wall 0: weight 1308 kN/m, driving force 368.62 kN/m, resisting force 0 kN/m, overturning safety factor 1.888, sliding safety factor 1.132, ", Log)
    End Sub

    ' Job: the wizard's block walls. "Slanted segmental block wall" (tile 15) and "Quay wall with slanted
    ' base blocks" (tile 16) sized by Yes: the stack's top lies at the wall top (the block heights summed
    ' from the base missed it by 2e-15, so the top node got no face angle and its NaN thrust ended
    ' Analyze) and its face reaches the wall's X there (each block was moved +Offset from the one below,
    ' away from the fill). Each dug stage drives the stack's retained face, fill 2.5 over water at 0 down
    ' to the base at -17.5, by hand 0.2674 (Coulomb, phi 32, delta 16, horizontal) x (19 x 2.5^2 / 2 +
    ' 19 x 2.5 x 17.5 + 9.6 x 17.5^2 / 2) = 631.3 kN/m (the faces set back right of the wall's X took
    ' the dredged side's ground: 0.08 kN/m, sliding factor 12711), and sliding follows from it. The
    ' wizard's mooring load at the top (80, 60, 40 kN/m) drives too.
    ' "Quay wall with slanted base blocks" answered No keeps the project's gravity wall, which has no
    ' blocks, and the wizard builds its section (it ended on the first block's offset).
    <Fact>
    Public Sub WizardBlockWallsAreBuiltAndAnalysed()
        For Each Tile As Integer In {15, 16}
            Dim P3 = WizardWall(Tile, True)
            Dim Log As String = Analyze(P3)
            Assert.Equal(4, Split(Log, "  Gravity wall 0: weight ").Length - 1)
            Dim S = P3.DesignSections(0).Staging(0), R As MOD_RT_WALL.RT_Wall = S.RT_Wal
            Assert.Equal(S.MyWall.X, Enumerable.Range(0, R.x.Length).Where(Function(i) R.y(i) = S.MyWall.Top).Min(Function(i) R.x(i)), 6)
            For n As Integer = 1 To 3
                Assert.InRange(R.MyResults.FXdr_SoilX(n), 630.0, 632.6)
                Assert.Equal((R.MyResults.Nbase(n) * Math.Tan(0.66 * 32 * Math.PI / 180) + R.MyResults.FXres(n)) / R.MyResults.FxDR(n), S.S(n).ToeFSpas, 2)
                Assert.Equal(R.MyResults.FXdr_SoilX(n) + P3.DesignSections(0).LineLoads(0).Px(n), R.MyResults.FxDR(n), 6)
                Assert.InRange(S.S(n).ToeFSrot, 1.9, 3.5)
            Next
        Next
        Dim DS As DesignSection = WizardWall(16, False).DesignSections(0)
        Assert.True(DS.Staging(0).MyWall.UseRT_Wall)
        Assert.Equal(3, DS.GetNumberOfStages)
    End Sub

    ' Job: the stability of a gravity wall in the window. The block of TestProjects (4 x 2, gamma 24)
    ' retains sand phi 32, gamma 19, dug 3 in front. By hand: weight 24 x 8 = 192; active thrust
    ' 0.5 x 19 x 4^2 x tan^2(29) = 46.7 at 4/3; passive 0.5 x 19 x 1^2 x tan^2(61) = 30.9 at 1/3;
    ' overturning (192 x 1 + 30.9 / 3) / (46.7 x 4 / 3) = 3.25; sliding (192 tan(0.66 x 32) + 30.9) / 46.7
    ' = 2.25; e = 1 - (192 + 10.3 - 62.3) / 192 = 0.271, base pressures 96 (1 +- 6 e / 2) = 173.9 / 18.1.
    ' The bearing capacity is a number (the factors of its overturning combination were 0, and it NaN).
    <Fact>
    Public Sub GravityBlockStabilityAgreesWithTheHandFigures()
        Dim Log As String = Analyze(TestProjects.GravityBlockProject())
        Assert.Contains("  Gravity wall 0: weight 192 kN/m, driving force 46.7 kN/m, resisting force 30.92 kN/m, overturning safety factor 3.249, sliding safety factor 2.25, bearing safety factor 2.552, base pressures 173.94 / 18.06 kPa", Log)
    End Sub

    ' Job: the stability of a gravity wall in a US project. The block of TestProjects in feet, 12 high
    ' and 6 wide, of the project's concrete (150 pcf), retains sand phi 32, gamma 120 pcf, dug 9 in
    ' front. The unit weights go to kcf alike (the concrete's stayed in pcf: weight 10800 kip/ft and
    ' factors in the thousands). By hand: weight 0.15 x 72 = 10.8; active thrust 0.5 x 0.12 x 12^2 x
    ' tan^2(29) = 2.65 at 4; passive 0.5 x 0.12 x 3^2 x tan^2(61) = 1.76 at 1; overturning (10.8 x 3 +
    ' 1.76) / (2.65 x 4) = 3.217; sliding (10.8 tan(0.66 x 32) + 1.76) / 2.65 = 2.23.
    <Fact>
    Public Sub GravityBlockInUsUnitsAgreesWithTheHandFigures()
        Dim P3 = TestProjects.SandProject(1, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .gt = 120, .gd = 120})
        Dim DS = P3.DesignSections(0), W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 9"), P3.DesignSections, 0, 0, False)
        W.UseRT_Wall = True : W.BaseDeltaPercent = 66 : W.L = 12.0
        Dim R As New MOD_RT_WALL.RT_Wall With {.Name = "Block"}
        MOD_RT_WALL.Set_Default_RTwall(R, W, DS.ProjectInfo, P3)
        R.H = 12.0 : R.B = 6.0 : R.Xs = 0 : R.Th = 12.0 : R.Ts = 6.0 : R.Tt = 12.0 : R.Xt = 0
        R.UseKey = False : R.UseBackSlope = False : R.UseFrontSlope = False
        P3.RT_WallSections.Add(R)
        MOD_RT_WALL.Copy_RT_Wall(R, DS.Staging(0).RT_Wal)
        MOD_RT_WALL.Set_RT_WallPath(DS.Staging(0).RT_Wal, W, DS.ProjectInfo, P3)
        Dim Log As String = Analyze(P3)
        Assert.Contains("  Gravity wall 0: weight 10.8 kip/ft, driving force 2.65 kip/ft, resisting force 1.76 kip/ft, overturning safety factor 3.217, sliding safety factor 2.23", Log)
    End Sub

    ' Job: the heel and toe checks of a gravity wall under a structural factor. The wizard's
    ' "Caisson walls" (tile 14), height 10, sized by Yes, has heel and toe slabs 1.5 thick with the
    ' same bars; with the stages' wall factor 1.5 both moment capacities are the section's
    ' capacity / 1.5, so they are equal (the heel's was left undivided, 1.5 times the toe's).
    <Fact>
    Public Sub HeelAndToeMomentCapacitiesTakeTheStructuralFactor()
        Dim P3 = WizardWall(14, True, "10")
        Dim DS As DesignSection = P3.DesignSections(0)
        For n As Integer = 0 To DS.GetNumberOfStages()
            DS.Staging(0).S(n).UseWallFS = True : DS.Staging(0).S(n).FS_STR_Wall = 1.5
        Next
        Analyze(P3)
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal
        Assert.Equal(R.Th, R.Tt)
        For n As Integer = 0 To DS.GetNumberOfStages()
            Assert.True(R.McapToe(n) > 0)
            Assert.Equal(R.McapToe(n), R.McapHeel(n), 6)
        Next
    End Sub

    ' Job: the stiffness of a gravity wall. The wizard's "Caisson walls" (tile 14), height 10, sized
    ' by Yes: a stem 5 wide on a base 8 wide. Each elevation's EI is that of the section's width
    ' there, so the stem's is (5 / 8)^3 of the base's (the toe's end face set the front for every
    ' elevation: 6.5 wide in the stem).
    <Fact>
    Public Sub CaissonStemStiffnessIsThatOfItsOwnWidth()
        Dim P3 = WizardWall(14, True, "10")
        Analyze(P3)
        Dim R = P3.DesignSections(0).Staging(0).RT_Wal, W = P3.DesignSections(0).Staging(0).Wres
        Dim Stem As Integer = Array.FindIndex(W.EL, Function(e) Math.Abs(e - (R.y(0) + 5)) < 0.001)
        Dim Base As Integer = Array.FindIndex(W.EL, Function(e) Math.Abs(e - (R.y(0) + 0.5)) < 0.001)
        Assert.Equal((5.0 / 8.0) ^ 3, W.EI(Stem, 1) / W.EI(Base, 1), 6)
    End Sub

    ' Job: a shear key under a gravity wall. The block of TestProjects with a key 0.5 wide and 0.5
    ' deep from 0.75 to 1.25 under its base at 96; the sand (phi 32, gamma 19) drives from the
    ' left. The base carries the soil above the key top, so the key's driving face at 0.75 takes the
    ' active pressure of the sand below it alone: Ka gamma z = tan^2(29) x 19 x z, 0 at its top and
    ' 2.92 at its foot (it took the whole vertical stress there, 32.4 at the top).
    <Fact>
    Public Sub ShearKeyDrivingFaceTakesTheSoilBelowTheKeyTop()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        For Each K As MOD_RT_WALL.RT_Wall In {P3.RT_WallSections(0), DS.Staging(0).RT_Wal}
            K.UseKey = True : K.Xk = 0.75 : K.Tk = 0.5 : K.Yk = 0.5
        Next
        MOD_RT_WALL.Set_RT_WallPath(DS.Staging(0).RT_Wal, DS.Staging(0).MyWall, DS.ProjectInfo, P3)
        Analyze(P3)
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal, n As Integer = DS.GetNumberOfStages()
        Dim L = R.RL.First(Function(k) k.IsKey IsNot Nothing AndAlso k.IsKey(0) AndAlso k.xp(0) = 0.75 AndAlso k.xp(k.xp.GetUpperBound(0)) = 0.75)
        Dim Ka As Double = Math.Tan(29.0 * Math.PI / 180) ^ 2
        For i As Integer = 0 To L.yp.GetUpperBound(0)
            Assert.Equal(Ka * 19.0 * (96.0 - L.yp(i)), L.sxi(i, n), 3)
        Next
    End Sub

    ' Job: each upper block of the wizard's "Quay wall with slanted base blocks" (tile 16), sized by Yes, with
    ' Sainflou wave pressures in the wave stage (2), is checked in Analyze on the wall cut at its base
    ' (GenerateFromBlockNumberAndAbove, as Calc_RT_Wall_AllBlocks calls it). The cut's base line runs from the
    ' last point of the cut outline back to its first, so the wave pressure along it runs from the pressure
    ' at that last point (-53.94, the end of the line before it) to the one at the first point (0); its end x
    ' was taken as x(0) plus that x, which gave -36.54 at its start.
    <Fact>
    Public Sub CutBlockWallBaseTakesTheWavePressureOfItsEnds()
        Dim P3 = WizardWall(16, True)
        P3.DesignSections(0).Staging(0).S(2).WaveSettings.DesignMethod = 1
        Analyze(P3)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim C As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal.GenerateFromBlockNumberAndAbove(1, DS.ProjectInfo, 2, DS.Staging(0).MyWall, DS.GetNumberOfStages)
        Dim nB As Integer = C.RL.GetUpperBound(0)
        Dim L As MOD_RT_WALL.RT_Line = C.RL(nB - 1)
        Assert.True(L.uWave(L.np, 2) < -1)
        Assert.Equal(L.uWave(L.np, 2), C.RL(nB).uWave(0, 2), 6)
        Assert.Equal(C.RL(0).uWave(0, 2), C.RL(nB).uWave(C.RL(nB).np, 2), 6)
    End Sub

    ' Job: the wizard's "Caisson walls" (tile 14), height 10, sized by Yes, given a shear key 1 wide and 1 deep
    ' 3 from the heel edge, with Sainflou wave pressures in the wave stage (2), then Analyze. Under the base
    ' the wave pressure runs straight from the base pressure at the heel edge x(0) = -1.5 (0) to the one at
    ' the toe edge x(0) + B = 6.5 (-78.32), the key's sides included: the sides at x = 1.5 and 2.5 take
    ' 3/8 and 4/8 of it (-29.37 and -39.16; the sides' interpolation ended at x(0) plus the side's own x,
    ' which gave -78.32 and -125.3).
    <Fact>
    Public Sub CaissonKeySidesTakeTheBaseWavePressureAtTheirPlace()
        Dim P3 = WizardWall(14, True, "10")
        Dim S = P3.DesignSections(0).Staging(0), R As MOD_RT_WALL.RT_Wall = S.RT_Wal
        S.S(2).WaveSettings.DesignMethod = 1
        R.UseKey = True : R.Xk = 3 : R.Tk = 1 : R.Yk = 1
        MOD_RT_WALL.Set_RT_WallPath(R, S.MyWall, P3.DesignSections(0).ProjectInfo, P3)
        Analyze(P3)
        Dim uL As Double = S.Wres.pu_wave_baseL(2), uR As Double = S.Wres.pu_wave_baseR(2)
        Assert.True(uR < -1)
        Dim Sides = R.RL.Where(Function(L) L.xp IsNot Nothing AndAlso L.IsAtBot(0) AndAlso L.xp(0) = L.xp(L.np)).ToList
        Assert.Equal(2, Sides.Count)
        For Each L In Sides
            For k As Integer = 0 To L.np
                Assert.Equal(uL + (L.xp(k) - R.x(0)) / R.B * (uR - uL), L.uWave(k, 2), 6)
            Next
        Next
    End Sub

    ' Job: two line loads of 10 kN/m each at the middle of the top of the gravity block of TestProjects, on
    ' its one top segment, from the first stage: that segment carries both, 20 kN/m in every stage
    ' (the second load took the first one's place: 10).
    <Fact>
    Public Sub TwoLineLoadsOnOneTopSegmentAreBothCarried()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0), W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal
        Dim Xm As Double = Enumerable.Range(0, R.x.Length).Where(Function(i) R.y(i) = W.Top).Average(Function(i) R.x(i))
        DS.AddNewWallLineLoad(Xm, W.Top, 10.0, 0, 0)
        DS.AddNewWallLineLoad(Xm, W.Top, 10.0, 0, 0)
        Analyze(P3)
        For n As Integer = 0 To DS.GetNumberOfStages()
            Assert.Equal(20.0, R.RL.Where(Function(L) L.QLy IsNot Nothing).Sum(Function(L) Enumerable.Range(0, L.np + 1).Sum(Function(i) L.QLy(i, n))), 6)
        Next
    End Sub

    ' Job: the wizard's "Caisson walls" (tile 14), height 10, sized by Yes, with Sainflou wave pressures in the
    ' wave stage (2) and the wave length taken from the local period (Tloc), here equal to the peak period:
    ' the base pressure under the wall is that of the wave length from the peak period (it had no period:
    ' wave length 0 and no number).
    <Fact>
    Public Sub WaveLengthFromTheLocalPeriodGivesTheWavePressures()
        Dim uR(1) As Double
        For k As Integer = 0 To 1
            Dim P3 = WizardWall(14, True, "10")
            Dim S = P3.DesignSections(0).Staging(0), WS = S.S(2).WaveSettings
            WS.DesignMethod = 1 : WS.Tloc = WS.Tp
            WS.WaveLengthMethod = If(k = 0, MOD_WavePressures.WaveAnalysisSettings.WaveLengthMethod_Tpeak, MOD_WavePressures.WaveAnalysisSettings.WaveLengthMethod_Tloc)
            Analyze(P3)
            uR(k) = S.Wres.pu_wave_baseR(2)
        Next
        Assert.True(uR(0) < -1)
        Assert.Equal(uR(0), uR(1), 6)
    End Sub

    ' Job: wall friction on a gravity wall driven from the right: the block of TestProjects dug 3 on the
    ' left instead, wall friction 20 degrees. The thrust's vertical part on the back face, 39.36 tan 20 =
    ' 14.32 kN/m, resists with its arm B = 2: 28.65 kN-m/m (it took the horizontal thrust, 78.71), and
    ' the overturning factor is that of the block driven from the left, 4.518 (it was 5.472).
    <Fact>
    Public Sub WallFrictionOnARightDrivingFaceResistsWithItsVerticalForce()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
        For Each C As String In {"excavate right -3", "excavate left 3"}
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(C), P3.DesignSections, 0, 0, False)
        Next
        DS.Staging(0).MyWall.DFrictionType = 2 : DS.Staging(0).MyWall.DFR = 20
        DS.Staging(0).S(n).UseWallFRA = True
        Dim Log As String = Analyze(P3)
        Dim Res = DS.Staging(0).RT_Wal.MyResults
        Assert.Equal(Res.FXdr_SoilX(n) * Math.Tan(20 * Math.PI / 180), Res.FY_SoilXY(n), 6)
        Assert.Equal(2 * Res.FY_SoilXY(n), Res.Mres_SoilXY(n), 6)
        Assert.Contains("overturning safety factor 4.518,", Log)
    End Sub

    ' Job: overturning of a gravity wall driven from the right: the block of TestProjects made a T, 4
    ' wide with a stem 2 wide on a base 1 thick (ledges from -1 to 0 and 2 to 3 at 97), dug 3 on the
    ' left, water at 99 on both sides. The water on each ledge, 2 x 1 x 9.81 = 19.62 kN/m, resists
    ' about the left toe with arms 0.5 and 3.5: 78.48 kN-m/m, and the overturning factor is that of the
    ' wall driven from the left, 2.99 (the arms were not mirrored: -78.48 and 1.698).
    <Fact>
    Public Sub WaterOnTheLedgesOfAWallDrivenFromTheRightResists()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
        For Each C As String In {"excavate right -3", "excavate left 3"}
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(C), P3.DesignSections, 0, 0, False)
        Next
        For Each R As MOD_RT_WALL.RT_Wall In {P3.RT_WallSections(0), DS.Staging(0).RT_Wal}
            R.B = 4.0 : R.Xs = 1.0 : R.Ts = 2.0 : R.Th = 1.0 : R.Tt = 1.0
        Next
        MOD_RT_WALL.Set_RT_WallPath(DS.Staging(0).RT_Wal, DS.Staging(0).MyWall, DS.ProjectInfo, P3)
        For i As Integer = 0 To n
            DS.Staging(0).S(i).Water.Z = 99 : DS.Staging(0).S(i).Water.Zexc = 99
        Next
        Dim Log As String = Analyze(P3)
        Assert.Equal(78.48, DS.Staging(0).RT_Wal.MyResults.Mres_WaterY(n), 6)
        Assert.Contains("overturning safety factor 2.994,", Log)
    End Sub

    ' Job: the same T wall set over piers (header blocks 1 wide at spacing 1), dug 3 on the right, then
    ' on the left. About the toe away from the driving side the water on the ledges resists, 78.48
    ' kN-m/m, and the uplift under the base drives, 9.81 x 3 x 4 x 2 = 235.44; the overturning factor
    ' driven from the right, 2.998, is that driven from the left, 2.989 (the arms were not mirrored:
    ' -78.48, -235.44 and -5.677).
    <Fact>
    Public Sub WaterOnTheLedgesOfAWallOverPiersResistsFromEitherSide()
        Dim FS As New List(Of Double)
        For Each Cs As String() In New String()() {New String() {}, New String() {"excavate right -3", "excavate left 3"}}
            Dim P3 = TestProjects.GravityBlockProject()
            Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
            For Each C As String In Cs
                MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(C), P3.DesignSections, 0, 0, False)
            Next
            For Each R As MOD_RT_WALL.RT_Wall In {P3.RT_WallSections(0), DS.Staging(0).RT_Wal}
                R.B = 4.0 : R.Xs = 1.0 : R.Ts = 2.0 : R.Th = 1.0 : R.Tt = 1.0
                R.GeneralType = 1 : R.WidthH = 1.0 : R.SpaceH = 1.0 : R.Sact = 1.0 : R.Spass = 1.0
            Next
            MOD_RT_WALL.Set_RT_WallPath(DS.Staging(0).RT_Wal, DS.Staging(0).MyWall, DS.ProjectInfo, P3)
            For i As Integer = 0 To n
                DS.Staging(0).S(i).Water.Z = 99 : DS.Staging(0).S(i).Water.Zexc = 99
            Next
            Analyze(P3)
            Assert.Equal(78.48, DS.Staging(0).RT_Wal.MyResults.Mres_WaterY(n), 6)
            Assert.Equal(235.44, DS.Staging(0).RT_Wal.MyResults.Mdrive_WaterY(n), 6)
            FS.Add(DS.Staging(0).S(n).ToeFSrot)
        Next
        Assert.InRange(FS(1), FS(0) - 0.01, FS(0) + 0.01)
    End Sub

    ' Job: H-piles and pipe piles under a gravity wall: the block of TestProjects on two rakers of the
    ' steel table's HP310X79 (an I shape), then PIPE12STD, under its base at 0.5 and 1.5, set at 70 degrees
    ' in the support's screen. Between them the piles take the net horizontal force on the block, 46.7 -
    ' 30.92 = 15.78 kN/m times their spacing 4: 63.14 kN, and each a moment (the H-pile and the pipe got
    ' no width or inertia: NaN).
    <Fact>
    Public Sub SteelPilesUnderAGravityWallTakeItsNetHorizontalForce()
        For Each Section As String In {"HP310X79", "PIPE12STD"}
            Dim P3 = TestProjects.GravityBlockProject()
            Dim DS As DesignSection = P3.DesignSections(0)
            P3.Struts(0) = New MOD_Struts.Strut With {.Name = Section, .BM = New MOD_SteelBeams.SteelBeam With {.E = P3.Steel(0).E, .Fy = P3.Steel(0).Ft(0)}}
            Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew(Section, P3.Struts(0).BM, True, 2, True))
            For Each X As Double In {0.5, 1.5}
                MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("add raker at elevation 96"), P3.DesignSections, 0, 0, False)
                DS.Supports.Last.X = X : DS.Supports.Last.Angle = 70
            Next
            Analyze(P3)
            Dim Res = DS.Staging(0).RT_Wal.MyResults, P1 = DS.Supports(0), P2 = DS.Supports(1)
            Assert.Equal(4.0, P1.S)
            Assert.Equal((Res.FxDR(0) - Res.FXres(0)) * 4, P1.Flat(0) + P2.Flat(0), 6)
            Assert.True(P1.M(0) > 0 AndAlso P2.M(0) > 0, Section)
        Next
    End Sub

    ' Job: footings behind the wizard's "Caisson walls" (tile 14), height 10, sized by Yes. Two footings
    ' 1.5 x 1.5 at 1 left of the wall stand over its heel (-1.5 to 0 at -6), which the wizard's strip load
    ' (15 kPa from -7 to -1) loads too. Of 100 kN each, they load the heel as one footing of 200 kN does,
    ' on top of the strip load (the last footing took the place of the first one and of the strip load).
    <Fact>
    Public Sub TwoFootingsOverAHeelAreBothCarried()
        Dim P3 = WizardWall(14, True, "10")
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
        For k As Integer = 0 To 1
            Dim F As New MOD_Footings.Footing
            F.SetDefault(-1.0, DS.Staging(0).MyWall.Top, k, 0, Nothing, 2, Nothing, n, P3)
            P3.Footings.Add(F)
        Next
        Dim Qy = Function(P1 As Double, P2 As Double) As Double()
                     P3.Footings(0).P = Enumerable.Repeat(P1, n + 1).ToArray
                     P3.Footings(1).P = Enumerable.Repeat(P2, n + 1).ToArray
                     Analyze(P3)
                     Return DS.Staging(0).RT_Wal.RL.Where(Function(L) L.qy IsNot Nothing).SelectMany(Function(L) L.qy.Cast(Of Double)).ToArray
                 End Function
        Dim Strip = Qy(0, 0), One = Qy(200, 0), Two = Qy(100, 100)
        Assert.True(Enumerable.Range(0, Strip.Length).Any(Function(i) One(i) > Strip(i) + 1))
        For i As Integer = 0 To One.Length - 1
            Assert.Equal(One(i), Two(i), 9)
        Next
    End Sub

End Class
