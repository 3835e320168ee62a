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

End Class
