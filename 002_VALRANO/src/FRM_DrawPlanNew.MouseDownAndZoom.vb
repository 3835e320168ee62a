' Handles mouse selection and zooming for a plan-view user control, and draws the plan through an
' off-screen buffer. A left click hit-tests topograph lines first, then sensor graph connections,
' then inclinometer items. The first hit sets the selection kind SEL_T and index SEL_i and records
' the press positions, after which a timer may start. The zoom buttons and the mouse wheel change
' the scale SCLP and redraw unless IsGMAP is set. DrawPlanBuffered renders either one design
' section's top view or the whole project plan, adds temporary items, and copies the result to the
' screen.
Option Explicit On

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    Private Sub GMP_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Converts pixels to plan units by removing the MyXo/MyYo offset and dividing by SCLP; Y
        ' counts down from Ymax because screen Y grows downward. For example, Xmin=0, MyXo=20,
        ' SCLP=2 and e.X=120 give X=50.
        Dim X As Double = myG.Xmin + (e.X - MyXo) / SCLP
        Dim Y As Double = myG.Ymax - (e.Y - MyYo) / SCLP

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Hit testing runs only when a site is loaded, and it uses MouseCur rather than the
            ' event's own position.
            If MOD_InclinoViewer.MySite IsNot Nothing Then
                '------------Detection of clcking the graphlines--------------
                Dim GraphsLineactive As List(Of Integer) = _
                GraphContainer.GraphsContainerDetectionPathStatus(MouseCur.X, MouseCur.Y, _
                                                           TopoGraphController.MyGraphs, False)
                ' Only the first detected index is kept, and a topograph hit stops the other
                ' tests.
                If GraphsLineactive.Count > 0 Then
                    SEL_T = SEL_ITEM_TOPOGRAPH
                    SEL_i = GraphsLineactive(0)
                    ' Stores the mouse position and the cursor's plan coordinates as they were at
                    ' the moment of the press.
                    PosInit.X = MouseCur.X
                    PosInit.Y = MouseCur.Y
                    PosInitNode.X = Xcur
                    PosInitNode.Y = Ycur
                Else
                    ' Sensor graph connections are tested only when no topograph line was hit.
                    Dim markActive As List(Of Integer) = _
                       SensorGraphController.SensorConnectGraphContainedPathStatus(MouseCur.X, MouseCur.Y, False)
                    If markActive.Count > 0 Then
                        SEL_T = SEL_ITEM_SENSORGRAPH
                        SEL_i = markActive(0)
                        PosInit.X = MouseCur.X
                        PosInit.Y = MouseCur.Y
                        PosInitNode.X = Xcur
                        PosInitNode.Y = Ycur
                    Else
                        ' Inclinometer items are the last choice, tested only when both earlier
                        ' tests found nothing.
                        Dim indexes As List(Of Integer) = _
                        InclinoGraphController.DetectedItems(MouseCur.X, MouseCur.Y)
                        If indexes.Count > 0 Then
                            SEL_T = SEL_ITEM_INCLINOGRAPH
                            SEL_i = indexes(0)
                            PosInit.X = MouseCur.X
                            PosInit.Y = MouseCur.Y
                            PosInitNode.X = Xcur
                            PosInitNode.Y = Ycur
                        Else

                        End If
                    End If
                    '----------------------------------------------------------------------
                End If
            Else

            End If

            ' SEL_T is not cleared when nothing is hit, so this test sees whatever value it
            ' already held. The timer starts only when TimeMousePressed is zero or less.
            If TimeMousePressed <= 0 And SEL_T >= 0 Then
                MyTimer.Start()
                GMP.DragButton = Windows.Forms.MouseButtons.Right  'i will triger the MOUSE_MOVE Event
            End If
        End If

    End Sub

    Private Sub FRM_DrawPlan_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' In map mode this handler draws nothing.
        If IsGMAP = True Then

        Else
            DrawPlanBuffered()
        End If
    End Sub

    Private Sub TLB_Zoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' TrackCommand 1 marks a zoom in and 2 a zoom out. Each click multiplies the scale by
        ' 1.25, for example from 4 to 5 pixels per unit.
        TrackCommand = 1
        SCLP *= 1.25
        If IsGMAP = True Then

        Else
            DrawPlanBuffered()
        End If
    End Sub

    Private Sub DrawPlanBuffered()
        ' The drawing area leaves out the left and top offsets and the right and bottom spacings.
        MyWidth = Me.Width - MyXo - MyXsp
        MyHeight = Me.Height - MyYo - MyYsp
        currentContext = BufferedGraphicsManager.Current
        Dim myScreenG As Graphics = Me.CreateGraphics
        Dim myBuffer As BufferedGraphics = currentContext.Allocate(myScreenG, _
            Me.DisplayRectangle)
        Dim g As Graphics = myBuffer.Graphics
        g.Clear(Color.White)

        If IsProjectPlan = False Then
            Try
                ' Exceptions are only traced, so drawing carries on with the temporary items and
                ' the buffer is still rendered.
                Call DrawTopViewDeepEX.DrawPlan(g, myG, iStage, _
                              Project3D.DesignSections(nSectionCur).Staging(0).MyWall, _
                              Project3D.Buildings, Project3D.Footings, _
                              Project3D.DesignSections(nSectionCur).Stages(Project3D.DesignSections(nSectionCur).StageCur), _
                              Project3D.DesignSections(nSectionCur).Water(0, iStage), _
                              Project3D.DesignSections(nSectionCur).Supports, _
                              MyXc, MyYc, SCLP, SCL, Project3D.DesignSections(nSectionCur).ProjectInfo, _
                              MyXo, MyYo, MyWidth, MyHeight, ShowLetters, ShowLetters, Project3D.DesignSections(nSectionCur), _
                              D3_ShowBlackWhite, Project3D.DesignSections(nSectionCur).GetWallSection(0, Project3D), Project3D)

            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        Else
            ' On the first draw the scale is fitted to the perimeters and the view is centred on
            ' the bounds. The map reference zoom is derived from that scale. Clearing the flag
            ' lets later draws keep the user's zoom.
            If SetFirstTimeG = True Then
                SetPlan_ZoomReasonableScale(myG, Project3D.Perimeters3D, Width, Height, MyXo, MyYo, Project3D)
                SCLP = myG.ScaleX
                MyXc = (myG.Xmax + myG.Xmin) / 2
                MyYc = (myG.Ymax + myG.Ymin) / 2
                SetFirstTimeG = False
                Gmaps.RefZm = MapReference.ReturnElevationMeters(SCLP, Project3D.GeneralInfo)
            End If
            Try
                Call ProjectPlanDraw.Draw_ProjectPlan(g, iStage, Project3D.WallPerimeters, Project3D.DesignSections, _
                            Project3D.Footings, Project3D.Buildings, Project3D.GeneralInfo, myG, _
                            MyHeight, MyWidth, MyXo, MyYo, MyXc, MyYc, SCLP, ShowLetters, ShowLetters, _
                            Project3D.D3_CurrentLevel, False, DrawMyResults, D3_ShowBlackWhite, Show_Assumptions, _
                            Project3D_Deep.Show_3D_StructuralSections, SoilStatPlanView, Project3D, Width, Height)

                ' The pen is disposed as soon as the section lines are drawn.
                Using mypen1 As Pen = New Pen(Color.Red, 3)
                    Call DesignSection.DrawSectionsOnPlan(g, myG, mypen1, MyXo, MyYo, Project3D.DesignSections)
                End Using
                ' Selected paths are drawn after the sections, so they appear on top.
                Call DrawSelectedPaths_plan(g, Color.Cyan, Project3D)

            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        End If
        ' Temporary items are drawn in both modes and always last.
        Call DrawTemporaryItems(g, Project3D.DesignSections(nSectionCur), iStage, myG, MyXo, MyYo, 1, 1, Project3D)
        ' The finished frame is copied to the screen in one step.
        myBuffer.Render()
        myBuffer.Dispose()
        myScreenG.Dispose()
    End Sub

    Private Sub TLB_Zoom_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TrackCommand = 1
        SCLP *= 1.25
        If IsGMAP = True Then

        Else
            DrawPlanBuffered()
        End If
    End Sub

    Private Sub BTN_ZoomOut_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TrackCommand = 2
        ' Dividing by 1.25 exactly undoes one zoom in, for example 5 back to 4.
        SCLP = SCLP / 1.25
        If IsGMAP = True Then

        Else
            DrawPlanBuffered()
        End If
    End Sub

    Private Sub TLB_Move_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' The wheel zooms in steps of 1.1, and a Delta of 0 changes nothing. Because map mode exits
    ''' early, the IsGMAP checks below always take the redraw branch.
    ''' </summary>
    Public Sub Me_MouseRoller(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If IsGMAP = True Then
            Exit Sub
        End If


        ' Any exception during wheel zoom is ignored.
        Try
            'PICTURE IN PROJECT PLAN
            Dim RollDirection As Integer
            RollDirection = e.Delta
            If RollDirection > 0 Then
                TrackCommand = 1
                SCLP = SCLP * 1.1
                ' Plan_Scales gets the centre, the new scale and the drawing size before the
                ' redraw.
                Call Plan_Scales(myG, MyXc, MyYc, SCLP, MyWidth, MyHeight)
                If IsGMAP = True Then

                Else
                    DrawPlanBuffered()
                End If
            ElseIf RollDirection < 0 Then
                TrackCommand = 2
                SCLP = SCLP / 1.1
                Call Plan_Scales(myG, MyXc, MyYc, SCLP, MyWidth, MyHeight)
                If IsGMAP = True Then

                Else
                    DrawPlanBuffered()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
