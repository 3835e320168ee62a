Imports VALRANO.MOD_DesignSectionClass

Public Class FootingPlanTests

    ' Job: Plan commands > Add Footing, clicked 2 m behind the wall of the wizard's section at stage 0,
    ' and a load of 400 typed in its editor (the P row of that stage): the footing is "Footing 1", it
    ' carries 400 in every stage from then on, and the analysis puts it on the wall (the upper
    ' tieback's load rises).
    <Fact>
    Public Sub FootingAddedOnThePlanCarriesTheLoadOfItsEditor()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim n As Integer = DS.GetNumberOfStages
        Dim Log As New TextBox With {.Multiline = True}
        Dim Fx = Function() As Double
                     MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
                     Return DS.Supports(0).Fx(n)
                 End Function
        Dim Fx0 As Double = Fx()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            V.Refresh()
            Dim Fld = Function(Name As String) GetType(FRM_DrawPlanNew).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(V)
            Dim G As MODgraphs.GraphSetting = Fld("myG"), S As Double = Fld("SCLP")
            Dim W = DS.Staging(0).MyWall
            Dim Pt As New Point(V.MyXo + CInt((W.X - 2 - G.Xmin) * S), V.MyYo + CInt((G.Ymax - W.Y) * S))
            DS.StageCur = 0
            DeepCommandManager.Activate("PushAddFooting")
            FormTests.OnDialog(Of FRM_Footing)(Sub(E)
                                                   E.DGV.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "P(0)").Cells(1).Value = "400"
                                                   E.BTN_OK.PerformClick()
                                               End Sub, Sub() GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, {New MouseEventArgs(MouseButtons.Left, 1, Pt.X, Pt.Y, 0)}))
        End Sub)
        Dim F = P3.Footings.Single
        Assert.Equal("Footing 1", F.Name)
        Assert.Equal(Enumerable.Repeat(400.0, n + 1), F.P)
        Assert.All(F.IsActive, Sub(a) Assert.True(a))
        Dim Fx1 As Double = Fx()
        Assert.True(Fx1 > Fx0 + 1, Fx0 & " " & Fx1 & " X " & F.X & " Y " & F.Y & " W " & DS.Staging(0).MyWall.X & " " & DS.Staging(0).MyWall.Y)
    End Sub

End Class
