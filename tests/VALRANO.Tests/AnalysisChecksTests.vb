Imports VALRANO.MOD_DesignSectionClass

''' <summary>The checks of the 2D analysis: support capacities, warnings, the wizard's pressure methods.</summary>
Public Class AnalysisChecksTests

    Private Shared Function Analyze(ByVal P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Return DS
    End Function

    ' Job: support checks (tieback). The wizard's section (ground 100, dig to 94, tieback at 97) with
    ' a strand tieback of Fy 186 kN/cm2, a 15 cm grout body on a bond of 100 kPa and FSgeo 2. The
    ' structural capacity is the tendon's with the ASD factor of the support steel code (AISC 2005
    ' ASD, 0.6): 0.6 x Fy x Afree x 0.1 (kN/cm2 to kN per cm2 of area ... as ConvFY); the pull-out
    ' capacity is pi x 0.15 m x 100 kPa x Lfix 8 m = 376.99 kN, allowable 188.50 kN; each ratio is
    ' the tieback force over its allowable capacity.
    <Fact>
    Public Sub WizardTiebackGetsStructuralAndGeotechnicalRatios()
        Dim TB As New MOD_Tiebacks.Tieback With {.Name = "Tieback 1", .Type = 0, .Nstrands = 4, .Afree = 5.6, .Fy = 186.0,
                                                 .Dfix = 15, .IsPressured = True, .Pressure = 100, .FSgeo = 2}
        Dim P3 = TestProjects.SandProject(TB:=TB)
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Dim DS As DesignSection = Analyze(P3)

        Dim SP As MOD_Supports.Support = DS.Supports(0), T = P3.Tiebacks(0), n As Integer = DS.GetNumberOfStages
        Assert.True(SP.IsActive(n))
        Dim Fall As Double = 0.6 * T.Fy * T.Afree * 0.1
        Assert.Equal(Fall, SP.PallSTR(n), 6)
        Assert.Equal(Math.PI * 0.15 * 100 * 8, SP.PultGEO(n), 6)
        Assert.Equal(188.5, SP.PallGEO(n), 2)
        Dim F As Double = Math.Abs(SP.Fx(n))
        Assert.True(F > 1.0)
        Assert.Equal(Math.Round(F / Fall, 3), SP.StressCheckSTR(n), 6)
        Assert.Equal(Math.Round(F / (Math.PI * 0.15 * 100 * 8 / 2), 3), SP.StressCheckGEO(n), 6)
    End Sub

    ' Job: support checks (steel strut). The wizard's strutted section (dig 6, width 10) with a
    ' W360X72 strut (A 90.968 cm2, ry 4.8514 cm) of steel 345 MPa, E 200,000 MPa, free length 9.5:
    ' KL/r = 950 / 4.8514 = 195.8 > 4.71 sqrt(E / Fy), so Fcr = 0.877 pi^2 E / (KL/r)^2 = 45.15 MPa
    ' and the ASD capacity (AISC 2005 ASD) is Fcr A / 1.67 = 245.9 kN; the ratio is the strut force
    ' over it.
    <Fact>
    Public Sub WizardStrutGetsTheAxialCapacityOfItsSection()
        Dim P3 = TestProjects.SandProject()
        Dim BM As New MOD_SteelBeams.SteelBeam
        Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W360X72", BM, True, 2, True))
        P3.Struts(0).BM = BM
        Dim Wiz As New FRM_Wizard(0, 6.0, 1, 1, False, 10.0)
        Dim DS As DesignSection = Analyze(P3)

        Dim SP As MOD_Supports.Support = DS.Supports(0), n As Integer = DS.GetNumberOfStages
        Assert.Equal(9.5, SP.Lfree, 6)
        Dim KLr As Double = SP.Lfree * 100 / BM.rY
        Dim Pall As Double = 0.877 * Math.PI ^ 2 * 200000.0 / KLr ^ 2 * BM.A / 10 / 1.67
        Assert.Equal(245.9, Pall, 1)
        Assert.Equal(Pall, SP.PallSTR(n), 1)
        Dim F As Double = Math.Abs(SP.Fx(n))
        Assert.True(F > 1.0)
        Assert.Equal(F / SP.PallSTR(n), SP.StressCheckSTR(n), 3)
    End Sub

    ' Job: the standard warnings. A sand of phi 65 and total unit weight 40 kN/m3 is above the
    ' table's safe ranges (45 deg, 23 kN/m3): the analysis gives warnings 26 and 35 with the soil's
    ' values; the plain sand of phi 32 gives neither.
    <Fact>
    Public Sub SoilOutsideTheSafeRangesIsWarned()
        Dim P3 = TestProjects.SandProject()
        Dim DS As DesignSection = Analyze(P3)
        Assert.DoesNotContain(DS.MyWarnings, Function(W) W.BaseID = 26 Or W.BaseID = 35)

        P3 = TestProjects.SandProject(Sand:=New MODsoils.Soil With {.Name = "Dense", .FR = 65, .Gt = 40, .Gd = 19})
        DS = Analyze(P3)
        Dim W26 = DS.MyWarnings.Single(Function(W) W.BaseID = 26)
        Assert.Equal("65", W26.Value)
        Assert.Contains("Dense", W26.Description)
        Assert.Equal("40", DS.MyWarnings.Single(Function(W) W.BaseID = 35).Value)
    End Sub

    ' Job: the standard warnings, for a clay. An undrained strength of 600 kPa, above the table's
    ' 500, is warned once (33); one of 5 kPa, below its 12, gets the low-strength warning (34).
    <Fact>
    Public Sub ClayUndrainedStrengthOutsideTheUsualRangeIsWarnedOnce()
        For Each Su As Double In {600.0, 5.0}
            Dim P3 = TestProjects.SandProject(Sand:=New MODsoils.Soil With {.Name = "Clay", .SoilType = 1, .FR = 20, .Su = Su, .Gt = 19, .Gd = 15})
            Dim DS As DesignSection = Analyze(P3)
            Assert.Equal(If(Su > 500, {33}, {34}), DS.MyWarnings.Where(Function(W) W.BaseID = 33 Or W.BaseID = 34).Select(Function(W) W.BaseID).ToArray)
        Next
    End Sub

    ' Job: the standard warnings, for active pressures on a wall with no support. The wizard's
    ' tieback section (ground 100, dig to 94, tieback at 97) in a conventional analysis with active
    ' driving pressures: each stage where the tieback does not act yet gets warning 60, the others
    ' none (no stage got it: it was given only where a support acted, and then skipped).
    <Fact>
    Public Sub ActivePressuresOnAWallWithoutSupportsAreWarned()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages
        DS.UseConventional = True
        For i As Integer = 0 To n
            DS.Staging(0).S(i).Drive_PressureMethod = 0
        Next
        Analyze(P3)
        Dim Free = Enumerable.Range(0, n + 1).Where(Function(i) Not DS.Supports(0).IsActive(i)).ToArray
        Assert.NotEmpty(Free)
        Assert.True(Free.Length <= n)
        Assert.Equal(Free, DS.MyWarnings.Where(Function(W) W.BaseID = 60).Select(Function(W) W.StageNo).ToArray)
    End Sub

    ' Job: the wizard's pressure choices. "German EAB (From active pressures)" gives the stages with
    ' a support the EAB method (10); "WMATA" the WMATA pressures (11) with the WMATA beam analysis (4).
    <Fact>
    Public Sub WizardEabAndWmataChoicesReachTheStages()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim n As Integer = DS.GetNumberOfStages
        Wiz.CBX_Classical.SelectedIndex = 5
        Wiz.GenerateMyWizardModel()
        Assert.Equal(10, DS.Staging(0).S(n).Drive_PressureMethod)
        Wiz.CBX_LEM_BeamSupportAnalysis.SelectedIndex = 6 ' the WMATA beam analysis, so the choice asks nothing
        Wiz.CBX_Classical.SelectedIndex = 7
        Wiz.GenerateMyWizardModel()
        Assert.Equal(11, DS.Staging(0).S(n).Drive_PressureMethod)
        Assert.Equal(4, DS.Staging(0).S(n).WallBeamAnalysisType)
    End Sub

    ' Job: Monte Carlo analysis, behind the demo gate (the licensed copy here). The sand's friction
    ' angle varies (32 deg, standard deviation 3 deg, within 2 deviations): five sampled passes of
    ' the wizard's tieback section each record the extreme wall moment of every stage, so the last
    ' stage has a mean moment and a spread, and the confidence level is set from them.
    <Fact>
    Public Sub MonteCarloGivesEachStageAMeanAndSpread()
        ModMain.VersionDemo = False
        Dim Sand As New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19, .UseInVariation = True, .VAR_FR = True, .STD_Fr = 3, .LIMmD_Fr = 2, .LIMmU_Fr = 2}
        Dim P3 = TestProjects.SandProject(Sand:=Sand)
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        P3.DesignSections(0).STAT_Use = True
        P3.DesignSections(0).STAT_nITER = 5
        Dim DS As DesignSection = Analyze(P3)

        Dim ST = DS.Staging(0).S(DS.GetNumberOfStages)
        Assert.Equal(5, ST.STAT.Length)
        Dim M = ST.STAT.Select(Function(X) Math.Max(Math.Abs(X.Mmax), Math.Abs(X.Mmin))).ToList
        Dim Mean As Double = M.Average, Spread As Double = Math.Sqrt(M.Sum(Function(X) (X - Mean) ^ 2) / (M.Count - 1))
        Assert.True(Mean > 1.0)
        Assert.True(Spread > 0.01 * Mean, "mean " & Mean & ", spread " & Spread)
        Assert.True(Math.Max(Math.Abs(ST.STAT_ConfidenceParameters.Mmax), Math.Abs(ST.STAT_ConfidenceParameters.Mmin)) > 0)
    End Sub

    ' Job: timber strut check. The wizard's strutted section with a 30 x 30 cm timber strut of the
    ' project's first timber (Fc 7.6 MPa; the timber design codes set up as the start does, service
    ' code phi c 0.18): the strut gets the axial capacity of its section over its 9.5 m length, below
    ' the squash load phi Fc A = 123.1 kN, and its ratio.
    <Fact>
    Public Sub TimberStrutGetsItsCheck()
        Dim P3 = TestProjects.SandProject()
        MOD_TimberDesign.SetUpTimberDesignCodes()
        P3.TimberStrutSections.Add(New MOD_TimberSections.TimberSection With {.Name = "30x30", .SectionType = 1, .D = 30, .b = 30, .A = 900, .TimbMatIndex = 0})
        Dim Wiz As New FRM_Wizard(0, 6.0, 1, 1, False, 10.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.Supports(0).StrutSectionType = 2
        DS.Supports(0).Index = 0
        Analyze(P3)

        Dim SP As MOD_Supports.Support = DS.Supports(0), n As Integer = DS.GetNumberOfStages
        Dim M = P3.Timber(0), TC = MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex)
        Dim Squash As Double = TC.PHI_C * M.Fc * 900 / 10 ' MPa x cm2 to kN
        Assert.InRange(SP.PallSTR(n), 0.5 * Squash, Squash)
        Assert.Equal(Math.Abs(SP.Fx(n)) / SP.PallSTR(n), SP.StressCheckSTR(n), 3)
    End Sub

    ' Job: the wizard's stages grid. A support depth of 4 typed under ground 100 (subgrade 0.5 below
    ' each support) gives, when the cell is left, the dig 4.5 and the support elevation 96.
    <Fact>
    Public Sub WizardStagesGridRecomputesAfterAnEdit()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Wiz.TXT_Top.Text = "100"
        Wiz.TXT_h2B.Text = "0.5"
        Dim G As DataGridView = Wiz.DGR
        G(0, 0).Value = 4
        ' the grid raises CellValidated as the cell is left
        GetType(DataGridView).GetMethod("OnCellValidated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(G, {New DataGridViewCellEventArgs(0, 0)})
        Assert.Equal(4.5, CDbl(G(1, 0).Value), 6)
        Assert.Equal(96.0, CDbl(G(2, 0).Value), 6)
    End Sub

    ' Job: the toe embedment search of the analysis, behind the demo gate (the licensed copy here).
    ' The new section's cantilever sheet pile dug 4 below the ground at 100 must reach a toe factor
    ' of safety of 1.5. Wall lengths go in steps of 0.25 (SI), so a toe step of 0.1 finds the same
    ' wall as a step of 0.25, and that wall has the required factor.
    <Fact>
    Public Sub ToeSearchWithAStepBelowTheLengthIncrementFindsTheWall()
        Dim Was As Boolean = ModMain.VersionDemo
        Dim L As New List(Of Double), FS As New List(Of Double)
        Try
            ModMain.VersionDemo = False
            For Each Dl In {0.25, 0.1}
                Dim P3 = TestProjects.SandProject()
                Dim DS As DesignSection = P3.DesignSections(0)
                MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
                DS.DEEP_RED.Use_Toe_FS = True
                DS.DEEP_RED.Toe_FS_Cantilever = 1.5
                DS.DEEP_RED.Toe_DL = Dl
                Analyze(P3)
                L.Add(DS.Staging(0).MyWall.L)
                FS.Add(DS.Staging(0).S(DS.GetNumberOfStages).ToeFS)
            Next
        Finally
            ModMain.VersionDemo = Was
        End Try
        Assert.True(FS(0) >= 1.5, "toe FS " & FS(0))
        Assert.Equal(L(0), L(1), 6)
        Assert.Equal(FS(0), FS(1), 6)
    End Sub

    ' Job: the lateral-buckling moment of the timber check for a deep strut (sawn 10 x 30 cm over
    ' 2 m, Fb 10 MPa, E 10000 MPa): the bending strength reduced by CL, so at most the section's
    ' moment Fb S.
    <Fact>
    Public Sub TimberBucklingMomentIsAtMostTheSectionMoment()
        Dim I As New MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(I, 2)
        Dim T As New MOD_TimberDesign.TimberPileSTRdesign, S As Double = 10 * 30 ^ 2 / 6
        Assert.InRange(T.AASHTO_MnB_Rect(S, 10, 30, 10, 2, 10000, I), 0.9 * T.Mn_Section(S, 10, I), T.Mn_Section(S, 10, I))
    End Sub

    ' Job: the standard warnings, for the shear reinforcement of a diaphragm wall. The new
    ' section's wall made a diaphragm wall of the default 100 cm strip with two-leg stirrups at
    ' 12 cm, with a wall element of the same section from 100 to 97, dug 4 below the ground at
    ' 100 (the stage's wall factor of safety 1.5): the stirrups are below the code minimum area,
    ' so the analysis gives warning 85 for the wall and for the element, each with the area the
    ' stirrups provide (0.03333 per unit length) as its current value.
    <Fact>
    Public Sub DiaphragmWallBelowMinimumShearAreaShowsItsArea()
        Dim P3 = TestProjects.SandProject()
        P3.WallSections(0).WallType = E_WallType.ConcreteDiaphragm : P3.WallSections(0).WallTypeClassIndex = 20
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
        MOD_WallElements.AddNewWallElement(DS, 0, 0, DS.Staging(0).MyWall.X, 100, 97)
        Analyze(P3)

        Dim W85 = DS.MyWarnings.Where(Function(W) W.BaseID = 85).ToList
        Assert.Equal(2, W85.Count)
        Assert.All(W85, Sub(W) Assert.Equal(0.03333, CDbl(W.Value), 9))
    End Sub

End Class
