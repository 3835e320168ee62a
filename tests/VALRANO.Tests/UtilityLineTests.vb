' A utility line drawn in the plan, as a user meets it from the main window.
Public Class UtilityLineTests

    ' Job: a utility line drawn in the plan lies where the user clicked. The plan maps a click at
    ' screen X to Xmin + (X - Xo) / scale (and Y alike, from Ymax down), so the line from (-20, 20) to
    ' (60, 20), drawn with origin (60, 40) and scale 10, is detected at the screen point of its plan
    ' point (10, 20): it was drawn and detected Xo, Yo pixels off (4.4 m at the start's zoom).
    <Fact>
    Public Sub UtilityLineIsDrawnAndDetectedUnderThePointer()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3) ' the start's plan
        Dim U As New MOD_SubwayAlignment.SubwayAlignment("UT_1") With {.Name = "Utility 1", .TYPE = ENUM_LineType.utility}
        U.AddPoint(-20, 20)
        U.AddPoint(60, 20)
        P3.UtilityLines.Add(U)
        Dim MyG As New MODgraphs.GraphSetting With {.Xmin = 0, .Ymax = 50, .ScaleX = 10, .ScaleY = 10}
        Using B As New Bitmap(800, 600), g As Graphics = Graphics.FromImage(B)
            MOD_3D_ProjectDraw.ProjectPlanDraw.Draw_ProjectPlan(g, 0, P3.WallPerimeters, P3.DesignSections, P3.Footings, P3.Buildings, P3.GeneralInfo, MyG, 600, 800, 60, 40, 0.0, 0.0, 10.0,
                                                                False, False, P3.D3_CurrentLevel, False, New Boolean(40) {}, False, False, False, Nothing, P3, 800, 600)
        End Using
        Assert.True(P3.UtilityLines(0).MyDetect.IsDetected(CSng(60 + (10 - MyG.Xmin) * MyG.ScaleX), CSng(40 + (MyG.Ymax - 20) * MyG.ScaleY)))
    End Sub

End Class
