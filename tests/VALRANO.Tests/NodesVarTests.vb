Public Class NodesVarTests

    ' Job: Project > Nodes with variable elevation (FRM_NodesVAR, as the menu opens it). Mono raises the
    ' grids' row and cell events while it binds them as the dialog is made: the dialog shows, a Z
    ' edited to 102 on NV0 is taken on OK, and the ground perimeter that the plan draws keeps its four
    ' nodes. (An exception in those events leaves Mono waiting for the window for ever: it fails here.)
    <Fact>
    Public Sub NodeElevationEditedInTheDialogIsTaken()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim H As New Threading.ThreadExceptionEventHandler(Sub(s, e) Throw e.Exception)
        AddHandler Application.ThreadException, H
        Try
            FormTests.OnDialog(Of FRM_NodesVAR)(Sub(D)
                                                    D.DGR_Z.Focus()
                                                    D.DGR_Z.Item(0, 0).Value = 102.0
                                                    D.BTNOk.Focus()
                                                    D.BTNOk.PerformClick()
                                                End Sub, Sub()
                                                             Dim F As New FRM_NodesVAR()
                                                         End Sub)
        Finally
            RemoveHandler Application.ThreadException, H
        End Try
        Assert.Equal(102.0, P3.NODES_VAR(0).Z(0))
        Assert.Equal({0, 1, 2, 3}, P3.Perimeters3D(0).N1)
    End Sub

    ' Job: the same dialog, two rows of the node grid deleted at once (the grid removes them one by
    ' one) while the first row is current: the nodes of those rows go, the first and last stay.
    <Fact>
    Public Sub RowsDeletedTogetherRemoveTheirNodes()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim Names() As String = P3.NODES_VAR.Select(Function(N) N.Name).ToArray()
        FormTests.OnDialog(Of FRM_NodesVAR)(Sub(D)
                                                D.DGR.CurrentCell = D.DGR.Item(0, 0)
                                                D.DGR.Rows.RemoveAt(2)
                                                D.DGR.Rows.RemoveAt(1)
                                                D.BTNOk.PerformClick()
                                            End Sub, Sub()
                                                         Dim F As New FRM_NodesVAR()
                                                     End Sub)
        Assert.Equal({Names(0), Names(3)}, P3.NODES_VAR.Select(Function(N) N.Name).ToArray())
    End Sub

    ' Job: the same two rows deleted with a surface over the variable nodes NV0 to NV3: the surface
    ' keeps the nodes that stay, NV0 and NV3, numbered 0 and 1 as they now stand.
    <Fact>
    Public Sub RowsDeletedRenumberTheSurfaceVariableNodes()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.Surfaces3D(0).NVAR = {0, 1, 2, 3}
        FormTests.OnDialog(Of FRM_NodesVAR)(Sub(D)
                                                D.DGR.CurrentCell = D.DGR.Item(0, 0)
                                                D.DGR.Rows.RemoveAt(2)
                                                D.DGR.Rows.RemoveAt(1)
                                                D.BTNOk.PerformClick()
                                            End Sub, Sub()
                                                         Dim F As New FRM_NodesVAR()
                                                     End Sub)
        Assert.Equal({0, 1}, P3.Surfaces3D(0).NVAR)
    End Sub

End Class
