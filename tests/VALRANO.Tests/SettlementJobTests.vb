' Tunnels, settlements, building and utility damage and monitoring as a user reaches them from the main
' window: the window's menu entries are clicked, and the dialogs they open are answered.
Public Class SettlementJobTests
    Implements IDisposable

    ' The tunnel settlements are a licensed module: the tests run behind its gate (the demo copy refuses them).
    Public Sub New()
        ModMain.EnableTunnelSettlement = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ModMain.EnableTunnelSettlement = False
    End Sub

    ' Clicks the main window's menu entry Text; each dialog that shows meanwhile goes to Answer (which
    ' closes it), or is closed.
    Private Shared Sub Click(ByVal Main As FormMainNew, ByVal Text As String, Optional ByVal Answer As Action(Of Form) = Nothing)
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    If F Is Main OrElse Not F.Visible OrElse Not F.Modal Then Continue For
                                    If Answer IsNot Nothing Then Answer(F) Else F.Close()
                                Next
                            End Sub
        Tm.Start()
        FormTests.OnDialog(Of Form)(Nothing, Sub() Main.MenuMain.Items.Cast(Of ToolStripMenuItem).SelectMany(Function(M) M.DropDownItems.Cast(Of ToolStripItem)).First(Function(I) I.Text = Text).PerformClick())
        Tm.Stop()
    End Sub

    ' Answers the one-line input dialog with Text (OK); closes any other dialog.
    Private Shared Function Answer(ByVal Text As String) As Action(Of Form)
        Return Sub(F)
                   Dim G As FRM_GenericInput = TryCast(F, FRM_GenericInput)
                   If G Is Nothing Then F.Close() : Exit Sub
                   G.TXT_Value.Text = Text
                   G.BTN_OK.PerformClick()
               End Sub
    End Function

    ' The sand project (phi 32, ground 100) with a TBM tunnel of radius 2.5 at x 20, elevation 85, 1 %
    ' volume loss from stage 0, made by the tunnel wizard as the main window opens it; the window on it.
    Private Shared Function TunnelProject(ByRef Main As FormMainNew) As MOD_3D_Project.Project3D_Deep
        Dim P3 = TestProjects.SandProject()
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 1"))
        Dim W As New Tunnel_Wizard(P3.DesignSections(0))
        W.txt_tbm_xc.Text = "20"
        W.TXT_tbm_zc.Text = "85"
        W.TXT_TBM_radius.Text = "2.5"
        W.TXT_TBM1_totalsoilloss.Text = "1"
        W.CBX_TBM_startingstage.SelectedIndex = 0
        W.addTunnels()
        W.Dispose()
        Main = New FormMainNew
        Return P3
    End Function

    ' Job: a tunnel in the section and its settlement trough. The tunnel is drawn in the section (its
    ' outline around x 20, elevation 85); with the settlement analysis switched on the analysis logs the
    ' trough, whose points lie on S = Smax exp(-x^2 / 2 i^2): i = K z with K = 1 / (sqrt(2 pi) tan(45 -
    ' phi/2)) = 0.7197 and z = 15, Smax = 0.01 pi 2.5^2 / (sqrt(2 pi) i) = 0.725 cm.
    <Fact>
    Public Sub TunnelIsDrawnAndItsSettlementTroughIsLogged()
        Dim Main As FormMainNew = Nothing
        Dim P3 = TunnelProject(Main)
        Dim Outline = Main.SectionProject.entities.polylines.Where(Function(L) L.closed AndAlso L.vertex.Count > 8).ToList()
        Assert.Contains(Outline, Function(L) Math.Abs(L.vertex.Average(Function(v) v.x) - 20) < 0.1 AndAlso Math.Abs(L.vertex.Max(Function(v) v.y) - 87.5) < 0.2)

        Click(Main, "Tunnel settlement analysis on/off")
        Click(Main, "Analyze current design section")
        Dim i As Double = 0.7197 * 15, Smax As Double = 0.01 * Math.PI * 2.5 ^ 2 / (Math.Sqrt(2 * Math.PI) * i) * 100
        Dim Log As String = Main.TXT_Anal_PRG.Text
        Assert.Contains("Tunnel settlements, stage 2: Smax = 0.724 cm at x = 20", Log)
        Dim Pts = System.Text.RegularExpressions.Regex.Matches(Log.Substring(Log.LastIndexOf("Tunnel settlements")), "x = (\S+)  S = (\S+)").Cast(Of System.Text.RegularExpressions.Match).ToList()
        Assert.True(Pts.Count > 10)
        For Each M In Pts
            Dim x As Double = CDbl(M.Groups(1).Value) - 20
            Assert.InRange(CDbl(M.Groups(2).Value), Smax * Math.Exp(-x ^ 2 / (2 * i ^ 2)) - 0.02 * Smax, Smax * Math.Exp(-x ^ 2 / (2 * i ^ 2)) + 0.02 * Smax)
        Next
        Main.Dispose()
    End Sub

    ' Job: a building beside the tunnel and its damage category. Added from the window at its default
    ' place (10 to 30 past the wall, over the trough) after the analysis; with the building damage
    ' module the run logs its category (0, negligible: the walls settle as the trough, 0.72 cm at most,
    ' deflection ratio 1.3e-4); without it the licence gate refuses and nothing is computed.
    <Fact>
    Public Sub BuildingBesideTheTunnelGetsItsDamageCategoryBehindTheLicenceGate()
        Dim Main As FormMainNew = Nothing
        Dim P3 = TunnelProject(Main)
        Click(Main, "Tunnel settlement analysis on/off")
        Click(Main, "Analyze current design section")
        Click(Main, "Add building...", Answer("10.5 -5 30.5 5"))
        Assert.Equal(1, P3.Buildings.Count)
        Dim Refused As String = Nothing
        Click(Main, "Building, structure and utility damage", Sub(F)
                                                                  Refused = F.Text
                                                                  F.Close()
                                                              End Sub)
        Assert.Contains("Module not active", Refused)
        Assert.Contains("Building 1: damage category not computed", Main.TXT_Anal_PRG.Text)
        Try
            ModMain.Enable_BuildingDamage = True
            Click(Main, "Building, structure and utility damage")
        Finally
            ModMain.Enable_BuildingDamage = False
        End Try
        Assert.Contains("Building 1: damage category 0: Negligible, largest settlement 0.72", Main.TXT_Anal_PRG.Text)
        Assert.Equal(0, P3.Buildings(0).WallDamageSummary.DamageIndexMax)
        Main.Dispose()
    End Sub

    ' The sand project's start plan and ground model (MOD_Draw2DPlan.SetDefault3D) and a tunnel line of
    ' the default tunnel section (radius 3) through the plan points XY (x, y pairs) at elevation 80, with
    ' 1 % volume loss from stage 0 (its stage properties), as the plan commands make them; the line.
    Private Shared Function TunnelLine(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal ParamArray XY() As Double) As MOD_UtilityLines.UtilityNetwork
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim TS As New MOD_Tunnels.TunnelSection(True)
        TS.SetDefault(P3.GeneralInfo)
        P3.TunnelSections.Add(TS)
        Dim S As New ModBorings.SurfaceLine With {.PT = New Dpoint(XY.Length \ 2 - 1) {}}
        For k As Integer = 0 To S.PT.Length - 1
            S.PT(k).X = XY(2 * k) : S.PT(k).Y = XY(2 * k + 1)
        Next
        Dim T As New MOD_UtilityLines.UtilityNetwork(True) With {.NAME = "Tunnel 1"}
        T.AddFromSurfaceLine(S, 80, TS, P3.GeneralInfo, P3.Linings)
        T.Items(0).StageProperties.Add(New MOD_UtilityLines.ItemStageProperties With {.MyN = 0, .UseVolumeLoss = True, .VolumeLossPercent = 1})
        P3.UtilityNetworks.Add(T)
        Return T
    End Function

    ' Job: a utility line over a tunnel line of the project. A tunnel line (the default tunnel section) along
    ' plan y at x 20, elevation 80, with 1 % volume loss from stage 0 (its stage properties), and a utility
    ' line across it at y 20, as the plan commands make them; the project settlements and the damage run
    ' from the window: the ground over the tunnel axis settles by the Gaussian trough's Smax (0.784 cm),
    ' and the log gives the line's largest settlement, near it (the line is sampled every 3).
    <Fact>
    Public Sub UtilityLineOverATunnelLineGetsItsSettlement()
        Dim P3 = TestProjects.SandProject()
        TunnelLine(P3, 20, 60, 20, -20)
        Dim U As New MOD_SubwayAlignment.SubwayAlignment("UT_1") With {.Name = "Utility 1", .TYPE = ENUM_LineType.utility}
        U.AddPoint(-20, 20)
        U.AddPoint(60, 20)
        P3.UtilityLines.Add(U)
        Dim Main As New FormMainNew
        Click(Main, "Tunnel and drawdown settlements (project)")
        Click(Main, "Building, structure and utility damage")
        ' the Gaussian trough of the default section (radius 3) 20 below the sand: Smax = 0.01 pi 9 / (sqrt(2 pi) 0.7197 20) = 0.784 cm
        Dim Smax As Double = 0.01 * Math.PI * 9 / (Math.Sqrt(2 * Math.PI) * 0.7197 * 20) * 100
        Dim Over = MOD_BuildingDamage.GlobalSettlements3D.StageSettl(0).pointList.Where(Function(q) Math.Abs(q.x - 20) < 0.5).ToList()
        Assert.NotEmpty(Over)
        Assert.All(Over, Sub(q) Assert.InRange(q.DV, 0.98 * Smax, 1.01 * Smax))
        Dim M = System.Text.RegularExpressions.Regex.Match(Main.TXT_Anal_PRG.Text, "Utility 1, stage 0: largest settlement (\S+),")
        Assert.True(M.Success)
        Assert.InRange(CDbl(M.Groups(1).Value), 0.95 * Smax, 1.01 * Smax)
        Main.Dispose()
    End Sub

    ' Job: drawdown along a tunnel line of the project. The tunnel line of the utility test drains (water
    ' drawn down to it from stage 0), the water at 95 and the section's model bottom at 40. The water over
    ' the axis falls to it (80), and the ground there settles by the Gaussian trough (0.784 cm) and under
    ' the rise of effective stress in the sand (E 20000) down to the bottom: 9.81 (15 x 40 + 15^2 / 2) /
    ' 20000 = 34.95 cm. The line sloping from 98 at y 60 to 60 at y -20 (cover 2 to 40) draws the water
    ' down across 50 x the cover of each end: at the row of points nearest the deep end (y -0.1, out to
    ' 5 x its cover of 30.5), beyond the shallow end's reach (100) too, the ground settles (6 cm and more).
    <Fact>
    Public Sub DrainingTunnelLineDrawsTheWaterDownToTheModelBottom()
        Dim Drain = Function(Z1 As Double, Z2 As Double)
                        Dim P3 = TestProjects.SandProject()
                        Dim T = TunnelLine(P3, 20, 60, 20, -20).Items(0)
                        T.StageProperties(0).DrainageMode = MOD_UtilityLines.ItemStageProperties.DrainageMode_Drained
                        T.Items(0).N1.z = Z1
                        T.Items(1).N1.z = Z2
                        T.SetFromTunnelSection(P3.TunnelSections.Last, P3.GeneralInfo, P3.Linings)
                        Dim DS = P3.DesignSections(0)
                        DS.Staging(0).S(0).Water.Z = 95
                        DS.Staging(0).S(0).Water.Zexc = 95
                        DS.ProjectInfo.Bottom = 40
                        Dim Main As New FormMainNew
                        Click(Main, "Tunnel and drawdown settlements (project)")
                        Main.Dispose()
                        Return MOD_BuildingDamage.GlobalSettlements3D.StageSettl(0).pointList
                    End Function
        Dim Over = Drain(80, 80).Where(Function(q) Math.Abs(q.x - 20) < 0.5).ToList()
        Assert.NotEmpty(Over)
        Assert.All(Over, Sub(q) Assert.InRange(q.DV, 0.784 + 34.95 - 0.02, 0.784 + 34.95 + 0.02))
        Dim Beside = Drain(98, 60).Where(Function(q) q.y < 0 AndAlso Math.Abs(q.x - 20) > 105).ToList()
        Assert.True(Beside.Count > 6)
        Assert.All(Beside, Sub(q) Assert.True(q.DV > 5, q.x & ": " & q.DV))
    End Sub

    ' Job: a tunnel in clay draws no water down. Below 75 the boring turns to clay; tunnel 1 (x 20,
    ' elevation 85) in the sand above and a second TBM tunnel (x 50, elevation 60) wholly in the clay are
    ' both permeable, the water at 95. Only tunnel 1 draws the water down, to the Dupuit curve over the clay
    ' (flow base 75, H 20, H0 10, R0 2.5, reach 300), and the water over tunnel 2 stays on that curve.
    <Fact>
    Public Sub TunnelInClayDrawsNoWaterDown()
        Dim Main As FormMainNew = Nothing
        Dim P3 = TunnelProject(Main)
        Dim DS = P3.DesignSections(0)
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Clay", .SoilType = SoilType.CLAY, .Su = 50, .Gt = 18, .Gd = 18}
        P3.Borings(DS.BoringIndex).MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = 75, .LayerIndx = 2})
        Dim W As New Tunnel_Wizard(DS)
        W.txt_tbm_xc.Text = "50"
        W.TXT_tbm_zc.Text = "60"
        W.TXT_TBM_radius.Text = "2.5"
        W.TXT_TBM1_totalsoilloss.Text = "1"
        W.CBX_TBM_startingstage.SelectedIndex = 0
        W.addTunnels()
        W.Dispose()
        For Each T In DS.TunnelInstances
            T.WaterBoundaries = 1
        Next
        For n = 0 To DS.GetNumberOfStages
            DS.Staging(0).S(n).Water.Z = 95
            DS.Staging(0).S(n).Water.Zexc = 95
        Next
        Click(Main, "Tunnel settlement analysis on/off")
        Click(Main, "Analyze current design section")
        Dim R = DS.TunnelSettlementResults.Last
        Dim Over = Enumerable.Range(0, R.P.Count).Where(Function(k) Math.Abs(R.P(k).X - 50) < 2.5).ToList()
        Assert.NotEmpty(Over)
        For Each k In Over
            Dim Dupuit As Double = 75 + Math.Sqrt(10 ^ 2 + (20 ^ 2 - 10 ^ 2) * Math.Log((R.P(k).X - 20) / 2.5) / Math.Log(300 / 2.5))
            Assert.Equal(Dupuit, R.ELw(k), 1)
        Next
        Main.Dispose()
    End Sub

    ' Job: a tunnel line that takes its settlements from the section it crosses. The line (x 20, vertices at
    ' y -40, 0.0002, 40 and 80) crosses the analysed section of the tunnel project (its trough: Smax 0.724
    ' cm at stage 2) at y 0, by the second vertex to within 1e-3; the project settlements from the window:
    ' the ground across the whole line, past that vertex too, settles by the section's trough: each row
    ' across the line, midway between vertices too, point by point as the row at the section.
    <Fact>
    Public Sub TunnelLineTakesTheSectionTroughAlongAllItsVertices()
        Dim Main As FormMainNew = Nothing
        Dim P3 = TunnelProject(Main)
        Click(Main, "Tunnel settlement analysis on/off")
        Click(Main, "Analyze current design section")
        TunnelLine(P3, 20, -40, 20, 0.0002, 20, 40, 20, 80).Items(0).SettlementAnalysisType = 1
        Click(Main, "Tunnel and drawdown settlements (project)")
        Dim Rows = MOD_BuildingDamage.GlobalSettlements3D.StageSettl(2).pointList.GroupBy(Function(q) Math.Round(q.y)).ToList()
        Assert.True(Rows.Count > 4)
        Assert.All(Rows, Sub(R) Assert.InRange(R.Max(Function(q) q.DV), 0.98 * 0.724, 1.01 * 0.724))
        Dim AtSection = Rows.Single(Function(R) R.Key = 0).ToDictionary(Function(q) Math.Round(q.x), Function(q) q.DV)
        Assert.All(Rows.SelectMany(Function(R) R), Sub(q) Assert.Equal(AtSection(Math.Round(q.x)), q.DV, 4))
        Main.Dispose()
    End Sub

    ' Job: load-cell readings and the support load. Two load cells on strut STR_1, read on 1 and 10 March
    ' (A 400 then 500, B 300 then 200) and linked to it (B with partial factor 3) from the window; the run
    ' takes the latest readings and logs the strut's load, the largest of its cells: 500 on 10 March.
    <Fact>
    Public Sub LoadCellReadingsGiveTheSupportLoadFromTheWindow()
        TestProjects.SandProject()
        MOD_InclinoViewer.MySite = Nothing
        Dim Main As New FormMainNew
        For Each V In {"LC_A 2026-03-01 400", "LC_B 2026-03-01 300", "LC_A 2026-03-10 500", "LC_B 2026-03-10 200"}
            Click(Main, "Load-cell reading...", Answer(V))
        Next
        For Each V In {"STR_1 LC_A 1", "STR_1 LC_B 3"}
            Click(Main, "Link load cell to support...", Answer(V))
        Next
        Click(Main, "Support loads from load cells")
        Assert.Contains("Support loads from load cells on 2026-03-10:" & vbNewLine & "  STR_1: load 500 from 2 load cell(s)", Main.TXT_Anal_PRG.Text)
        Main.Dispose()
    End Sub

    ' Job: permeable tunnels drawing the water down. A second TBM tunnel (x 50, elevation 70) added by the
    ' wizard, both tunnels permeable (water drawn down to them) and the water at 80: tunnel 1 (invert
    ' 82.5) lies above it, tunnel 2 below. The analysis draws the water over tunnel 2 down to its axis,
    ' and the ground there settles under the rise of effective stress in the sand (E 20000) down to the
    ' section's bottom at 0, 9.81 (10 x 70 + 10^2 / 2) / 20000 = 36.79 cm, besides the two troughs (0.38);
    ' with the soil given by a layer line (custom line mode), a sand of E 40000, by half as much.
    <Fact>
    Public Sub WaterDrawnDownToAPermeableTunnelSettlesTheGround()
        Dim Main As FormMainNew = Nothing
        Dim P3 = TunnelProject(Main)
        Dim DS = P3.DesignSections(0)
        Dim W As New Tunnel_Wizard(DS)
        W.txt_tbm_xc.Text = "50"
        W.TXT_tbm_zc.Text = "70"
        W.TXT_TBM_radius.Text = "2.5"
        W.TXT_TBM1_totalsoilloss.Text = "1"
        W.CBX_TBM_startingstage.SelectedIndex = 0
        W.addTunnels()
        W.Dispose()
        For Each T In DS.TunnelInstances
            T.WaterBoundaries = 1
        Next
        For n = 0 To DS.GetNumberOfStages
            DS.Staging(0).S(n).Water.Z = 80
            DS.Staging(0).S(n).Water.Zexc = 80
        Next
        Click(Main, "Tunnel settlement analysis on/off")
        Click(Main, "Analyze current design section")
        Dim M = System.Text.RegularExpressions.Regex.Match(Main.TXT_Anal_PRG.Text, "Tunnel settlements, stage 2: Smax = (\S+) cm at x = (\S+)")
        Assert.InRange(CDbl(M.Groups(1).Value), 36.79 + 0.3, 36.79 + 0.4)
        Assert.InRange(CDbl(M.Groups(2).Value), 47.5, 52.5)
        Assert.Equal(70, DS.TunnelSettlementResults.Last.ELw.Min, 6)
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Dense sand", .FR = 32, .Gt = 20, .Gd = 19, .E = 40000}
        DS.LayerLines.Add(New ModBorings.SurfaceLine With {.PT = {New Dpoint With {.X = -100, .Y = 100}, New Dpoint With {.X = 100, .Y = 100}}, .Index = 2})
        DS.UseCustomLineMode = True
        Click(Main, "Analyze current design section")
        M = System.Text.RegularExpressions.Regex.Match(Main.TXT_Anal_PRG.Text, "Tunnel settlements, stage 2: Smax = (\S+) cm", System.Text.RegularExpressions.RegexOptions.RightToLeft)
        Assert.InRange(CDbl(M.Groups(1).Value), 36.79 / 2 + 0.3, 36.79 / 2 + 0.4)
        Main.Dispose()
    End Sub

End Class
