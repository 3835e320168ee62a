' Provides the subway-line actions of the plan view: hit-testing the mouse against subway line
' points to show their coordinates, opening an elevation profile tab, and generating 3D items or a
' station excavation. The menu handlers act on the class fields SEL_i (line index) and Sel_j
' (station index). After generation they refresh the stages and repaint the parent form.
Imports GeometryLib
Imports TriangleNet.Data

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    Private Sub SelectPoint()
        If MOD_3D_Project.Project3D.SubwayLines.Count > 0 Then
            For i = 0 To MOD_3D_Project.Project3D.SubwayLines.Count - 1
                If MOD_3D_Project.Project3D.SubwayLines(i).Points.Count > 0 Then
                    For point_index = 0 To MOD_3D_Project.Project3D.SubwayLines(i).Points.Count - 1
                        ' World coordinates become screen pixels by offsetting from Xmin and
                        ' scaling; Y is measured down from Ymax because screen Y grows downward.
                        Dim X = (MOD_3D_Project.Project3D.SubwayLines(i).Points(point_index).Point.X - myG.Xmin) * myG.ScaleX
                        Dim Y = (myG.Ymax - MOD_3D_Project.Project3D.SubwayLines(i).Points(point_index).Point.Y) * myG.ScaleY
                        ' A point is hit when it lies within 8 pixels of the cursor on both axes.
                        ' The loop does not stop at a match, so the last matching point over all
                        ' lines wins. Only its point index is kept, not its line.
                        If Math.Abs(X - MouseCur.X) < 8 And Math.Abs(Y - MouseCur.Y) < 8 Then
                            selectedpoint = point_index
                            PointSelection.Items.Clear()
                            PointSelection.Items.Add("Point " & point_index)
                            PointSelection.Items.Add("x = " & MOD_3D_Project.Project3D.SubwayLines(i).Points(point_index).Point.X)
                            PointSelection.Items.Add("y = " & MOD_3D_Project.Project3D.SubwayLines(i).Points(point_index).Point.Y)
                            PointSelection.Items.Add("z = " & MOD_3D_Project.Project3D.SubwayLines(i).Points(point_index).Point.Z)
                            Dim pnt As New Point
                            pnt.X = MouseCur.X
                            pnt.Y = MouseCur.Y
                            ' The list is placed at the cursor, and the coordinate box is hidden
                            ' so the two do not overlap.
                            PointSelection.Location = pnt
                            PointSelection.Visible = True
                            CoordinatesSelectionBox.Visible = False
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub CNTM_SUB_ELEV_PROFILE_Click(sender As Object, e As EventArgs) Handles CNTM_SUB_ELEV_PROFILE.Click
        ' ParentForm is typed as Object, so the call is late-bound and fails at run time if the
        ' parent has no such method.
        Dim frm As Object = ParentForm
        frm.AddSubwayLineCrossSectionTab(SEL_i)
    End Sub

    Private Sub CNTM_SUB_Genarate3D_Click(sender As Object, e As EventArgs) Handles CNTM_SUB_Genarate3D.Click
        Try
            Dim ResetList = Project3D.AddStructureStation()
            MOD_3D_Wizard.WizardDeepEX3D.Generate3DItemsFromSubwayLine(Project3D.SubwayLines(SEL_i), Project3D, ResetList, False)
            UpdateTBCStages()
            ParentForm.Invalidate()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub GenerateExcavationForSelectedStationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenerateExcavationForSelectedStationToolStripMenuItem.Click
        Try
            Dim j As Integer = Sel_j
            ' A negative station index means no station is selected, so the handler leaves before
            ' changing the project.
            If j < 0 Then Exit Sub
            Dim ResetList = Project3D.AddStructureStation()
            MOD_3D_Wizard.WizardDeepEX3D.Generate3DStationSOE(Project3D.SubwayLines(SEL_i), Project3D.SubwayLines(SEL_i).Stations(j), 0, Project3D, ResetList, False)
            UpdateTBCStages()
            ParentForm.Invalidate()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub GMP_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles GMP.PreviewKeyDown

    End Sub
End Class
