Imports VALRANO.MOD_DesignSectionClass

Public Class DesignSectionTests

    ' A small SI project: one wall section, one tieback and one strut section, one sand (soil 1)
    ' and boring 1 made of it from elevation 100, three soil codes, and one design section.
    Private Shared Function NewProject() As MOD_3D_Project.Project3D_Deep
        Return TestProjects.SandProject()
    End Function

    ' Job: build a design section with FRM_Wizard without its dialog. Ground at 100, excavation
    ' to 88, water at 95, tiebacks at 97 and 93, 6 of embedment: the wall stands from 100 to 82;
    ' stage 0 is the untouched ground, each support has a dig stage and an install stage, and the
    ' last stage digs to 88; the water is at 95 behind the wall and at the dig level in front.
    <Fact>
    Public Sub WizardWithoutDialogBuildsStagesSupportsAndSoilsFromTheNumbers()
        Dim P3 = NewProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 95.0, New List(Of Double) From {97.0, 93.0}, 2.5, 6.0)
        Dim DS As DesignSection = P3.DesignSections(0)

        Assert.Equal(100.0, DS.Staging(0).MyWall.Top, 6)
        Assert.Equal(18.0, DS.Staging(0).MyWall.L, 6)
        Assert.Equal(0, DS.GetNumberOfWalls())

        Assert.Equal(2, DS.Supports.Count)
        Assert.Equal(New Double() {97.0, 93.0}, DS.Supports.Select(Function(s) CDbl(s.Z)).ToArray())
        Assert.Equal(New Integer() {2, 4}, DS.Supports.Select(Function(s) DS.GetSupportFirstStage(s)).ToArray())

        Assert.Equal(5, DS.GetNumberOfStages())
        Assert.Equal(100.0, DS.GetExcavationLevel(0, 0), 6)
        Assert.Equal(96.5, DS.GetExcavationLevel(0, 1), 6)
        Assert.Equal(92.5, DS.GetExcavationLevel(0, 3), 6)
        Assert.Equal(88.0, DS.GetExcavationLevel(0, 5), 6)
        Assert.Equal(95.0, DS.Water(0, 5).Z, 6)
        Assert.Equal(88.0, DS.Water(0, 5).Zexc, 6)

        Assert.Equal(1, DS.BoringIndex)
        Dim Layer = P3.Borings(DS.BoringIndex).MyLayers(1)
        Assert.Equal("Sand", P3.Soils(Layer.LayerIndx).Name)
    End Sub

    ' Job: the wizard's tieback prestress (water at 80, below the dig). Tiebacks at 97 and 93 under
    ' ground 100, dug to 88, both at 20 degrees: the top one carries half the gap below it (2) and
    ' three quarters of the 3 above it, 4.25 in all; the lower one half of the gaps above and below
    ' it, 2 + 2.5. Both loads are taken along the anchor, so their prestresses stand as 4.5 to 4.25.
    <Fact>
    Public Sub WizardTiebackPrestressFollowsEachTiebacksShareOfTheWall()
        Dim P3 = NewProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 80.0, New List(Of Double) From {97.0, 93.0}, 2.5, 6.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim P = DS.Supports.Select(Function(s) CDbl(s.Prestress(DS.GetSupportFirstStage(s)))).ToArray()
        Assert.True(P(0) > 0)
        Assert.Equal(4.5 / 4.25, P(1) / P(0), 2)
    End Sub

    ' Job: the wizard's triangular surcharge on the wall. 20 at the top fading to nothing 30 below
    ' it, on a wall 18 long from 100: the load is cut at the wall bottom (82), where it is 20 * 12 / 30.
    <Fact>
    Public Sub WizardTriangularSurchargeLongerThanTheWallIsCutAtTheWallBottom()
        Dim P3 = NewProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 95.0, New List(Of Double) From {97.0, 93.0}, 2.5, 6.0)
        Wiz.RB_Q_triangular.Checked = True
        Wiz.TXT_LQ_Triang.Text = "30"
        Wiz.TXT_Qtriang.Text = "20"
        Wiz.GenerateMyWizardModel()
        Dim Q = P3.DesignSections(0).Surcharges(0)
        Assert.Equal(82.0, Q.Z(1, 1), 6)
        Assert.Equal(20.0, Q.qX(0, 1), 6)
        Assert.Equal(8.0, Q.qX(1, 1), 6)
    End Sub

    ' Job: build a design section with FRM_Wizard's dialog, as Design section > Wizard... opens it:
    ' the user presses Next through its pages and OK on the last. The dialog's own entries (SI):
    ' ground at the wall top, excavation 20 deep, one support row 2 deep dug 2.5 deep: stage 0 is
    ' the ground as it stands, stage 1 digs to 2.5, stage 2 sets the support, stage 3 digs to 20.
    <Fact>
    Public Sub WizardDialogBuildsTheSectionWhenTheUserPressesNextToTheEnd()
        Dim P3 = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Top As Double = DS.Staging(0).MyWall.Top
        Dim Pages As Integer = 0
        Dim Tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                    ' A message on the way (a library file not found) is acknowledged.
                                    If F.GetType.Name.Contains("MessageBox") AndAlso F.Visible Then F.Close() : Exit For
                                    If TypeOf F Is FRM_Wizard AndAlso F.Visible Then
                                        Tm.Stop()
                                        Dim BtnNext As Button = CType(F.Controls.Find("BTN_Next", True)(0), Button)
                                        While F.DialogResult = DialogResult.None And Pages < 20
                                            BtnNext.PerformClick()
                                            Pages += 1
                                        End While
                                        If F.DialogResult = DialogResult.None Then F.Close()
                                        Exit For
                                    End If
                                Next
                            End Sub
        Tm.Start()
        FormTests.OnDialog(Of Form)(Nothing, Sub()
                                                 Dim Wiz As New FRM_Wizard(0)
                                             End Sub)
        Tm.Dispose()
        Assert.Equal(3, DS.GetNumberOfStages())
        Assert.Equal(1, DS.Supports.Count)
        Assert.Equal(Top - 2, DS.Supports(0).Z, 6)
        Assert.Equal(2, DS.GetSupportFirstStage(DS.Supports(0)))
        Assert.Equal(Top - 2.5, DS.GetExcavationLevel(0, 1), 6)
        Assert.Equal(Top - 20, DS.GetExcavationLevel(0, 3), 6)
    End Sub

    ' Job: edit the model through DeepCommandCenters. A stage added to a section with a tieback
    ' and a surcharge gives both a new stage entry; a right wall is added and deleted again.
    <Fact>
    Public Sub CommandCentreAddsStageSupportSurchargeAndWall()
        Dim P3 = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim CC = MOD_DeepCommandCenter.DeepCommandCenter
        Dim Stage0 As Integer = 0
        Dim Wall0 As Integer = 0

        CC.AddTieback(P3, DS, Stage0, Stage0, Wall0, 3.0, True)
        Assert.Equal(1, DS.Supports.Count)
        CC.AddNewSurfaceSurcharge(DS.Surcharges, DS.MyWall(0).X - 10, 0, DS.MyWall(0).X - 2, 0, 10, 0, DS, Stage0)
        Assert.Equal(1, DS.Surcharges.Count)

        CC.AddStageDS(DS, P3)
        Assert.Equal(1, DS.GetNumberOfStages())
        Assert.Equal(1, DS.StageCur)
        Assert.True(DS.Supports(0).IsActive(1))
        Assert.True(DS.Surcharges(0).IsActive(1))
        Assert.Equal(DS.Surcharges(0).qZ(0, 0), DS.Surcharges(0).qZ(0, 1), 9)

        CC.ADD_RIGHTWALL(DS, P3)
        Assert.Equal(1, DS.GetNumberOfWalls())
        Assert.True(DS.UseRightWall)
        Assert.Equal(2, DS.Staging(1).S.Count)
        Dim W1 As Integer = 1
        CC.DELETE_WALL(W1, DS, Stage0, P3)
        Assert.Equal(0, DS.GetNumberOfWalls())
        Assert.False(DS.UseRightWall)
        Assert.Equal(1, DS.Supports.Count)
    End Sub

    ' Job: typed commands go to the command centre as the main window's command box hands them on:
    ' "add stage" appends stage 1, "excavate right 4" lowers its ground in front of the wall by 4
    ' (stage 0 keeps its ground), "water left 3" sets its water behind the wall 3 below the wall top.
    <Fact>
    Public Sub TextCommandsAddAStageExcavateAndSetTheWater()
        Dim P3 = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim CC = MOD_DeepCommandCenter.DeepCommandCenter
        Dim Top As Double = DS.Staging(0).MyWall.Top
        Dim iDS As Integer = 0, Stage0 As Integer = 0, Stage1 As Integer = 1

        CC.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("add stage"), P3.DesignSections, iDS, Stage0, False)
        Assert.Equal(1, DS.GetNumberOfStages())
        CC.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, iDS, Stage1, False)
        Assert.All(DS.Staging(0).S(1).SurfaceR, Sub(p) Assert.Equal(Top - 4, p.Y, 6))
        Assert.All(DS.Staging(0).S(0).SurfaceR, Sub(p) Assert.Equal(Top, p.Y, 6))
        CC.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("water left 3"), P3.DesignSections, iDS, Stage1, False)
        Assert.Equal(Top - 3, DS.Water(0, 1).Z, 6)
    End Sub

    ' A copy shares no item with its source: changing the copy's support, stage surface or name
    ' leaves the source as it was, and a linked copy keeps its own name.
    <Fact>
    Public Sub CopyDesignSectionCopiesItemsNotReferences()
        Dim P3 = NewProject()
        Dim A As DesignSection = P3.DesignSections(0)
        A.Name = "A"
        A.AddStage(P3)
        Dim B As New DesignSection
        A.Copy_DesignSection(B, True, True, True, True, True, True, True, True, True, True, False, True, True, P3)
        Assert.Equal("A", B.Name)
        Assert.Equal(A.GetNumberOfStages(), B.GetNumberOfStages())
        B.Staging(0).S(1).SurfaceR(0).Y -= 5
        Assert.NotEqual(A.Staging(0).S(1).SurfaceR(0).Y, B.Staging(0).S(1).SurfaceR(0).Y)

        Dim C As New DesignSection With {.Name = "C"}
        A.Copy_DesignSection(C, True, True, True, True, True, True, False, False, False, False, False, True, True, P3)
        Assert.Equal("C", C.Name)
        Assert.Equal(A.GetNumberOfStages(), C.GetNumberOfStages())
    End Sub

    ' A linked section follows its parent: GetMyDSparent finds the parent and ExamineAllLinks
    ' copies the parent's stages into it.
    <Fact>
    Public Sub LinkedSectionFollowsItsParent()
        Dim P3 = NewProject()
        MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
        P3.DesignSections(1).LinkToDesignSection = True
        P3.DesignSections(1).LinkIndex = 0
        Assert.Equal(0, MOD_DesignSections.GetMyDSparent(P3.DesignSections, 1))
        Assert.Equal(0, MOD_DesignSections.GetMyDSparent(P3.DesignSections, 0))
        P3.DesignSections(0).AddStage(P3)
        MOD_DesignSections.ExamineAllLinks(1, P3.DesignSections)
        Assert.Equal(1, P3.DesignSections(1).GetNumberOfStages())
        Assert.Equal("Design Section 2", P3.DesignSections(1).Name)
    End Sub

End Class
