Imports VALRANO.MOD_DesignSectionClass

' The section commands and the walls, footings and soils, each reached the way the main
' window and the text commands reach it, on the wizard's sand section (ground at 100, dig to 88,
' water at 95, tiebacks at 97 and 93).
Public Class SectionCommandTests

    ' Job: SPT records with depths and blow counts give the layers' soils. The record editor takes
    ' the tests in its grid; the main window's estimate (licensed) then averages them for the sand
    ' of the section's boring. The demo copy refuses it and leaves the soil as it was.
    <Fact>
    Public Sub SptRecordsGiveTheLayersSoilsBehindTheLicence()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        FormTests.OnDialog(Of FRM_SPT)(Sub(F)
                                           F.BTN_New.PerformClick()
                                           F.DGV_Points.Rows.Add("8", "22")
                                           F.DGV_Points.Rows.Add("2", "8")
                                           F.DGV_Points.Rows.Add("5", "14")
                                           F.BTN_OK.PerformClick()
                                       End Sub, Sub()
                                                    Dim E As New FRM_SPT(0, -1)
                                                End Sub)
        Assert.Equal({8.0, 14.0, 22.0}, P3.SPT_Records(0).DP.Select(Function(P) P.SPT).ToArray)
        DS.SPTindex = 0
        DS.Soil_Equation.SoilFrictionSPT_Equation = MOD_Soil_Equations.Soil_Equations.SoilFrictionSPT_Perko
        DS.Soil_Equation.EstimateE_FromSPT = True

        ModMain.RunInSilentMode = True
        Try
            Assert.Equal("", FormMainNew.EstimateSoilsFromSPT(0, False))
            Assert.Equal(32.0, P3.Soils(1).FR)
            ModMain.Enable_SoilEst = True
            Dim R As String = FormMainNew.EstimateSoilsFromSPT(0, False)
            Assert.Contains("Layer 1 from EL 100", R)
        Finally
            ModMain.Enable_SoilEst = False
            ModMain.RunInSilentMode = False
        End Try
        ' Perko: phi = 27 + 0.3 (N1)60 with (N1)60 up to 2 N60, so more than 27 and not 32 any more
        Assert.InRange(P3.Soils(1).FR, 27.5, 45.0)
        Assert.NotEqual(32.0, P3.Soils(1).FR)
        Assert.NotEqual(20000.0, P3.Soils(1).E)
    End Sub

    Private Shared Sub Command(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Text As String, Optional ByVal MyN As Integer = 0)
        ModMain.RunInSilentMode = True
        Try
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(Text), P3.DesignSections, 0, MyN, False)
        Finally
            ModMain.RunInSilentMode = False
        End Try
    End Sub

    ' Job: the section's items added by text command (Calculate > Text command). A raker goes on
    ' the wall; a tiedown hangs from the slab down to the elevation said; a pile stands free from
    ' its head to its tip; "replicate" repeats the tiedown along the slab at the spacing said.
    <Fact>
    Public Sub TextCommandsAddRakerTiedownPileAndReplicate()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim N0 As Integer = DS.Supports.Count
        ReDim P3.Slabs(0)
        P3.Slabs(0) = New MOD_ConcreteSections.ConcreteSection(2)
        Command(P3, "add raker at elevation 94")
        Assert.Equal(N0 + 1, DS.Supports.Count)
        Assert.Equal(94.0, DS.Supports(N0).Z)
        Command(P3, "add tiedown 80")
        Assert.Empty(DS.SupportElements)
        Command(P3, "add slab at elevation 89")
        Dim Slab = DS.Supports.Last
        Assert.Equal(3, Slab.Type)
        Command(P3, "add tiedown 80")
        Dim T = DS.SupportElements.Single
        Assert.Equal(Slab.Tag, T.ConnectStartItemTag)
        Assert.Equal(89.0 - 80.0, T.Lfree + T.Lfix, 3)
        Command(P3, "add pile 88 70 -5")
        Assert.Equal(4, DS.SupportElements(1).Type)
        Assert.Equal(70.0, DS.SupportElements(1).z2)
        Command(P3, "replicate 2")
        Assert.True(DS.SupportElements.Count > 2)
    End Sub

    ' Job: a footing on piles. Its editor lists the piles (position from the footing's centre,
    ' length); the section's analysis then shares the footing load among them and gives each pile
    ' its axial load and geotechnical capacity, which the main window lists (a section the demo copy
    ' analyses: one tieback at 98, dug to 96).
    <Fact>
    Public Sub FootingWithPilesGivesPileLoads()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        Dim F As New MOD_Footings.Footing
        F.SetDefault(-6, 99.5, 0, 0, Nothing, 2, Nothing, DS.GetNumberOfStages, P3)
        F.P(0) = 400 ' the load its editor shows at stage 0 and keeps in the stages that follow
        P3.Footings.Add(F)
        FormTests.OnDialog(Of FRM_Footing)(Sub(Fm)
                                               Fm.DGV_Piles.Rows.Add("A", "-0.5", "0", "12", "0")
                                               Fm.DGV_Piles.Rows.Add("B", "0.5", "0", "12", "0")
                                               Fm.BTN_OK.PerformClick()
                                           End Sub, Sub()
                                                        Dim E As New FRM_Footing(0, 0, 2, 0, False, -1, -1, -1, 0)
                                                    End Sub)
        Assert.Equal(2, F.Piles.Count)
        Assert.Equal(12.0, F.Piles(1).Pile.GetLength, 6)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Results.FootPileRes.Single.PileRes
        Dim n As Integer = DS.GetNumberOfStages
        Assert.Equal(400.0, R(0).Fx(n) + R(1).Fx(n), 1)
        Assert.True(R(0).PultGEO(n) > 0)
        Assert.Contains("Footing 1, pile A", FormMainNew.FootingPileLoads(DS))
    End Sub

    ' Job: sheet-pile corrosion. The cantilever sheet-pile wall of DeepCalculatorTests (dug 2 and
    ' 4 below the ground at 100) needs PZ 22; with corrosion switched on in its screen (0.8 cm of flange
    ' thickness lost in every zone) the flange left carries less, and a heavier section is required.
    <Fact>
    Public Sub SheetPileCorrosionRequiresAHeavierSection()
        Dim P3 = TestProjects.SandProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        DS.AddStage(P3)
        Command(P3, "excavate right 2", 1)
        Command(P3, "excavate right 4", 2)
        FormTests.OnDialog(Of FRM_SheetPileCorrosion)(Sub(F)
                                                          For Each Name In {"ExamineCorrosion", "AnalysisType", "ThickLossSplashZone", "ThickLossSoil", "ThickLossIntertidalZone"}
                                                              F.DGV.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = Name).Cells(1).Value = If(Name = "ExamineCorrosion", "True", If(Name = "AnalysisType", "1", "0.8"))
                                                          Next
                                                          F.BTN_OK.PerformClick()
                                                      End Sub, Sub()
                                                                   Dim E As New FRM_SheetPileCorrosion(0, 0)
                                                               End Sub)
        Assert.True(DS.Staging(0).S(2).SheetPileCorrosionSettings.ExamineCorrosion)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Assert.True(DS.ReqWall_IsDetermined(0), Log.Text)
        Assert.NotEqual("PZ 22", DS.ReqWall(0).Sheet.Designation)
        Assert.True(DS.ReqWall(0).Sheet.Sxx > 973)
    End Sub

    ' Job: the helical catalogue (helical-anchor screen, catalogue button, "No": add). The shipped
    ' catalogue's sections are added after the user's own, converted from inches to cm.
    <Fact>
    Public Sub HelicalCatalogueAddsItsSectionsToTheUsers()
        Dim H() As MOD_Helical.Helical_Anchor = {New MOD_Helical.Helical_Anchor With {.Name = "Mine"}}
        MOD_Helical.Import_Magnum(H, 2)
        Assert.Equal(5, H.Length)
        Assert.Equal("Mine", H(0).Name)
        Assert.Equal("HP 3-1/2 x 0.300", H(3).Name)
        Assert.Equal(3.5 * 2.54, H(3).Dp, 2)
    End Sub

    ' Job: the helical-anchor screen, shaft thickness of a 10 cm pipe changed from 0.25 to 0.5 cm and
    ' "Yes" to recalculating, then OK: the ring's section modulus pi (D^4 - d^4) / (32 D) with d = 9 is
    ' pi 3439 / 320 = 33.8, shown to 0 decimals in SI.
    <Fact>
    Public Sub HelicalScreenRecalculatesTheShaftModulus()
        Dim P3 = TestProjects.SandProject()
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor With {.Name = "H", .Dp = 10, .Tp = 0.25}
        Dim Yes As New Timer With {.Interval = 100}
        AddHandler Yes.Tick, Sub()
                                 For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                     If F.Visible AndAlso F.GetType.Name.Contains("MessageBox") Then F.Controls.OfType(Of Button).First(Function(B) B.Text = "Yes" Or B.Text = "OK").PerformClick()
                                 Next
                             End Sub
        FormTests.OnDialog(Of FRM_Helical)(Sub(D)
                                               Yes.Start()
                                               D.TXT_Tp.Focus()
                                               D.TXT_Tp.Text = "0.5"
                                               D.BTNOk.Focus()
                                               D.BTNOk.PerformClick()
                                           End Sub, Sub()
                                                        Dim E As New FRM_Helical(0, 0)
                                                    End Sub)
        Yes.Dispose()
        Assert.Equal(34.0, P3.HelicalAnchors(0).Sxx)
    End Sub

    ' Job: an MSE wall added by text command and analysed. A 4 m block wall in the sand (phi 32,
    ' gamma 20) with L = 0.7 H: Ka = tan^2(29) = 0.3073, sliding 2 L tan(phi) / (Ka H) = 2.847,
    ' overturning 3 L^2 / (Ka H^2) = 4.784, bearing on B' = L - Ka H^2 / (3 L) with
    ' Ngamma = 2 (Nq + 1) tan(phi) = 30.22: 0.5 gamma B'^2 Ngamma / W = 6.62.
    <Fact>
    Public Sub MseWallAddedByCommandGivesItsExternalStability()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Command(P3, "add mse wall 100 96 -15")
        Dim M = DS.MSEwalls.Single
        Assert.Equal(100.0, M.Ptop.Y, 6)
        Assert.Equal(96.0, M.Pbot.Y, 6)
        Dim R = MOD_MSE.CalculateMSEwallStability(M, DS, P3)
        Assert.NotEmpty(R)
        Assert.Equal(2.847, M.FS_SLIDE(0), 3)
        Assert.Equal(4.784, M.FS_ROT(0), 3)
        Assert.Equal(6.62, M.FS_Bearing(0), 2)
    End Sub

    ' Job: a soil layer made by text command between the two elevations said. Its top at 95.5
    ' splits the boring's sand there, and the new sand takes the boring from 95.5 down to 90; the
    ' sand below 90 stays as it was.
    <Fact>
    Public Sub TextCommandMakesASoilLayerBetweenTwoElevations()
        Dim P3 = TestProjects.WizardProject()
        Dim B As MOD_BoringClass.Boring = P3.Borings(P3.DesignSections(0).BoringIndex)
        Dim T = System.Threading.Tasks.Task.Run(Sub() Command(P3, "create dense sand layer top 95.5 bottom 90"))
        Assert.True(T.Wait(60000), "the command did not end")
        Dim iNew As Integer = P3.Soils.GetUpperBound(0)
        Assert.Equal({100.0, 95.5, 90.0}, Enumerable.Range(1, B.Nlayers).Select(Function(i) B.MyLayers(i).EL).ToArray)
        Assert.Equal({1, iNew, 1}, Enumerable.Range(1, B.Nlayers).Select(Function(i) B.MyLayers(i).LayerIndx).ToArray)
    End Sub

    ' Job: backfill between two walls (Calculate > Text command). The ground between them rises by
    ' the amount said, but at the second wall it stops at that wall's top.
    <Fact>
    Public Sub BackfillBetweenTwoWallsStopsAtTheSecondWallsTop()
        Dim P3 = TestProjects.SandProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Command(P3, "add right wall")
        Assert.True(DS.UseRightWall)
        Dim Top As Double = DS.Staging(1).MyWall.Top, G As Double = DS.Staging(0).S(0).SurfaceR(0).Y
        Command(P3, "backfill centre 2")
        Assert.Equal(G + 2, DS.Staging(0).S(0).SurfaceR(0).Y, 6)
        Assert.Equal(Math.Min(G + 2, Top), DS.Staging(1).S(0).SurfaceL.Last.Y, 6)
    End Sub

    ' Job: a wall condition set through the command center on the right wall (wall 1) alone, in
    ' stage 0: that wall's stage takes it, the left wall keeps its own and the index stays 1.
    <Fact>
    Public Sub WallConditionGoesToTheWallNamed()
        Dim P3 = TestProjects.SandProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Command(P3, "add right wall")
        Dim W As Integer = 1
        Dim CC As New MOD_DeepCommandCenter.DeepCommandCenters
        CC.ApplyWallConditionDS(P3.DesignSections, 0, W, 0, 1, False, False, False, False)
        Assert.Equal(1, DS.Staging(1).S(0).WallConditions)
        Assert.Equal(0, DS.Staging(0).S(0).WallConditions)
        Assert.Equal(1, W)
    End Sub

End Class
