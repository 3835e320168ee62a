Imports System.Threading
Imports VALRANO.MOD_DesignSectionClass

''' <summary>
''' The main window (FormMainNew) as a user works in it: text commands on the current stage, the
''' section drawing of that stage, the analysis results in the window and the drawing, and the
''' items picked in the drawing.
''' </summary>
Public Class MainWindowTests

    ' Calculate > Analyze in the main window over P3 (CalculateCurrentSection); the window's log.
    Friend Shared Function AnalyzeInWindow(ByVal P3 As MOD_3D_Project.Project3D_Deep) As String
        Dim Log As String = ""
        InMainWindow(P3, Sub(Main)
                             Main.CalculateCurrentSection()
                             Log = Main.TXT_Anal_PRG.Text
                         End Sub)
        Return Log
    End Function

    ' The main window over project P3 with the plan the start gives, run on a thread of its own as
    ' the program runs it: Act works in it once it shows, and what fails there fails the test. The
    ' sections are deeper than the demo copy allows, so the tests run as a licensed copy would.
    Friend Shared Sub InMainWindow(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Act As Action(Of FormMainNew))
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.UpdateAllInModel(True)
        ModMain.VersionDemo = False
        Dim Failure As Exception = Nothing
        Dim T As New Thread(Sub()
                                Dim Main As New FormMainNew
                                AddHandler Main.Shown, Sub()
                                                           Try
                                                               Act(Main)
                                                           Catch ex As Exception
                                                               Failure = ex
                                                           End Try
                                                           Main.Close()
                                                       End Sub
                                Application.Run(Main)
                            End Sub)
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True ' a window left open ends with the test run
        T.Start()
        Assert.True(T.Join(120000))
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    ' Job: adding a strut by text command ("add strut 2") to the section of the program's start
    ' (ModMain.Main). The start's strut section is a W14X48 of the steel table (35.05 cm deep in
    ' SI), the strut reaches Lfix = 2/3 x 18 = 12 m from the wall, and the section with it is drawn.
    <Fact>
    Public Sub StrutAddedToTheStartSectionIsDrawn()
        Dim T As Thread = Nothing
        Dim Main As FormMainNew = StartedProgram(T)
        Main.Invoke(Sub() Main.RunTextCommand("add strut 2", False))
        Dim P3 = MOD_3D_Project.Project3D, SP = P3.DesignSections(0).Supports.Last
        Assert.Equal(35.05, P3.Struts(0).BM.D, 2)
        Assert.Equal(MOD_Supports.SupportType.Strut, CType(SP.Type, MOD_Supports.SupportType))
        Assert.Equal(98.0, SP.Z, 6)
        Assert.Equal(12.0, SP.Lfree, 6)
        Assert.True(Main.SectionProject.entities.lines.Count > 0)
        Main.Invoke(Sub() Main.Close())
        Assert.True(T.Join(30000))
        ModMain.VersionDemo = False ' as in StartTests: the other tests build their projects as a fresh process's globals hold them
    End Sub

    ' Job: a slab added by text command to the start's section dug 4 m, then Analyze. The start's
    ' slab section is per metre of wall (Bf 100 cm), so the slab's spacing is 1 and the window gives
    ' its load: by hand 54.0 kN/m (Rankine, phi 30, gamma 18: active less passive down to 0.5 m
    ' below the dig).
    <Fact>
    Public Sub SlabAddedToTheStartSectionCarriesItsLoad()
        Dim T As Thread = Nothing
        Dim Main As FormMainNew = StartedProgram(T)
        Main.Invoke(Sub()
                        Main.RunTextCommand("excavate right 4", False)
                        Main.RunTextCommand("add slab at elevation 97", False)
                        Main.CalculateCurrentSection()
                    End Sub)
        Dim SP = MOD_3D_Project.Project3D.DesignSections(0).Supports(0)
        Assert.Equal(1.0, SP.S)
        Assert.Equal(54.0, Math.Abs(SP.Fx(0)), 0)
        Assert.Contains("Support 0 (slab at 97 m): load " & Math.Round(SP.Fx(0), 2) & " kN, " & Math.Round(SP.Fx(0), 2) & " kN/m", CStr(Main.Invoke(Function() Main.TXT_Anal_PRG.Text)))
        Main.Invoke(Sub() Main.Close())
        Assert.True(T.Join(30000))
        ModMain.VersionDemo = False
    End Sub

    ' The program's start (ModMain.Main) on thread T, the cloud licence refused as in StartTests:
    ' its main window once it shows.
    Private Shared Function StartedProgram(ByRef T As Thread) As FormMainNew
        MOD_DeepEXcloud.DXremote.UserName = "user"
        MOD_DeepEXcloud.DXremote.Pass = "pass"
        MOD_DeepEXcloud.DXremote.actCode = "code"
        MOD_DeepEXcloud.DXremote.SaveToFile(ModMain.ParentDirectory & MOD_DeepEXcloud.DXremote.Fname)
        MOD_3D_Project.Project3D = New MOD_3D_Project.Project3D_Deep
        ModMain.MyMainForm = Nothing
        T = New Thread(Sub() ModMain.Main())
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True ' a window left open ends with the test run
        T.Start()
        ' Mono shows the window's handle (IsHandleCreated) before it names the window's thread, and until
        ' then Invoke runs on the calling thread: wait until Invoke goes to the window's thread.
        Dim Deadline As Date = Now.AddSeconds(60)
        While (ModMain.MyMainForm Is Nothing OrElse Not ModMain.MyMainForm.InvokeRequired OrElse Not ModMain.MyMainForm.Visible) And Now < Deadline
            Thread.Sleep(2000)
            If ModMain.MyMainForm Is Nothing Then Process.Start("xdotool", "key Return").WaitForExit()
        End While
        Return ModMain.MyMainForm
    End Function

    ' Job: the stages of the main window. A text command acts on the current stage: "add stage"
    ' makes the new stage current, its tab shows in the plan and the drawing shows it; "excavate
    ' right 1" then digs that stage 1 deeper, to 87, and leaves the one before at 88. Picking a stage tab in
    ' the plan makes that stage current and draws it.
    <Fact>
    Public Sub TextCommandsAndTheDrawingFollowTheCurrentStage()
        InMainWindow(TestProjects.WizardProject(), Sub(Main)
            Dim DS As DesignSection = MOD_3D_Project.Project3D.DesignSections(0)
            Dim n As Integer = DS.GetNumberOfStages + 1
            Main.RunTextCommand("add stage")
            Assert.Equal(n, DS.StageCur)
            Assert.Equal(n, Main.PlanView.TBC_Stages.SelectedIndex)
            Assert.Equal(n, Main.SectionProject.getCurrentSection.currentStageIndex)
            Main.RunTextCommand("excavate right 1")
            Assert.Equal(87.0, DS.Staging(0).S(n).SurfaceR(0).Y, 6)
            Assert.Equal(88.0, DS.Staging(0).S(n - 1).SurfaceR(0).Y, 6)
            Main.PlanView.TBC_Stages.SelectedIndex = 1
            Assert.Equal(1, DS.StageCur)
            Assert.Equal(1, Main.SectionProject.getCurrentSection.currentStageIndex)
                         End Sub)
    End Sub

    ' Job: Calculate > Analyze in the main window. The window's log lists, for each stage, the
    ' wall's moments, shears, deflection and toe safety factor and the tiebacks' loads and check ratios, as the
    ' section's results hold them, and the drawing turns to the view with the result diagrams.
    <Fact>
    Public Sub AnalysisResultsAreShownInTheWindowAndTheDrawing()
        InMainWindow(TestProjects.WizardProject(), Sub(Main)
            Dim DS As DesignSection = MOD_3D_Project.Project3D.DesignSections(0)
            Main.CalculateCurrentSection()
            Main.ShowSection()
            Dim n As Integer = DS.GetNumberOfStages, R = DS.Staging(0).Wres, SP = DS.Supports(1)
            Dim Log As String = Main.TXT_Anal_PRG.Text
            Assert.Contains("Wall 0: moment max " & Math.Round(R.MmaxST(n), 2) & " / min " & Math.Round(R.MminST(n), 2) & " kN-m/m, shear max " & Math.Round(R.VmaxST(n), 2), Log)
            Assert.Contains("toe safety factor " & Math.Round(DS.Staging(0).S(n).ToeFS, 3), Log)
            Assert.Contains("Support 1 (tieback at 93 m): load " & Math.Round(SP.Fx(n), 2) & " kN, " & Math.Round(SP.Fx(n) / SP.S, 2) & " kN/m along the wall, structural check " & SP.StressCheckSTR(n) & ", geotechnical check " & SP.StressCheckGEO(n), Log)
            Assert.True(Math.Abs(SP.Fx(n)) > 1.0)
            Assert.Equal(CalnotoCad.classProject.VIEW_TYPE_PRESSURE, Main.SectionProject.viewType)
            Assert.True(Main.SectionProject.renderedDiagramsWidth > 0)
                         End Sub)
    End Sub

    ' Job: picking items in the section drawing (MOD_DetectItems). A point on the wall and one on
    ' the upper tieback, as the drawing maps them to the screen, find the wall and support 0; the
    ' context action "inactive in this stage" turns each off in the current stage only.
    <Fact>
    Public Sub ItemsPickedInTheDrawingTakeTheirContextActions()
        InMainWindow(TestProjects.WizardProject(), Sub(Main)
            Dim DS As DesignSection = MOD_3D_Project.Project3D.DesignSections(0)
            Dim n As Integer = DS.GetNumberOfStages
            Main.PlanView.TBC_Stages.SelectedIndex = n
            Dim Tr = Main.SectionUI.draw_transform, W = DS.Staging(0).MyWall, SP = DS.Supports(0)
            Dim Screen = Function(X As Double, Z As Double) New Point(CInt(X * Tr.scale + Tr.dx), CInt(Tr.dy - Z * Tr.scale))
            Dim A As Double = SP.Angle * Math.PI / 180, L As Double = (SP.Lfree + SP.Lfix) / 2
            Dim P As Point = Screen(SP.X - L * Math.Cos(A), SP.Z - L * Math.Sin(A))
            Main.ItemKind = Main.ItemAt(P.X, P.Y, Main.ItemIndex)
            Assert.Equal("support", Main.ItemKind)
            Assert.Equal(0, Main.ItemIndex)
            Main.ItemCommand(2)
            Assert.False(SP.IsActive(n))
            Assert.True(SP.IsActive(n - 1))
            P = Screen(W.X + 0.25, W.Top - W.L + 1)
            Main.ItemKind = Main.ItemAt(P.X, P.Y, Main.ItemIndex)
            Assert.Equal("wall", Main.ItemKind)
            Main.ItemCommand(2)
            Assert.False(DS.Staging(0).S(n).BaseWallIsActive)
            Assert.True(DS.Staging(0).S(n - 1).BaseWallIsActive)
                         End Sub)
    End Sub

    ' Job: a design section double-clicked on the plan becomes the current one (the plan stores its
    ' index for the window): the drawing shows it and Analyze acts on it. The sections are those drawn
    ' at an embankment; the click is on the section line, away from the embankment.
    <Fact>
    Public Sub SectionDoubleClickedOnThePlanBecomesTheCurrentOne()
        Dim P3 = TestProjects.WizardProject()
        Dim U = TestProjects.EmbankmentLine(P3, 20)
        P3.EmbankmentLines.Add(U)
        MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(U, 10.0, 50.0, P3, -1, False, 0, 0, True)
        Try
            InMainWindow(P3, Sub(Main)
                Dim V As FRM_DrawPlanNew = Main.PlanView
                V.Refresh()
                Dim G = P3.DesignSections(1).MyPlanDetect.GRP.PathPoints, A = G.First, B = G.Last
                Dim Pt As New Point(CInt(A.X + 0.1 * (B.X - A.X)), CInt(A.Y + 0.1 * (B.Y - A.Y)))
                For Each Name In {"OnMouseMove", "OnMouseDoubleClick"}
                    GetType(Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, {New MouseEventArgs(MouseButtons.Left, 2, Pt.X, Pt.Y, 0)})
                Next
                Assert.Equal(1, ModMain.nDesignSection)
                Assert.Equal(1, Main.SectionProject.currentSectionIndex)
                Main.CalculateCurrentSection()
                Assert.True(P3.DesignSections(1).IsCalculated)
                Assert.False(P3.DesignSections(0).IsCalculated)
                             End Sub)
        Finally
            ModMain.nDesignSection = 0
        End Try
    End Sub

    ' Fault: Design section > Pile settings... with the second section current opened the pile
    ' settings at the section's index, past the project's one pile setting, and threw.
    <Fact>
    Public Sub PileSettingsOpenWithTheSecondSectionCurrent()
        Dim P3 = TestProjects.WizardProject()
        Dim U = TestProjects.EmbankmentLine(P3, 20)
        MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(U, 10.0, 50.0, P3, -1, False, 0, 0, True)
        MOD_Piles.Reset_PileSettings(2)
        ModMain.nDesignSection = 1
        Try
            InMainWindow(P3, Sub(Main)
                Dim Item = CType(Main.MenuMain.Items(1), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(I) I.Text = "Pile settings...")
                FormTests.OnDialog(Of FRM_PileSettings)(Sub(F) F.BTNok.PerformClick(), Sub() Item.PerformClick())
                             End Sub)
        Finally
            ModMain.nDesignSection = 0
        End Try
    End Sub

    ' Job: the FE stress contour values after the FE analysis of a section (DesignSection.PerformFEM,
    ' on the section of FemTests): the stresses, heads and pore pressures at the mesh nodes of each
    ' calculated stage go to the calculation log, a header row and then three rows a mesh triangle.
    <Fact>
    Public Sub FemStressContourValuesOfEachStageGoToTheCalculationLog()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .gt = 20, .gd = 19, .E = 30000, .v = 0.3, .c = 1},
                                          New MOD_Tiebacks.Tieback With {.Name = "Tieback 1", .Nstrands = 4, .Afree = 5.6, .Fy = 1860, .Dfix = 15})
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 80.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Dim DS As DesignSection = P3.DesignSections(0), Scratch As New MOD_ScratchWriter.ScratchWriter
        DS.PassWallInstanceToResultsAllWalls(P3)
        DS.PerformFEM(0, DS, P3.Soils, Scratch)
        Dim n As Integer = DS.GetNumberOfStages
        Assert.True(DS.Stages(n).FEM_IsCalculated)
        Dim Lines As List(Of String) = Scratch.Text.ToString.Split({vbLf}, StringSplitOptions.None).Select(Function(L) L.TrimEnd(vbCr)).ToList
        Dim i As Integer = Lines.IndexOf("FEM stresses at the mesh nodes, stage " & n)
        Assert.True(i > 0)
        Assert.StartsWith(vbTab & "element id" & vbTab & "node id" & vbTab & "X (m)" & vbTab & "Z (m)" & vbTab & "sxx,eff (kPa)", Lines(i + 1))
        Dim Row() As String = Lines(i + 2).Split(vbTab)
        Assert.Equal({"0", "1"}, Row.Take(2).ToArray)
        Assert.Equal(12, Row.Length)
    End Sub

    ' Job: the result diagrams of a pile support element (MOD_DrawHelicalPileResults) over the
    ' section drawing of an analysed section: a strut at 99 resting on a helical pile from 99 to 86
    ' at X 3 beside a 4 m dig (as in WedgeTests). The diagrams the window shows (DrawMyResults) are
    ' drawn along the pile: without them the drawing differs there, and nowhere else.
    <Fact>
    Public Sub PileResultsAreDrawnAlongThePileOverTheAnalysedSection()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .C = 0, .gt = 19, .gd = 19})
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 1, False)
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor With {.Dp = 10}
        P3.HelicalAnchors(0).MyPlates(0).Dh = 30
        MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W14X48", P3.Struts(0).BM, False, 2, False)
        Dim CC = MOD_DeepCommandCenter.DeepCommandCenter
        CC.AddStrut(P3, DS, 0, 1, 0, 99.0)
        CC.AddSupportElementPile(P3, DS.SupportElements, New Double() {3.0, 3.0}, New Double() {99.0, 86.0}, 1, DS, New List(Of String) From {DS.Supports(0).Tag}, False)
        DS.SupportElements(0).MyPile.Pile.isHelical = True
        InMainWindow(P3, Sub(Main)
            Main.CalculateCurrentSection()
            Main.PlanView.TBC_Stages.SelectedIndex = 1
            Main.ShowSection()
            Assert.True(DS.SupportElements(0).MyRes.ResultsExist(1))
            Dim Shot = Function() As Bitmap
                           Dim B As New Bitmap(Main.PIC_Section.Width, Main.PIC_Section.Height)
                           Main.PIC_Section.DrawToBitmap(B, New Rectangle(0, 0, B.Width, B.Height))
                           Return B
                       End Function
            Dim Shown As Bitmap = Shot()
            For Each i As Integer In {0, 8, 9, 10}
                DrawMyResults(i) = False
            Next
            Dim Without As Bitmap = Shot()
            Dim T = Main.SectionUI.draw_transform, Xpile As Double = 3 * T.scale + T.dx
            Dim Near As Integer = 0, Far As Integer = 0
            For x As Integer = 0 To Shown.Width - 1
                For y As Integer = 0 To Shown.Height - 1
                    If Shown.GetPixel(x, y) = Without.GetPixel(x, y) Then Continue For
                    If Math.Abs(x - Xpile) < 100 Then Near += 1 Else Far += 1
                Next
            Next
            Assert.True(Near > 0)
            Assert.Equal(0, Far)
                         End Sub)
    End Sub

End Class
