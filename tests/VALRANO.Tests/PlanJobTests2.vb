Imports VALRANO.MOD_3D_Project

Public Class PlanJobTests2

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
            Dim V As List(Of MOD_SubwayAlignment.SubwayVerticalViewItem) = Main.OwnedForms(0).Tag
            Assert.Equal(1, V.Count)
            Assert.Equal({0.0, 100.0}, V(0).Xpos.ToArray)
            Assert.Equal({81.0, 81.0}, V(0).TOPZ.ToArray)
            Assert.Equal({79.0, 79.0}, V(0).BOTZ.ToArray)
        End Using
    End Sub

End Class
