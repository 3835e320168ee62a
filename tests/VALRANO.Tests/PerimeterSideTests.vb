Public Class PerimeterSideTests

    ' Job: "Draw Perimeter3 D" on the plan, clicking a pixel off the start's nodes N0, N3, N2 and N1
    ' (the mouse moves before each click, as a user's does): each click snaps to its node, and the
    ' drawn line keeps the node's coordinates after the mouse moves on (they were the raw mouse ones).
    <Fact>
    Public Sub PerimeterClickedOnTheNodesKeepsTheirCoordinates()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            V.Refresh()
            Dim Raise = Sub(Name As String, Pt As Point)
                            GetType(Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, {New MouseEventArgs(MouseButtons.Left, 1, Pt.X, Pt.Y, 0)})
                        End Sub
            DeepCommandManager.Activate("PushDrawPerimeter3D")
            For Each k In {0, 3, 2, 1}
                Dim B = P3.NODES(k).DetectPath.GRP.GetBounds()
                Dim Pt As New Point(CInt(B.X + B.Width / 2) + 1, CInt(B.Y + B.Height / 2) + 1)
                Raise("OnMouseMove", Pt)
                Raise("OnMouseClick", Pt)
            Next
            Raise("OnMouseMove", New Point(10, 10))
            Dim L = CType(GetType(FRM_DrawPlanNew).GetField("tempLINE", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(V), ModBorings.SurfaceLine)
            DeepCommandManager.ResetAllCommand()
            For Each i In {0, 1, 2, 3}
                Dim N = P3.NODES({0, 3, 2, 1}(i))
                Assert.Equal(N.X, L.PT(i).X)
                Assert.Equal(N.Y, L.PT(i).Y)
            Next
        End Sub)
    End Sub

End Class
