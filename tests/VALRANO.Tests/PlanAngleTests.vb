Imports VALRANO

Public Class PlanAngleTests

    ' Job: a waler drawn on the plan on the wall segment N5 (20, 15) to N6 (5, 5). DrawPlan_Beam lays
    ' the section along +x from N5 and turns it by FindAnglefromX(N6, N5), the angle of N6 seen
    ' from N5, so the outline the plan hit-tests covers the segment's middle and nothing past N5.
    <Fact>
    Public Sub WalerIsDrawnAlongItsWallSegment()
        Dim BM As New MOD_SteelBeams.SteelBeam With {.Type = 0, .D = 0.6, .bf = 0.3, .tf = 0.02, .tw = 0.01}
        Dim G As New MODgraphs.GraphSetting With {.Xmin = 0, .Xmax = 40, .Ymin = -10, .Ymax = 30, .ScaleX = 10, .ScaleY = 10}
        Dim N5 As New MOD_Draw2DPlan.NODE With {.X = 20, .Y = 15}, N6 As New MOD_Draw2DPlan.NODE With {.X = 5, .Y = 5}
        Dim Path As Drawing2D.GraphicsPath = Nothing
        Using Bmp As New Bitmap(400, 400), gr As Graphics = Graphics.FromImage(Bmp)
            MOD_Draw2DPlan.DrawPlan_Beam(gr, BM, 0, 0, G, 10.0, 10.0, N5, N6, 90.0, 0.0, False, 0.0, 0.0, Path, Brushes.Crimson)
        End Using
        ' screen x = 10 (X - 0), y = 10 (30 - Y): the middle (12.5, 10) at (125, 200), the point as far
        ' past N5 (27.5, 20) at (275, 100)
        Assert.True(Path.IsVisible(125, 200))
        Assert.False(Path.IsVisible(275, 100))
    End Sub

    ' Job: the supports of a design section drawn in plan (DrawPlan_Supports draws each strut support
    ' through DrawPlan_Strut). A support on the project's second strut, a double member 2 apart, is
    ' drawn as two members at 1 on either side of its axis, not as the first strut's single member.
    <Fact>
    Public Sub StrutSupportIsDrawnAsItsOwnStrut()
        Dim BM As New MOD_SteelBeams.SteelBeam With {.Type = 0, .D = 60, .bf = 30, .tf = 2, .tw = 1}
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        P3.Struts = {New MOD_Struts.Strut With {.BM = BM}, New MOD_Struts.Strut With {.BM = BM, .IsDoubleMember = True, .Hspace = 2}}
        Dim SP As New MOD_Supports.Support With {.Index = 1, .IsActive = {True}, .Lfree = 20}
        Dim G As New MODgraphs.GraphSetting With {.Xmin = 0, .Xmax = 40, .Ymin = -10, .Ymax = 30, .ScaleX = 10, .ScaleY = 10}
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 2)
        Using Bmp As New Bitmap(400, 400), gr As Graphics = Graphics.FromImage(Bmp)
            MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPlan_Strut(gr, SP, P3.Struts(1), 0, 0, 0, 10.0, G, MyI, Nothing, 5.0, 0.0, P3)
            ' the axis Y = 10 at screen y 200, the members at Y = 11 and 9 (y 190 and 210), halfway along
            Assert.Equal(0, Bmp.GetPixel(100, 200).A)
            Assert.NotEqual(0, Bmp.GetPixel(100, 190).A)
            Assert.NotEqual(0, Bmp.GetPixel(100, 210).A)
        End Using
    End Sub

End Class
