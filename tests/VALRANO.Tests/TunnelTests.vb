Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Tunnels

Public Class TunnelTests

    ' A small SI project: sand (phi 32) from elevation 100 down, one design section of one stage
    ' (wall 0 of the default section, section axis along plan X), and a circular tunnel of
    ' radius 3 with its axis at x = 60, elevation 80 (20 below the ground), made as the TBM
    ' wizard makes it: a tunnel section, its generic outline, the regions, active from stage 0,
    ' with a contraction (volume loss VL, a fraction) at stage 0.
    Private Shared Function NewProject(ByRef P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
        P3 = New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, 2)
        ReDim P3.Soils(1)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19}
        P3.Borings.Add(New MOD_BoringClass.Boring(True))
        Dim B As New MOD_BoringClass.Boring(False)
        B.MyLayers(1).EL = 100
        P3.Borings.Add(B)
        Dim DS As New DesignSection
        ModMain.ResetProjectInfo(DS.ProjectInfo, 2)
        DS.BoringIndex = 1
        P3.DesignSections = New DesignSection() {DS}
        Return DS
    End Function

    Private Shared Function NewTunnel(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef DS As DesignSection, ByVal VL As Double) As TunnelInstance
        Dim S As New TunnelSection(True)
        S.SetDefault(P3.GeneralInfo)
        S.r = 3
        UpdateCircularAnalysisSection(S)
        P3.TunnelSections.Add(S)
        Dim T As New TunnelInstance With {.Name = "Tunnel 1", .Tag = "TUN_1", .x = 60, .z = 80}
        T.SectionTag = S.Tag
        T.GenerateRegions(S, DS.ProjectInfo, P3.Linings)
        T.ActivateFromStage(0, DS.GetNumberOfStages)
        T.StageParam.Add(New TunnelInstanceStageProperties With {.MyN = 0, .ModelArea = 1, .hasActivateContraction = True, .SoilLossPercent = VL})
        DS.TunnelInstances.Add(T)
        Return T
    End Function

    ' The surface settlement (displacement units, cm) of the tunnel at x = 0 .. 120, through the
    ' program's 2D volume-loss routine, with the volume loss of stage 0 as the program reads it.
    Private Shared Function Trough(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef DS As DesignSection, ByVal T As TunnelInstance, Optional ByVal MyN As Integer = 0) As List(Of MOD_Draw2DPlan.NODE)
        Dim PT As New List(Of MOD_Draw2DPlan.NODE)
        Dim DXPT As New List(Of Double)
        For x As Integer = 0 To 120
            PT.Add(New MOD_Draw2DPlan.NODE With {.X = x, .Z = 100})
            DXPT.Add(0)
        Next
        Dim Code As MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Reset_SoilCode(Code)
        Dim vLossPercent As Double = T.ReturnApplicableVolumeLossStageProp(MyN).SoilLossPercent * 100
        MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.SetSettlementOnArrayPointsFromTunnelInstance2D(MyN, T, vLossPercent, PT, DS.ProjectInfo, 24, DS, P3.Borings(1), P3.Soils, Code, P3, DXPT)
        Return PT
    End Function

    ' Job: Tunnel sections..., Permeability presets (given in m/sec): in an SI project "Concrete
    ' lining 10E-10 m/sec" stores 1E-10 m/sec in the section.
    <Fact>
    Public Sub PermeabilityPresetKeepsItsValueInMetres()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        NewProject(P3)
        P3.Linings.Add(New reinforcedConcreteLining("Lining 1"))
        FormTests.OnDialog(Of FRM_TunnelSec)(Sub(F)
                                                  F.ConcreteLining10E10MsecToolStripMenuItem.PerformClick()
                                                  F.BTNOk.PerformClick()
                                              End Sub, Sub()
                                                           Dim F As New FRM_TunnelSec(P3.TunnelSections, 0)
                                                       End Sub)
        Assert.Equal(0.0000000001, P3.TunnelSections.Single.Permeability, 15)
    End Sub

    ' Job: tunnel settlements. The trough at the surface is the Gaussian trough of the volume
    ' loss: V = VL pi r^2 = 0.2827 m2 for 1 %, width i = K z with K = 1 / (sqrt(2 pi) tan(45 - phi/2))
    ' = 0.7197 for phi 32 and z = 20, so i = 14.39 and Smax = V / (sqrt(2 pi) i) = 0.784 cm; every
    ' point within 2 % of Smax of Smax exp(-x^2 / 2 i^2), and the trough holds the volume lost.
    <Fact>
    Public Sub SurfaceTroughIsTheGaussianTroughOfTheVolumeLoss()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS As DesignSection = NewProject(P3)
        Dim T As TunnelInstance = NewTunnel(P3, DS, 0.01)
        Dim PT As List(Of MOD_Draw2DPlan.NODE) = Trough(P3, DS, T)

        Dim V As Double = 0.01 * Math.PI * 3 ^ 2
        Dim i As Double = 20 / (Math.Sqrt(2 * Math.PI) * Math.Tan(Math.PI / 4 - 16 * Math.PI / 180))
        Dim Smax As Double = V / (Math.Sqrt(2 * Math.PI) * i) * DS.ProjectInfo.ConvLD
        Assert.Equal(0.784, Smax, 3)
        Dim area As Double = 0
        For Each P In PT
            Dim G As Double = Smax * Math.Exp(-(P.X - 60) ^ 2 / (2 * i ^ 2))
            Assert.InRange(P.Y, G - 0.02 * Smax, G + 0.02 * Smax)
            area += P.Y / DS.ProjectInfo.ConvLD
        Next
        Assert.InRange(area, 0.98 * V, 1.02 * V)
    End Sub

    ' Job: building damage. A building 20 by 10 over the tunnel axis (continuous exterior walls 6
    ' high), assessed from the settlements of the design section (the tunnel trough superimposed
    ' on the stage settlements) by the program's damage calculator: at 1 % volume loss the walls
    ' along the section bend by a deflection ratio of 8e-5 (critical strain 1.1e-4, category 0,
    ' negligible); at 8 % by 6.5e-4 (critical strain 9.2e-4, category 2, slight).
    <Fact>
    Public Sub BuildingOverTheTunnelGetsADamageCategory()
        For Each c In {New With {.VL = 0.01, .Cat = 0}, New With {.VL = 0.08, .Cat = 2}}
            Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
            Dim DS As DesignSection = NewProject(P3)
            Dim T As TunnelInstance = NewTunnel(P3, DS, c.VL)
            Dim ST As MOD_StageClass.Stage = DS.Staging(0).S(0)
            ReDim ST.SETTL_xy(120), ST.SETTL_dv(120), ST.SETTL_dH(120)
            For x As Integer = 0 To 120
                ST.SETTL_xy(x).X = x
                ST.SETTL_xy(x).Y = 100
            Next
            Dim TR As New MOD_TunnelSettlementCalcs.TunnelSettlementResults2D With {.StageNumber = 0}
            TR.P.AddRange(Trough(P3, DS, T))
            MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.SuperImposeOnStageSettlements(ST, TR)
            DS.IsCalculated = True

            Dim Bd As New MOD_Buildings.Building With {.Name = "B1", .H = 6, .GradeEL = 100, .DamageAnalysisMode = 1, .DSindex = 0}
            Bd.Foot = New MOD_Buildings.BuildingFooting(1, 1) {}
            For fi = 0 To 1
                For fj = 0 To 1
                    Bd.Foot(fi, fj) = New MOD_Buildings.BuildingFooting With {.x = 50 + 20 * fi, .y = -5 + 10 * fj, .z = New Double() {100}}
                Next
            Next
            ' the wall results go to the building's own list, as CalculateAllBuildings hands them on
            Dim RES As List(Of MOD_BuildingDamage.BuildingWallSettlementResults) = Bd.WallDamageResults
            Dim Calc As New MOD_BuildingDamageCalculator.BuildingDamageCalculator
            Calc.CalculateBuildingDamageAllStages(Bd, RES, P3.DesignSections, Nothing, Nothing, P3, Nothing)

            Assert.Equal(4, RES.Count)
            Assert.Equal(c.Cat, Bd.WallDamageSummary.DamageIndexMax)
            Assert.Equal(c.Cat, MOD_BuildingDamage.BuildingDamageAssessmentMethods.CategoryFromStrain(Bd.WallDamageSummary.eT))
            ' the wall settles as the trough: its largest settlement is the trough's peak
            Assert.InRange(Bd.WallDamageSummary.DZmax, 0.98 * TR.GetMaxDY, 1.0 * TR.GetMaxDY + 0.000001)
        Next
    End Sub

    ' Job: drawdown settlements. The tunnel of 1 % volume loss is permeable (water drawn down to it),
    ' the water table at elevation 95 in the sand (water 10 kN/m3): through the program's stage routine the water
    ' level over the tunnel falls to its axis (Dupuit curve, elevation 80) and rises with distance
    ' back towards 95, and the surface settles more than by the volume loss alone.
    <Fact>
    Public Sub PermeableTunnelDrawsTheWaterDownAndAddsSettlement()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS As DesignSection = NewProject(P3)
        Dim T As TunnelInstance = NewTunnel(P3, DS, 0.01)
        Dim ST As MOD_StageClass.Stage = DS.Staging(0).S(0)
        ST.TunnelOpts.PerformAnalysis = True
        ST.Water.Z = 95
        ST.Water.Zexc = 95
        DS.Staging(0).Water.g = 10
        T.WaterBoundaries = 1
        MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateTunnelSettlementsAllStages(DS, P3.Borings(1), P3.Soils, P3)

        Dim R As MOD_TunnelSettlementCalcs.TunnelSettlementResults2D = DS.TunnelSettlementResults(0)
        Assert.Equal(R.P.Count, R.ELw.Count)
        Dim iAxis As Integer = 0
        For k = 0 To R.P.Count - 1
            If Math.Abs(R.P(k).X - 60) < Math.Abs(R.P(iAxis).X - 60) Then iAxis = k
        Next
        Assert.InRange(R.ELw(iAxis), 79.0, 81.0)
        For k = 0 To R.P.Count - 1
            Assert.InRange(R.ELw(k), R.ELw(iAxis) - 0.000001, 95.000001)
        Next
        Dim Gauss As List(Of MOD_Draw2DPlan.NODE) = Trough(P3, DS, T)
        Assert.True(R.GetMaxDY > Gauss.Max(Function(q) q.Y))
    End Sub

    ' The drawdown settlement of a point: sand (gamma 20, E 20000 kPa, OCR 1) from 100 down to 60,
    ' water lowered from 95 to 92. Below 92 the effective stress rises by 10 x 3 = 30 kPa, between
    ' 95 and 92 by 10 (95 - z): s = (30 x 32 + 10 x 3^2 / 2) / 20000 = 0.05025 m = 5.025 cm. With
    ' the water not lowered the point does not settle.
    <Fact>
    Public Sub DrawDownSettlementIsTheCompressionUnderTheRiseOfEffectiveStress()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        NewProject(P3)
        Dim B As MOD_BoringClass.Boring = P3.Borings(1)
        P3.Soils(1).E = 20000
        Dim s As Double = MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.DrawDownSettlement(B, 10.0, 100.0, 95.0, 92.0, P3.Soils, 60.0, P3.GeneralInfo, 0.5)
        Assert.Equal(5.025, s, 6)
        s = MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.DrawDownSettlement(B, 10.0, 100.0, 95.0, 95.0, P3.Soils, 60.0, P3.GeneralInfo, 0.5)
        Assert.Equal(0.0, s, 9)
    End Sub

    ' Job: utility damage. A utility line along plan X from 0 to 95 over a global settlement field
    ' of one stage (points every 5 in plan, settlement DV = 0.5 + 0.01 x, horizontal DX = 0.002 x,
    ' DY = 0.001 y), through the program's damage run of buildings, structures and utilities: the
    ' line is sampled every 3 and each sample moves as the field (linear in its triangle).
    <Fact>
    Public Sub UtilityLineMovesWithTheGlobalSettlements()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        NewProject(P3)
        Dim U As New MOD_SubwayAlignment.SubwayAlignment("UT_1")
        U.AddPoint(0, 0)
        U.AddPoint(95, 0)
        P3.UtilityLines.Add(U)
        Dim G As New MOD_BuildingDamage.GlobalSettlements
        Dim S As New MOD_BuildingDamage.StageGlobalSettlement
        For x As Integer = -10 To 110 Step 5
            For y As Integer = -10 To 10 Step 5
                S.pointList.Add(New MOD_SettlementSegment.SettlementPoint With {.x = x, .y = y, .DV = 0.5 + 0.01 * x, .DX = 0.002 * x, .DY = 0.001 * y})
            Next
        Next
        G.StageSettl.Add(S)
        Dim Calc As New MOD_BuildingDamageCalculator.BuildingDamageCalculator
        Calc.CalculateAllBuildingsAndStructures(New List(Of MOD_Buildings.Building), P3.DesignSections, G, Nothing, New List(Of MOD_ExtrudedStructure.ExtrudedStructure), P3)

        Assert.Equal(1, P3.LineDisplacementResults.Count)
        Dim R As List(Of MOD_LineResults3d.NodeResult3d) = P3.LineDisplacementResults(0).RES(0).RES
        Assert.Equal(32, R.Count)
        For Each P In R
            Assert.Equal(0.5 + 0.01 * P.POS.X, P.Displacement.Z, 9)
            Assert.Equal(0.002 * P.POS.X, P.Displacement.X, 9)
            Assert.Equal(0.002 * P.POS.X, P.Dxy, 9)
        Next
    End Sub

    ' The rules of a support's load from its load cells (ReturnDesignForce, which Calculate > Support loads
    ' from load cells reaches through CalculateForProject3D): maximum, average and factored. Two load cells on a strut, read on 1 and 10
    ' March (cell A 400 then 500, cell B 300 then 200; partial factors 1 and 3): on 5 March the
    ' 1 March readings hold, so the load is 400 (maximum), 350 (average) or (400 + 3 x 300) / 4 =
    ' 325 (factored); on 10 March 500, 350 and 275; before the first reading there is none (0).
    <Fact>
    Public Sub LoadCellReadingsGiveTheSupportLoad()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        NewProject(P3)
        Dim Site As New Saite
        For Each c In {New With {.Tag = "LC_A", .V1 = 400.0, .V2 = 500.0}, New With {.Tag = "LC_B", .V1 = 300.0, .V2 = 200.0}}
            Dim S As New MOD_TiltMeter.SensorCollection With {.TAG = c.Tag, .GeneralType = MOD_TiltMeter.ENUM_GENERAL_TYPE.LOAD_CELL}
            For Each r In {New With {.D = #3/1/2026#, .V = c.V1}, New With {.D = #3/10/2026#, .V = c.V2}}
                Dim R1 As New MOD_TiltMeter.SensorReading With {.DATE_READ = r.D}
                R1.READ.Add(New MOD_TiltMeter.ChannelReading With {.VALUE = r.V})
                S.Readings.Add(R1)
            Next
            Site.Sensors.Add(S)
        Next
        Dim Con As New SensorToSupportConnector With {.TYPE = OBJECT_TYPE.STRUT, .ITEM_TAG = "STR_1"}
        Con.SENSOR_CONNECT.Add(New SensorLocationConnection With {.SensorTag = "LC_A", .ChannelIndex = 0, .PartialFactor = 1})
        Con.SENSOR_CONNECT.Add(New SensorLocationConnection With {.SensorTag = "LC_B", .ChannelIndex = 0, .PartialFactor = 3})
        For Each c In {New With {.D = #3/5/2026#, .F = {400.0, 350.0, 325.0}}, New With {.D = #3/10/2026#, .F = {500.0, 350.0, 275.0}}, New With {.D = #2/1/2026#, .F = {0.0, 0.0, 0.0}}}
            For t = 0 To 2
                Con.CALC_TYPE = t
                Assert.Equal(c.F(t), MOD_SensorSupportCalculator.SensorSupportCalculator.ReturnDesignForce(Con, P3, c.D, Site), 9)
            Next
        Next
    End Sub

    ' Job: defining a tunnel. The TBM wizard (as the main window opens it for the current design
    ' section) with the axis at x 60, elevation 80, radius 3, 1 % soil loss from stage 0: the
    ' section gets the stages, a circular tunnel section of radius 3 with the project's lining, and
    ' a tunnel excavated in stage 1 with its volume loss there, whose trough is the Gaussian one.
    <Fact>
    Public Sub TunnelWizardDefinesATunnelOfTheGivenVolumeLoss()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS As DesignSection = NewProject(P3)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.UserSoilCodes)
        DS.Staging(0).S(0).SetDefaultStageMethods(DS, 0)
        P3.Linings.Add(New reinforcedConcreteLining("Lining 1"))
        ReDim P3.Tiebacks(0)
        P3.Tiebacks(0).Name = "Tieback 1"
        Dim W As New Tunnel_Wizard(DS)
        W.txt_tbm_xc.Text = "60"
        W.TXT_tbm_zc.Text = "80"
        W.TXT_TBM_radius.Text = "3"
        W.TXT_TBM1_totalsoilloss.Text = "1"
        W.CBX_TBM_startingstage.SelectedIndex = 0
        W.addTunnels()
        W.Dispose()

        Assert.True(DS.GetNumberOfStages >= 1)
        Assert.Equal(1, DS.TunnelInstances.Count)
        Dim T As TunnelInstance = DS.TunnelInstances(0)
        Assert.Equal(60.0, T.x)
        Assert.Equal(80.0, T.z)
        Dim S As TunnelSection = P3.TunnelSections.Single(Function(q) q.Tag = T.SectionTag)
        Assert.Equal(3.0, S.r)
        Assert.Equal(0, S.LiningId_final)
        Assert.False(T.IsActive(0))
        Assert.True(T.IsActive(1))
        Assert.Equal(0.01, T.ReturnApplicableVolumeLossStageProp(1).SoilLossPercent, 9)
        Dim PT As List(Of MOD_Draw2DPlan.NODE) = Trough(P3, DS, T, 1)
        Assert.Equal(0.784, PT.Single(Function(q) q.X = 60).Y, 2)
    End Sub

    ' Job: the same wizard as the plan's tunnel command opens it (it hands back the tunnel), for
    ' directional drilling with its defaults: it hands back the final hole, of the pipe's radius.
    <Fact>
    Public Sub TunnelWizardHandsBackTheFinalHoleOfADrilling()
        Dim P3 = TestProjects.SandProject()
        P3.Linings.Add(New reinforcedConcreteLining("Lining 1"))
        Dim W As New Tunnel_Wizard(P3.DesignSections(0), True)
        W.CBX_tunnelType.SelectedIndex = 2
        W.addTunnels()
        W.Dispose()
        Dim T As TunnelInstance = W.tunnelinstanceref
        Assert.Equal(CDbl(W.TXT_HDD_pipeRadius.Text), P3.TunnelSections.Single(Function(q) q.Tag = T.SectionTag).r)
    End Sub

    ' Job: the SEM sketch of the same wizard. With the SI defaults (curved lower walls, Kb 0.15) and
    ' rock bolts down to 10, below the crown height of 8, ticking the rock bolts redraws the section
    ' with the bolts spread over the crown.
    <Fact>
    Public Sub SemSketchDrawsRockBoltsReachingBelowTheCrownOfCurvedWalls()
        Dim P3 = TestProjects.SandProject()
        P3.Linings.Add(New reinforcedConcreteLining("Lining 1"))
        Dim W As New Tunnel_Wizard(P3.DesignSections(0))
        W.TXT_SEM_rockboltDepth.Text = "10"
        W.CHK_useRockbolts.Checked = True
        Dim Scale As Double = W.SEM_getScale(W.PCB_SEM_section)
        Dim Ink = Function() As Integer
                      Using bm As New Bitmap(W.PCB_SEM_section.Width, W.PCB_SEM_section.Height), g = Graphics.FromImage(bm)
                          W.drawSEMSection(W.PCB_SEM_section, g, Scale)
                          Return Enumerable.Range(0, bm.Width * bm.Height).Count(Function(k) bm.GetPixel(k Mod bm.Width, k \ bm.Width).R < 128)
                      End Using
                  End Function
        Dim WithBolts As Integer = Ink()
        W.CHK_useRockbolts.Checked = False
        Dim Without As Integer = Ink()
        W.Dispose()
        Assert.True(WithBolts > Without + 50, WithBolts & " " & Without)
    End Sub



    ' Job: consolidation settlements. The tunnel of 1 % volume loss (radius 3, axis 80, 365 days of
    ' consolidation in stage 0) in clay from 100 down, water at 98: the clay drains over the whole
    ' height from the crown up to the water, so the consolidation settlement is the same when that
    ' clay is one layer or two layers of the same clay (split at 90), or the section's layer line of
    ' that clay (custom line mode) over a boring of sand; and it adds to the volume loss. The same
    ' for a tunnel line of the project at 80 in that clay (see TunnelLineSettlesByTheTroughOfEachEnd)
    ' with 365 days of consolidation, which settles over its axis as the tunnel of the section.
    <Fact>
    Public Sub ClayConsolidationSettlementDrainsThroughAllTheClayAboveTheCrown()
        Dim Clay = Function(c As String)
                       Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Clay", .SoilType = SoilType.CLAY, .FR = 25, .Gt = 18, .Gd = 18, .E = 10000, .Kx = 0.000000001, .Kz = 0.000000001})
                       If c = "split at 90" Then P3.Borings(1).BoringInsertLayer(1, 90)
                       Dim ST As MOD_StageClass.Stage = P3.DesignSections(0).Staging(0).S(0)
                       ST.Water.Z = 98
                       ST.Water.Zexc = 98
                       P3.DesignSections(0).Staging(0).Water.g = 10
                       Return P3
                   End Function
        Dim R As New List(Of Double)
        For Each c In {"no consolidation", "one layer", "split at 90", "layer line"}
            Dim P3 = Clay(c)
            Dim DS As DesignSection = P3.DesignSections(0)
            If c = "layer line" Then
                ReDim Preserve P3.Soils(2)
                P3.Soils(2) = New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19}
                P3.Borings(1).MyLayers(1).LayerIndx = 2
                DS.UseCustomLineMode = True
                DS.LayerLines.Add(New ModBorings.SurfaceLine With {.Index = 1, .PT = {New Dpoint With {.X = -200, .Y = 100}, New Dpoint With {.X = 300, .Y = 100}}})
            End If
            Dim T As TunnelInstance = NewTunnel(P3, DS, 0.01)
            T.StageParam(0).ConsolidationTime = 365
            Dim ST As MOD_StageClass.Stage = DS.Staging(0).S(0)
            ST.TunnelOpts.PerformAnalysis = True
            ST.TunnelOpts.IncludeConsolidation = c <> "no consolidation"
            MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateTunnelSettlementsAllStages(DS, P3.Borings(1), P3.Soils, P3)
            R.Add(DS.TunnelSettlementResults(0).GetMaxDY)
        Next
        Assert.True(R(1) > 2 * R(0), String.Join(" ", R))
        Assert.Equal(R(1), R(2), 6)
        Assert.Equal(R(1), R(3), 6)
        Dim R3 As New List(Of Double)
        For Each c In {"no consolidation", "one layer", "split at 90"}
            Dim PL = LineSettlements(Clay(c), 80, 80, False, If(c = "no consolidation", 0, 365))
            R3.Add(PL(4).DV)
        Next
        Assert.True(R3(1) > 2 * R3(0), String.Join(" ", R3))
        Assert.Equal(R(1), R3(1), 2)
        Assert.Equal(R3(1), R3(2), 6)
        ' and the tunnel line sloping from 95 to 70 (cover 5 to 30): 100 beside its deep end, within
        ' that end's reach (15 x its cover) but beyond the shallow end's (75), the clay settles (0.14 cm)
        Assert.True(LineSettlements(Clay("one layer"), 95, 70, False, 365)(10).DV > 0.1)
    End Sub

    ' Job: Tunnel and drawdown settlements (project), as the main window runs them for stage 0, of a
    ' tunnel line (the default tunnel section, radius 3) along plan y from 0 to 100 at x 0, its ends at
    ' elevations Z1 and Z2, with 1 % volume loss from stage 0, as the plan command makes it, in the sand
    ' (phi 32) of boring 1 at y 0 with the ground at 100. The points: over the axis every 10 from y 5,
    ' and 100 and 35 beside it at y 95. Each end settles by the Gaussian trough of its own ground:
    ' Smax = V / (sqrt(2 pi) i) with i = K z, K = 1 / (sqrt(2 pi) tan(45 - phi/2)), so
    ' Smax = V tan(45 - phi/2) / z (0.784 cm for cover 20); over the axis linearly from end to end.
    <Fact>
    Public Sub TunnelLineSettlesByTheTroughOfEachEnd()
        Dim Smax = Function(Phi As Double, Cover As Double) 0.01 * Math.PI * 9 * Math.Tan(Math.PI / 4 - Phi * Math.PI / 360) / Cover * 100
        ' the line sloping from 95 to 70 (cover 5 to 30): 35 beside the deep end the ground settles
        ' about as that end's trough there (i = 0.7197 x 30 = 21.6: 0.523 exp(-35^2 / 2 i^2) = 0.14 cm)
        Dim PL As List(Of MOD_SettlementSegment.SettlementPoint) = LineSettlements(TestProjects.SandProject(), 95, 70)
        Dim G As Double = Smax(32, 30) * Math.Exp(-35 ^ 2 / (2 * (0.7197 * 30) ^ 2))
        Assert.InRange(PL.Last.DV, 0.8 * G, 1.25 * G)

        ' over the axis from end 1 (0.784 cm) to end 2, which takes its own boring 2 at y 100: the
        ' nearest boring, of sand of phi 20 (K = 0.570: 0.990 cm); or of the sand with the ground at 110
        ' (cover 30: 0.523 cm), the boring of a long geological section along the line (as the 3D
        ' wizard makes it)
        For Each c In {New With {.Phi = 20.0, .EL = 100.0, .Geo = False}, New With {.Phi = 32.0, .EL = 110.0, .Geo = True}}
            Dim P3 = TestProjects.SandProject()
            ReDim Preserve P3.Soils(2)
            P3.Soils(2) = New MODsoils.Soil With {.Name = "Sand 2", .FR = c.Phi, .Gt = 20, .Gd = 19}
            Dim B As New MOD_BoringClass.Boring(False) With {.Y = 100}
            B.MyLayers(1).EL = c.EL
            B.MyLayers(1).LayerIndx = 2
            P3.Borings.Add(B)
            PL = LineSettlements(P3, 80, 80, c.Geo)
            For k = 0 To 9
                Dim S As Double = Smax(32, 20) + (Smax(c.Phi, c.EL - 80) - Smax(32, 20)) * PL(k).y / 100
                Assert.InRange(PL(k).DV, 0.98 * S, 1.02 * S)
            Next
        Next
    End Sub

    Private Shared Function LineSettlements(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Z1 As Double, ByVal Z2 As Double, Optional ByVal GeoSection As Boolean = False, Optional ByVal Days As Double = 0) As List(Of MOD_SettlementSegment.SettlementPoint)
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim TS As New TunnelSection(True)
        TS.SetDefault(P3.GeneralInfo)
        P3.TunnelSections.Add(TS)
        Dim S As New ModBorings.SurfaceLine With {.PT = {New Dpoint With {.X = 0, .Y = 0}, New Dpoint With {.X = 0, .Y = 100}}}
        Dim U As New MOD_UtilityLines.UtilityNetwork(True) With {.NAME = "Tunnel 1"}
        U.AddFromSurfaceLine(S, Z1, TS, P3.GeneralInfo, P3.Linings)
        U.Items(0).Items(1).N1.z = Z2
        U.Items(0).SetFromTunnelSection(TS, P3.GeneralInfo, P3.Linings)
        U.Items(0).StageProperties.Add(New MOD_UtilityLines.ItemStageProperties With {.MyN = 0, .UseVolumeLoss = True, .VolumeLossPercent = 1, .HasConsolidationTime = Days > 0, .TotalConsolidationTime = Days})
        P3.UtilityNetworks.Add(U)
        If GeoSection Then FormTests.OnDialog(Of FRM_CrossSectionPlan)(Sub(F) F.BTN_OK.PerformClick(), Sub() MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongTunnel(U, P3))
        Dim PL As New List(Of MOD_SettlementSegment.SettlementPoint)
        For y As Integer = 5 To 95 Step 10
            PL.Add(New MOD_SettlementSegment.SettlementPoint With {.x = 0, .y = y, .z = 100})
        Next
        PL.Add(New MOD_SettlementSegment.SettlementPoint With {.x = 100, .y = 95, .z = 100})
        PL.Add(New MOD_SettlementSegment.SettlementPoint With {.x = 35, .y = 95, .z = 100})
        MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateSettlementOnPointDueToTunnels3D(P3.UtilityNetworks, P3, 0, PL)
        Return PL
    End Function

End Class
