Public Class PerimeterGenTests

    ' Job: on the start's project (its design section has no supports) "wall perimeter from topo
    ' elevations with anchors", one waler and anchor for every two piles, makes the walers and
    ' anchors, and they read their support (spacing) from the section generated for the supports.
    <Fact>
    Public Sub WalersAndAnchorsGeneratedOnTheStartsSectionReadTheGeneratedSection()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        FormTests.OnDialog(Of Form)(Nothing, Sub() P3 = PlanJobTests.GeneratedProject(1, False))
        Assert.Empty(P3.DesignSections(0).Supports)
        Assert.Equal(1, P3.WallPerimeters.Last.DS_Index)
        Dim SP As MOD_Supports.Support = P3.DesignSections(1).Supports(0)
        Assert.Equal(25, P3.WaleSegments.Count)
        Assert.Equal(27, P3.Anchors3D.Count)
        ' one repeat (iOFF 1) moves the anchor's start along its waler by the section's spacing
        Dim At = Function(iOFF As Integer) P3.Anchors3D(1).GetStartEndNodes(P3.DesignSections, P3.NODES, iOFF, P3.WaleSegments, P3.WallPerimeters, False, P3)(0)
        Assert.Equal(SP.S, Mod_Math.Node_DistancePlan(At(0), At(1)), 6)
    End Sub

    ' Job: the 3D wizard's world perimeter around two plan perimeters: the first (0, 0) to (100, 50)
    ' spans the second (40, 20) to (60, 30), so the world rectangle is the first one's with the 50
    ' margin of a metric project, (-50, -50) to (150, 100).
    <Fact>
    Public Sub WorldPerimeterTakesInEveryPerimeter()
        Dim NN(7) As MOD_Draw2DPlan.NODE, NV(0) As MOD_Draw2DPlan.NODE_VAR
        For Each N In {(0, 0, 0), (1, 100, 50), (2, 40, 20), (3, 60, 30)}
            NN(N.Item1).X = N.Item2 : NN(N.Item1).Y = N.Item3
        Next
        Dim PERS As New List(Of MOD_Perimeters3D.Perimeter3D) From {
            New MOD_Perimeters3D.Perimeter3D With {.N1 = {0, 1}, .IsVAR = {False, False}, .OFF = {0, 0}},
            New MOD_Perimeters3D.Perimeter3D With {.N1 = {2, 3}, .IsVAR = {False, False}, .OFF = {0, 0}}}
        Dim World As New MOD_Perimeters3D.Perimeter3D With {.N1 = {4, 5, 6, 7}, .IsVAR = {False, False, False, False}, .OFF = {0, 0, 0, 0}}
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 2)
        MOD_3D_Wizard.WizardDeepEX3D.Gen3D_ResizeWorldPerimeter(NV, NN, PERS, World, MyI)
        Assert.Equal({-50.0, -50.0, 150.0, 100.0}, {NN(4).X, NN(4).Y, NN(6).X, NN(6).Y})
    End Sub

End Class
