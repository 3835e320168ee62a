Imports VALRANO.MOD_3D_Project

Public Class EmbankmentAndSubwayPlanTests

    ' Job: the plan's subway context menu "elevation profile" (FRM_DrawPlanNew.CNTM_SUB_ELEV_PROFILE_Click)
    ' opens the line's vertical cross section from the main window. A line 100 m long at elevation 80 in
    ' one construction section whose tunnel section is not defined is one tunnel stretch, 1 m above and below.
    <Fact>
    Public Sub SubwayLineElevationProfileShowsItsTunnelStretch()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.UpdateAllInModel(True)
        Dim U As New MOD_SubwayAlignment.SubwayAlignment("S1") With {.Name = "Line 1"}
        U.AddPoint(New Node3D With {.X = 0, .Y = 0, .Z = 80}, 0)
        U.AddPoint(New Node3D With {.X = 100, .Y = 0, .Z = 80}, 0)
        U.ConstructionSections.Add(New MOD_SubwayAlignment.SubwayConstructionSection With {.StationFrom = 0, .StationTo = 100, .TUNNEL_SECTION_TAG = "T1"})
        P3.SubwayLines.Add(U)
        Using Main As New FormMainNew
            Main.AddSubwayLineCrossSectionTab(0)
            Dim View As Form = Main.OwnedForms(0)
            Dim V As List(Of MOD_SubwayAlignment.SubwayVerticalViewItem) = View.Tag
            View.Dispose()
            Assert.Equal(1, V.Count)
            Assert.Equal({0.0, 100.0}, V(0).Xpos.ToArray)
            Assert.Equal({81.0, 81.0}, V(0).TOPZ.ToArray)
            Assert.Equal({79.0, 79.0}, V(0).BOTZ.ToArray)
        End Using
    End Sub

    ' Job: topography in a project file. Its points are triangulated as the project is read (File, Open,
    ' which also sets the plan's shading range) or as a grid, then "Topography: move design sections to the ground"
    ' lifts the section so its wall top meets the ground at 102.5 under the wall.
    <Fact>
    Public Sub DesignSectionsMoveToTheGroundOfTheTopoPointsOfAProjectFile()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.UpdateAllInModel(True)
        P3.Surfaces3D(0).TopoPoints = New VALRANO.calnotoCad.TopoPointCollection
        For Each XY In {-100, 100}.SelectMany(Function(x) {New VALRANO.calnotoCad.sVector3(x, -100, 102.5), New VALRANO.calnotoCad.sVector3(x, 100, 102.5)})
            P3.Surfaces3D(0).TopoPoints.Points.Add(XY)
        Next
        Dim F As String = IO.Path.GetTempFileName
        ModMain.SaveProjectFile(P3, F)
        P3 = ModMain.OpenProjectFile(F)
        IO.File.Delete(F)
        P3.GenerateInitialSurfaceDTM()
        Assert.Equal({102.0, 103.0}, {P3.TopoViewOptions.MinEL, P3.TopoViewOptions.MaxEL})
        P3.GenerateInitialSurfaceDTMGrid(2) ' "Topography: triangulate the points as a grid...": 2 x 2 points, one cell
        Assert.Equal(2, P3.Surfaces3D(0).SurfaceDtm.triangleList.Count)
        MOD_3D_Wizard.WizardDeepEX3D.MoveDesignSectionsForTopoGround(P3)
        Assert.Equal(102.5, P3.DesignSections(0).Staging(0).MyWall.Top, 6)
    End Sub

    ' Job: "Draw Embankment Alignment" on the plan (FRM_DrawPlanNew.Handle_Embankment_Alignment_Completed):
    ' after FRM_Embankment3D's OK each point of the line carries the section that the plan draws, the
    ' template's 10 m crest with 2:1 slopes down 15 m, 10 + 2 x 2 x 15 = 70 m wide across the line.
    <Fact>
    Public Sub EmbankmentDrawnOnThePlanGetsTheSectionsThePlanDraws()
        Dim P3 = TestProjects.SandProject()
        Dim U = TestProjects.EmbankmentLine(P3, 50)
        Dim Frm As FRM_Embankment3D = Nothing
        FormTests.OnDialog(Of FRM_Embankment3D)(Sub(F) F.BTN_OK.PerformClick(), Sub() Frm = New FRM_Embankment3D(U))
        Assert.True(Frm.GetVals)
        For Each P As MOD_UtilityLines.ItemLinePoint In U.Items(0).Items
            Assert.Equal(1, P.Sections.Count)
            Dim Outline = P.Sections(0).outer.PT
            Assert.Equal(70.0, Outline.Max(Function(v) v.Y) - Outline.Min(Function(v) v.Y), 6)
        Next
    End Sub

    ' Job: "Draw 2D design sections at embankment" (FRM_DrawPlanNew, condensed model) on an embankment
    ' 20 m long (crest El. 105 over 10 m, 2:1 sides, on ground at 100), then "... at tunnels" on a tunnel
    ' line beside it with the tunnel wizard's tunnel, every 10 m. Each embankment section's last stage
    ' rises at 2:1 from the toes 15 m either side of the line to the crest 5 m either side; each tunnel
    ' section has the wizard's construction stages; every section is analysed, and Save as and Open
    ' keep them all, the crest too. The template's soil is a second soil "Fill": under the crest the last
    ' stage has Fill above the original ground (at 104 and 101) and the boring's Sand below (at 99);
    ' stage 0, without the embankment, has Sand at the ground (100). The window draws the fill in Fill's
    ' colour in the last stage and none in stage 0.
    <Fact>
    Public Sub SectionsDrawnAtAnEmbankmentAndATunnelShowTheCrestAnalyseAndSave()
        Dim P3 = TestProjects.SandProject()
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Fill", .FR = 36, .Gt = 22, .Gd = 22, .Color = Color.LimeGreen}
        Dim U = TestProjects.EmbankmentLine(P3, 20)
        P3.EmbankmentTemplates(0).SOIL_INDEX = 2 ' Soil type "Fill"
        P3.EmbankmentLines.Add(U)
        MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(U, 10.0, 50.0, P3, -1, False, 0, 0, True)
        ModMain.nDesignSection = 1
        Try
            MainWindowTests.InMainWindow(P3, Sub(Main)
                Dim FillHatches = Function(n As Integer)
                                      P3.DesignSections(1).StageCur = n
                                      Main.ShowSection()
                                      Return Main.SectionProject.entities.hatches.Where(Function(h) h.layer = "SOIL" AndAlso h.fillColor = MOD_DrawDeepEX2D.getClosestDXFcolorByRGB(Color.LimeGreen)).Count
                                  End Function
                Assert.Equal({1, 0}, {FillHatches(1), FillHatches(0)})
                                             End Sub)
        Finally
            ModMain.nDesignSection = 0
        End Try
        P3.TunnelSections.Add(New MOD_Tunnels.TunnelSection(True))
        Dim T As New MOD_UtilityLines.UtilityNetwork(True)
        T.AddFromSurfaceLine(New ModBorings.SurfaceLine With {.PT = {New ModMain.Dpoint With {.X = 0, .Y = 100}, New ModMain.Dpoint With {.X = 20, .Y = 100}}}, 85, P3.TunnelSections(0), P3.GeneralInfo, P3.Linings)
        P3.UtilityNetworks.Add(T)
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 1"))
        Dim W As New Tunnel_Wizard(P3.DesignSections(0), True) ' "Generate construction stages and tunnel section with the FEM tunnel wizard?" Yes, Add
        W.addTunnels()
        W.Dispose()
        MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughTunnelRegularIntevals(T, 10.0, 50.0, P3, 0, True, W.tunnelinstanceref, -1)
        Dim Log As New TextBox With {.Multiline = True}
        For Each DS In P3.DesignSections
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
            Assert.True(DS.IsCalculated)
        Next
        Dim F As String = IO.Path.GetTempFileName
        ModMain.SaveProjectFile(P3, F)
        P3 = ModMain.OpenProjectFile(F)
        IO.File.Delete(F)
        Assert.Equal(5, P3.DesignSections.Length)
        For Each i In {1, 2}
            Dim S = P3.DesignSections(i).Stages.Last, Xc As Double = P3.DesignSections(i).Staging(0).MyWall.X
            Dim G = S.SurfaceL.Concat(S.SurfaceR).Select(Function(p) (Math.Round(p.X - Xc, 6), Math.Round(p.Y, 6))).ToList
            For Each P In {(-15.0, 100.0), (-5.0, 105.0), (5.0, 105.0), (15.0, 100.0)}
                Assert.Contains(P, G)
            Next
            Assert.Equal(105.0, G.Max(Function(p) p.Item2))
            Dim D = P3.DesignSections(i), SoilAt = Function(n As Integer, Z As Double) ModMain.SoilIndexAt_XYZ(n, Xc, Z, Nothing, D, False, P3.Soils, P3)
            Assert.Equal({2, 2, 1, 1}, {SoilAt(1, 104), SoilAt(1, 101), SoilAt(1, 99), SoilAt(0, 100)})
            Assert.Equal(P3.DesignSections(0).GetNumberOfStages, P3.DesignSections(i + 2).GetNumberOfStages) ' the wizard's stages, its tunnel in them
            Assert.Single(P3.DesignSections(i + 2).TunnelInstances)
        Next
    End Sub

    ' Job: the same command (condensed model) with the template's "Use wall" ticked: the project's wall
    ' section, stick-up top 106, embedded 6 below the base (ground 100, so the toe at 94), once without
    ' and once with the flood water that the command asks for (104.5 on the left, 100 on the right).
    ' Wall 0 stands at the crossing in the stage with the embankment only, and Analyze in the window
    ' gives its results there. The flood stands against it as given: 4.5 x 9.81 = 44.145 kPa more on
    ' the left at the toe, and a lower toe safety factor. Save as and Open keep the wall; without the
    ' tick the section has no wall.
    <Fact>
    Public Sub SectionDrawnAtAnEmbankmentWithAWallCarriesTheFlood()
        Dim ToeFS As New List(Of Double)
        For Each Flood In {False, True}
            Dim P3 = TestProjects.SandProject(), Log As String = ""
            Dim U = TestProjects.EmbankmentLine(P3, 10)
            P3.EmbankmentLines.Add(U)
            With P3.EmbankmentTemplates(0)
                .UseWall = True : .WallSectionIndex = 0 : .UseStickUpElevation = True : .WallTopEL = 106 : .WallEmbedBelowBase = 6
            End With
            MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(U, 10.0, 50.0, P3, -1, Flood, 104.5, 100, True)
            ModMain.nDesignSection = 1
            Try
                Log = MainWindowTests.AnalyzeInWindow(P3)
            Finally
                ModMain.nDesignSection = 0
            End Try
            Assert.Contains("Stage 1 (Stage 1)" & vbCrLf & "  Wall 0: moment max", Log)
            Dim R = P3.DesignSections(1).Staging(0).Wres
            Assert.Equal(If(Flood, 44.145, 0), R.WpresL(R.Nd, 1) - R.WpresR(R.Nd, 1), 6)
            ToeFS.Add(P3.DesignSections(1).Stages(1).ToeFS)
            Dim F As String = IO.Path.GetTempFileName
            ModMain.SaveProjectFile(P3, F)
            Dim DS = ModMain.OpenProjectFile(F).DesignSections(1), W = DS.Staging(0).MyWall
            IO.File.Delete(F)
            Assert.Equal({106.0, 94.0, 0}, {W.Top, W.Top - W.L, W.MyWallIndex})
            Assert.Equal({False, True}, DS.Stages.Select(Function(S) S.BaseWallIsActive))
        Next
        Assert.True(ToeFS(1) < ToeFS(0), String.Join(" ", ToeFS))
        Dim P4 = TestProjects.SandProject(), U4 = TestProjects.EmbankmentLine(P4, 10)
        P4.EmbankmentLines.Add(U4)
        MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(U4, 10.0, 50.0, P4, -1, False, 0, 0, True)
        Assert.False(P4.DesignSections(1).Stages.Any(Function(S) S.BaseWallIsActive))
    End Sub

    ' Job: the elevation profile of a line 100 m long through two stations that overlap, 40 to 60 m and
    ' 45 to 65 m: the tunnel runs in two stretches, 0 to 40 and 65 to 100, their points numbered on.
    <Fact>
    Public Sub SubwayLineElevationProfileRunsAroundOverlappingStations()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.UpdateAllInModel(True)
        Dim U As New MOD_SubwayAlignment.SubwayAlignment("S1") With {.Name = "Line 1"}
        U.AddPoint(New Node3D With {.X = 0, .Y = 0, .Z = 80}, 0)
        U.AddPoint(New Node3D With {.X = 100, .Y = 0, .Z = 80}, 0)
        U.ConstructionSections.Add(New MOD_SubwayAlignment.SubwayConstructionSection With {.StationFrom = 0, .StationTo = 100, .TUNNEL_SECTION_TAG = "T1"})
        For Each X0 In {40.0, 45.0}
            Dim St As New MOD_SubwayAlignment.StationTemplate(New Node3D With {.X = X0, .Y = 0, .Z = 80})
            St.addRectangle(20, 10)
            U.Stations.Add(St)
        Next
        P3.SubwayLines.Add(U)
        Using Main As New FormMainNew
            Main.AddSubwayLineCrossSectionTab(0)
            Dim View As Form = Main.OwnedForms(0)
            Dim V As List(Of MOD_SubwayAlignment.SubwayVerticalViewItem) = View.Tag
            View.Dispose()
            Dim T = V.Where(Function(I) I.TUNNEL_TAG = "T1").ToList
            Assert.Equal(2, T.Count)
            Assert.Equal({0.0, 40.0}, T(0).Xpos.ToArray)
            Assert.Equal({65.0, 100.0}, T(1).Xpos.ToArray)
            Assert.Equal({"P0, ST: 0", "P1, ST: 40", "P2, ST: 65", "P3, ST: 100"}, T.SelectMany(Function(I) I.MyLine.PT.Select(Function(N) N.Name)).ToArray)
        End Using
    End Sub

    ' Job: the subway line editor's "regenerate geotechnical section" (double-click a line on the plan)
    ' makes the line's long section, and refreshes it the next time. Two lines get a section each, with
    ' tags of their own, so refreshing the second one leaves the first line's section on its own path.
    <Fact>
    Public Sub EachSubwayLineRefreshesItsOwnLongSection()
        Dim P3 = TestProjects.SandProject()
        For Each Y In {0.0, 50.0}
            Dim U As New MOD_SubwayAlignment.SubwayAlignment("S" & Y)
            U.AddPoint(New Node3D With {.X = 0, .Y = Y, .Z = 80}, 0)
            U.AddPoint(New Node3D With {.X = 100, .Y = Y, .Z = 80}, 0)
            P3.SubwayLines.Add(U)
            FormTests.OnDialog(Of FRM_CrossSectionPlan)(Sub(F) F.BTN_OK.PerformClick(), Sub() MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(U, 0.0, 0, P3))
        Next
        MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(P3.SubwayLines(1), 0.0, 0, P3)
        Assert.Equal({"GEOS_0", "GEOS_1"}, P3.GeoSections.Select(Function(C) C.Tag))
        Assert.Equal({0.0, 50.0}, P3.GeoSections.Select(Function(C) C.Path.PT(0).Y))
    End Sub

    ' Job: "Draw Embankment Alignment" (or "Add Tunnel 3D") on the plan in a project with no embankment
    ' template, ended by Enter in the command box: the elevation prompt is cancelled, or answered OK and
    ' the template form cancelled, so no template, embankment or tunnel is added, and the next line
    ' drawn starts at its own first click.
    <Theory>
    <InlineData("PushDrawEmbankmentAlignment", True)>
    <InlineData("PushDrawEmbankmentAlignment", False)>
    <InlineData("PushAddTunnel3D", True)>
    Public Sub LineWithItsElevationOrTemplateCancelledAddsNothing(ByVal Command As String, ByVal CancelElevation As Boolean)
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            Dim Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim L = CType(GetType(FRM_DrawPlanNew).GetField("tempLINE", Flags).GetValue(V), ModBorings.SurfaceLine)
            L.PT = {New ModMain.Dpoint With {.X = 0, .Y = 0}, New ModMain.Dpoint With {.X = 50, .Y = 0}, New ModMain.Dpoint With {.X = 60, .Y = 0}}
            GetType(FRM_DrawPlanNew).GetField("ClickIs", Flags).SetValue(V, 3)
            Dim Tm As New Timer With {.Interval = 100}
            AddHandler Tm.Tick, Sub()
                                    For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Not F.Visible Then Continue For
                                        If TypeOf F Is FRM_GenericInput Then Call If(CancelElevation, CType(F, FRM_GenericInput).BTN_Cancel, CType(F, FRM_GenericInput).BTN_OK).PerformClick()
                                        If TypeOf F Is FRM_EmbankmentTemplate Then CType(F, FRM_EmbankmentTemplate).BTNCancel.PerformClick()
                                    Next
                                End Sub
            Tm.Start()
            DeepCommandManager.Activate(Command)
            GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(V.MTXT_Command, {New KeyEventArgs(Keys.Enter)})
            Tm.Stop()
            Assert.Empty(P3.EmbankmentTemplates)
            Assert.Empty(P3.EmbankmentLines)
            Assert.Empty(P3.UtilityNetworks)
            DeepCommandManager.Activate(Command)
            GetType(FRM_DrawPlanNew).GetMethod("Handle_ClickDrawTemporaryLine", Flags).Invoke(V, {5.0, 5.0, P3})
            DeepCommandManager.ResetAllCommand()
            Assert.Equal({5.0, 5.0}, L.PT.Select(Function(P) P.X))
        End Sub)
    End Sub

End Class
