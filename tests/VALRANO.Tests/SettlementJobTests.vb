' Tunnels, settlements, building and utility damage and monitoring as a user reaches them from the main
' window (issue 26): the window's menu entries are clicked, and the dialogs they open are answered.
Public Class SettlementJobTests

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
        Main.MenuMain.Items.Cast(Of ToolStripMenuItem).SelectMany(Function(M) M.DropDownItems.Cast(Of ToolStripItem)).First(Function(I) I.Text = Text).PerformClick()
        Tm.Stop()
    End Sub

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
        Click(Main, "Add building...", Sub(F)
                                           If TypeOf F Is FRM_GenericInput Then CType(F, FRM_GenericInput).BTN_OK.PerformClick() Else F.Close()
                                       End Sub)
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

End Class
