Imports VALRANO.MOD_DesignSectionClass

Public Class WedgeTests

    ' A small SI project: one wall section, one tieback and one strut section, one dry sand (soil 1:
    ' phi 32, unit weight 19 above and below the water) and boring 1 made of it from elevation
    ' 100, three soil codes, and the new design section (ground at 100, its default wall 60 long,
    ' the water far below) with a second stage dug by the text command "excavate right" to
    ' ELexc (no surcharge, no supports).
    Private Shared Function NewProject(ByVal ELexc As Double) As MOD_3D_Project.Project3D_Deep
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .C = 0, .gt = 19, .gd = 19})
        P3.DesignSections(0).AddStage(P3)
        Dim Cmd As New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & (100.0 - ELexc))
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, Cmd, P3.DesignSections, 0, 1, False)
        Return P3
    End Function

    ' Job: active wedge search (CriticalFailureSearch on its SlidingSurface base). Behind a
    ' vertical wall retaining 6 m of dry level sand (phi 32, gamma 19) the search over sliding
    ' surfaces from the wall at the excavation level up to the ground gives Coulomb's active
    ' thrust with no wall friction: 0.5 gamma H^2 tan^2(45 - phi/2) = 105.1 kN/m.
    <Fact>
    Public Sub ActiveWedgeSearchOnDrySandGivesTheCoulombThrust()
        Dim P3 = NewProject(94.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim MyN As Integer = DS.GetNumberOfStages()
        Dim ST = DS.Staging(0).S(MyN)
        Dim Xw As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X

        Dim CFS As New MOD_SlopeActivePassive.CriticalFailureSearch
        CFS.DR_Side = -1
        CFS.PTbase = New ModMain.Dpoint With {.X = Xw, .Y = 94.0}
        CFS.XlimitMIN = Xw - 18.0
        CFS.XlimitMAX = Xw - 0.5
        CFS.nPoints = 4
        CFS.MyDXstart = 0.5
        CFS.MyDXtol = 0.02
        CFS.DXslice = 0.25
        Dim SF As New MOD_SlopeStabl.SlidingSurface
        CFS.AnalyzeActiveSurfaceAutoIteration(MyN, DS, P3.Borings(DS.BoringIndex), P3.Soils, SF, Nothing, Nothing, False, False, False, False, Nothing, False, P3, 0)

        Dim Ka As Double = Math.Tan((45.0 - 16.0) * Math.PI / 180) ^ 2
        Dim Coulomb As Double = 0.5 * 19.0 * 6.0 ^ 2 * Ka
        Assert.True(CFS.ThrustIsCalculated)
        Assert.InRange(CFS.FX, 0.98 * Coulomb, 1.05 * Coulomb)
    End Sub

    ' Job: gravity wall checks (MOD_RT_WALL). A concrete block 2 m wide and 4 m high (unit weight
    ' of the project's concrete) retains 4 m of dry sand on its left, the ground in front at its
    ' base; the thrust is taken on the vertical through the back edge (Rankine, no wall friction).
    ' Hand calculation about the front toe: overturning FS = W (B/2) / (Pa H/3); sliding FS =
    ' W tan(delta) / Pa with delta the base friction of the wall instance, 66 % of phi (the value
    ' the wizard and the section files give; a new section's wall has none), and no passive
    ' resistance.
    <Fact>
    Public Sub GravityWallSlidingAndOverturningMatchHandCalculation()
        Dim P3 = NewProject(96.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim MyN As Integer = DS.GetNumberOfStages()
        Dim W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        Dim ST = DS.Staging(0).S(MyN)
        W.UseRT_Wall = True
        W.BaseDeltaPercent = 66
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal
        R.H = 4.0 : R.B = 2.0
        R.UseKey = False : R.UseBackSlope = False : R.UseFrontSlope = False
        R.Xs = 0 : R.Th = 4.0 : R.Ts = 2.0 : R.Tt = 4.0 : R.Xt = 0
        R.UseDriveAtBackEdge = True
        R.GeneralType = MOD_RT_WALL.enumGeneralRtPileType.NoFooting
        MOD_RT_WALL.Set_RT_WallPath(R, W, DS.ProjectInfo, P3)
        Dim nSt As Integer = DS.GetNumberOfStages()
        MOD_RT_WALL.Redim_RT_Wall_Param(R, nSt, True)

        Dim Code As MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Reset_SoilCode(Code)
        DS.Return_TempUserCode(MyN, DS.Return_CurrentUserSoilCode(), Code)
        Dim DR As Integer = -1, Windex As Integer = 0, Case1 As Integer = 0, DSi As Integer = 0, Impact As Integer = -1
        Dim MyU As Integer = DS.ProjectInfo.UnitSystem
        Dim Custom As Boolean = False, UseStd As Boolean = False
        Dim Std As Double = 1.0
        ' As the analysis does before the stages: the soil strengths along the wall's outline.
        MOD_RT_WALL.Place_RT_Wal_SoilP(MyN, P3.Borings(DS.BoringIndex), ST, W, R, P3.Soils, Code, MyU, DS, Custom, P3)
        MOD_RT_WALL.Calculate_RT_WallStress(R, W, MyN, ST, DR, P3.Borings(DS.BoringIndex), DS.Water(0, MyN), MyU, P3.Soils, DS, Windex, Code, Case1, UseStd, Std,
                                            MOD_Concrete.ConcreteCodes(0), Custom, DSi, Impact, DS.Staging(0).Wres, Nothing, P3)

        Dim Gc As Double = P3.Concrete(R.ConcMatIndex).g * DS.ProjectInfo.ConvG
        Dim Wwall As Double = Gc * 2.0 * 4.0
        Dim Ka As Double = Math.Tan((45.0 - 16.0) * Math.PI / 180) ^ 2
        Dim Pa As Double = 0.5 * 19.0 * 4.0 ^ 2 * Ka
        Dim FSrot As Double = Wwall * 1.0 / (Pa * 4.0 / 3)
        Dim Delta As Double = W.BaseDeltaPercent / 100 * 32.0 * Math.PI / 180
        Dim FSslide As Double = Wwall * Math.Tan(Delta) / Pa

        Assert.Equal(FSrot, R.MyResults.FSrot(MyN), 2)
        Assert.Equal(FSslide, R.MyResults.FSpas(MyN), 2)
    End Sub

    ' Job: surcharge effects on walls (the analysis, DeepCalculator.CalculateALLnew, with a strip
    ' surcharge of the default elastic method). A surface load of 10 kPa from the wall (x = 0)
    ' back to x = -60 on the section dug to 96 gives on the wall the elastic strip-load pressure
    ' sigma_h = q / pi (beta - sin(beta) cos(beta + 2 delta)), delta = 0 at the near edge and
    ' beta = atan(60 / z) the angle the strip subtends at depth z: 4.682 kPa at z = 3, 4.368 at 6.
    <Fact>
    Public Sub StripSurchargeBehindTheWallGivesTheElasticPressure()
        Dim P3 = NewProject(96.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim One As Integer = 1
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewSurfaceSurcharge(DS.Surcharges, -60.0, 100.0, 0.0, 100.0, 10.0, 0.0, DS, One)
        Dim Log As New TextBox With {.Multiline = True}
        ' Only the pressures are looked at: the wall's redesign (and its section tables) is skipped.
        MOD_DeepCalculator.SkipRedesignRoutines = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Finally
            MOD_DeepCalculator.SkipRedesignRoutines = False
        End Try

        Dim R = DS.Staging(0).Wres
        For Each z As Double In {3.0, 6.0}
            Dim i As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - (100 - z)) < 0.001)
            Dim b As Double = Math.Atan(60 / z)
            Assert.Equal(10 / Math.PI * (b - Math.Sin(b) * Math.Cos(b)), R.QpresI(i, 1), 3)
        Next
    End Sub


    ' Job: helical pile capacity of a support element (the analysis step
    ' DeepCalculator.CalculateSupportElementCapacities through SupportElementCalculator and the pile
    ' analysis). A pile hung from a strut at 99 (the command centre's AddStrut, AddSupportElementPile)
    ' and made a helical pile of one helix, 30 cm on a 10 cm shaft, at its tip 10 m below the dig
    ' to 96. With no shaft friction the individual bearing method gives, in the dug stage, Qu =
    ' Ah sigma_v' Nq = pi/4 (0.3^2 - 0.1^2) x 19 x 10 x Nq(32) = 276.7 kN, with Nq =
    ' e^(pi tan(phi)) tan^2(45 + phi/2) = 23.18.
    <Fact>
    Public Sub HelicalPileUnderAStrutBearsOnItsHelix()
        Dim P3 = NewProject(96.0)
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor With {.Dp = 10}
        P3.HelicalAnchors(0).MyPlates(0).Dh = 30
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim CC = MOD_DeepCommandCenter.DeepCommandCenter
        Dim One As Integer = 1, Zero As Integer = 0
        CC.AddStrut(P3, DS, Zero, One, Zero, 99.0)
        Dim Tags As New List(Of String) From {DS.Supports(0).Tag}
        CC.AddSupportElementPile(P3, DS.SupportElements, New Double() {3.0, 3.0}, New Double() {99.0, 86.0}, One, DS, Tags, False)
        Dim F = DS.SupportElements(0)
        F.MyPile.Pile.isHelical = True
        F.MyPile.Pile.Index = 0

        Dim Code As MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Reset_SoilCode(Code)
        DS.Return_TempUserCode(One, DS.Return_CurrentUserSoilCode(), Code)
        Dim E As String = "", Sp As String = ""
        MOD_DeepCalculator.DeepCalculator.ResetSupportElementResults(DS, False, P3)
        MOD_DeepCalculator.DeepCalculator.CalculateSupportElementCapacities(DS, Code, P3.Borings(DS.BoringIndex), P3.Soils, 0, False, False, E, Sp, Zero, False, P3)

        Dim phi As Double = 32 * Math.PI / 180
        Dim Nq As Double = Math.Exp(Math.PI * Math.Tan(phi)) * Math.Tan(Math.PI / 4 + phi / 2) ^ 2
        Dim Qu As Double = Math.PI / 4 * (0.3 ^ 2 - 0.1 ^ 2) * 19 * 10 * Nq
        Assert.True(F.MySupport.ResultsExist(1))
        Assert.Equal(Qu, F.MySupport.PultGEO(1), 1)
    End Sub

    ' Job: load groups (MOD_LoadGroup, the loads a pile takes). A dead load of 100 down and a live
    ' load of 50 down and 20 to the left, under a code case with permanent factors 1.35 / 1.0
    ' (unfavourable / favourable) and variable factors 1.5 / 0: the design compression is
    ' 1.35 x 100 + 1.5 x 50 = 210, the least (tension side) 1.0 x 100 + 0 x 50 = 100, and the
    ' leftward push 1.5 x -20 = -30.
    <Fact>
    Public Sub LoadGroupTotalsTakeThePermanentAndVariableFactors()
        Dim G As New MOD_LoadGroup.LoadGroup
        G.AddLoad(0)
        G.AddLoad(0)
        G.MyLoads(0).Type = 0
        G.MyLoads(0).SetIsPermanent()
        G.MyLoads(0).FY(0) = 100
        G.MyLoads(1).FY(0) = 50
        G.MyLoads(1).FX(0) = -20
        ReDim G.TotalLoadZcomp(0), G.TotalLoadZtension(0), G.TotalLoadXmax(0), G.TotalLoadXmin(0), G.TotalLoadMx(0)
        Dim S As New MOD_SoilCodes.SoilCodeCase With {.F_LP = 1.35, .F_LPfavor = 1.0, .F_LV = 1.5, .F_LVfavor = 0}
        G.CalculateAllLoadsForStage(0, S)

        Assert.True(G.MyLoads(0).IsPermanent)
        Assert.Equal(210.0, G.TotalLoadZcomp(0), 9)
        Assert.Equal(100.0, G.TotalLoadZtension(0), 9)
        Assert.Equal(-30.0, G.TotalLoadXmin(0), 9)
    End Sub

    ' Job: the active wedge searches down a wall (ActivePassivePressureCalculator
    ' .AnalyzeWallThrustsActive, the analysis's own sliding-surface search on a stage): the wall of
    ' the section dug to 94 in one sand layer gets a search base at least every DZ (5) from the
    ' ground at 100 down to the bottom of the active wall.
    <Fact>
    Public Sub ActiveWedgeSearchBasesAreNoFartherApartThanDZ()
        Dim P3 = NewProject(94.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim MyN As Integer = DS.GetNumberOfStages()
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.SkipRedesignRoutines = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Finally
            MOD_DeepCalculator.SkipRedesignRoutines = False
        End Try
        Dim ST = DS.Staging(0).S(MyN)
        Dim AP As New MOD_SlopeActivePassive.ActivePassivePressureCalculator(DS.ProjectInfo)
        AP.AnalyzeWallThrustsActive(MyN, DS.Staging(0).Wres, -1, ST, DS, P3.Borings(DS.BoringIndex), P3.Soils, Nothing, Nothing, False, False, False, False, Nothing, False, P3, 0)

        Dim EL As New List(Of Double) From {100.0}
        EL.AddRange(AP.MyCFS.Select(Function(C) C.PTbase.Y))
        Assert.Equal(ST.WallBottomActive, EL.Last, 6)
        For i As Integer = 1 To EL.Count - 1
            Assert.InRange(EL(i - 1) - EL(i), 0.0, AP.DZ + 0.000001)
        Next
    End Sub

End Class
