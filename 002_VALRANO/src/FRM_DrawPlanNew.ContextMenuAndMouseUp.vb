' Handles the plan control's right-click menu actions, mouse release, printing and clipboard copy,
' and draws previews for whichever drawing command is active. The menu handlers and MouseUp all
' act on a selection held in shared fields: SEL_T gives the kind (-1 none, 0 building footing, 1
' footing, 2 structure or boring), SEL_N the item, and SEL_i/Sel_j the footing inside a building.
' Screen pixels become plan coordinates through myG.Xmin/Ymax, the origin MyXo/MyYo and the scale
' SCLP. MouseUp finishes a drag by writing the new position, sometimes only after the user agrees
' to discard results. Printing and copying both render through DrawTopViewDeepEX.DrawPlan, each
' onto a different surface and frame.
#Region "Options and Imports"
Option Strict Off
Imports System.Math
Imports VALRANO.MOD_InputData
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.ModBlocks
Imports MODmathFunctions
Imports MOD_OpenGL
Imports VALRANO.TEMPModMain
Imports VALRANO.modmath3dint
Imports VALRANO.MOD_Dxf
Imports VALRANO.MOD_Section
Imports VALRANO.MOD_BasePlotting
#End Region
Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

#Region "Properties"

#End Region

    ''' <summary>
    ''' Marks the selected item as active at the current stage. A building footing gets its IsActive
    ''' flag set for the section's current stage, and ShortVersion is cleared. A footing (kind 1) or
    ''' an empty selection does nothing. Errors, such as a stale index, are swallowed.
    ''' </summary>
    Private Sub R_ACT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles R_ACT.Click
        ' Clearing the drag flag keeps the next MouseUp from treating this menu click as the end
        ' of a drag.
        Object_Dragging = False
        Select Case SEL_T
            Case -1
            Case 0
                ' _TBuilding
                Try
                    Project3D.Buildings(SEL_N) _
                        _
                        .Foot(SEL_i, Sel_j).IsActive(Project3D.DesignSections(nSectionCur).StageCur) = True
                    Project3D.Buildings(SEL_N).ShortVersion = False
                Catch ex As Exception

                End Try

            Case 1
                ' _TFooting
            Case 2
                Try
                    ' Deactivate is pulled down to at most iStage-1 and then raised to at least
                    ' -1. For example, Deactivate 5 with iStage 3 becomes 2, and with iStage 0 it
                    ' becomes -1.
                    Project3D.ExtrudedStructures(SEL_N).Deactivate = Min(iStage - 1, Project3D.ExtrudedStructures(SEL_N).Deactivate)
                    Project3D.ExtrudedStructures(SEL_N).Deactivate = Max(Project3D.ExtrudedStructures(SEL_N).Deactivate, -1)
                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Mirror of R_ACT_Click: it clears the building footing's IsActive flag at the current stage.
    ''' For kind 2 it stores the stage chosen in the stage tabs (iStage, set by
    ''' TBStages_IndexChanged).
    ''' </summary>
    Private Sub R_DEACT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles R_DEACT.Click
        Object_Dragging = False
        Select Case SEL_T
            Case -1
            Case 0
                ' _TBuilding
                Try
                    Project3D.Buildings(SEL_N) _
                        _
                        .Foot(SEL_i, Sel_j).IsActive(Project3D.DesignSections(nSectionCur).StageCur) = False
                    Project3D.Buildings(SEL_N).ShortVersion = False
                Catch ex As Exception

                End Try

            Case 1
                ' _TFooting
            Case 2
                Try
                    ' Unlike activation, there is no clamping here: Deactivate takes iStage as it
                    ' is.
                    Project3D.ExtrudedStructures(SEL_N).Deactivate = iStage
                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Runs hit detection again at the last mouse position (MouseCur, recorded by MouseUp), then
    ''' builds FRM_Footing for whatever SEL_T now points at. Any error in this path is swallowed.
    ''' </summary>
    Private Sub R_EDIT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles R_EDIT.Click
        Try
            ' Converts screen pixels to plan units; y is flipped because screen y grows downward.
            ' For example, Xmin 0, MyXo 50, SCLP 10 and mouse X 150 give x = 10.
            Dim xTemp As Double = myG.Xmin + (MouseCur.X - MyXo) / SCLP
            Dim YTemp As Double = myG.Ymax - (MouseCur.Y - MyYo) / SCLP
            Object_Dragging = False
            ' The selection fields are passed into detection, and the Select below reads SEL_T
            ' after this call.
            DetectPlan_MouseDown(Project3D.DesignSections(nSectionCur).StageCur, xTemp, YTemp, Project3D.Buildings, Project3D.DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, False, nSectionCur, MouseCur, Project3D)
            Select Case SEL_T
                Case 0
                    'BUILDING
                    Try
                        ' A building footing is opened with index 0 and flag True, plus the
                        ' building and foot indices.
                        Dim myfrm As New FRM_Footing(1, 0, _
                                                     Project3D.GeneralInfo.UnitSystem, _
                                                     Project3D.DesignSections(nSectionCur).StageCur, _
                                                     True, _
                                                     SEL_N, _
                                                     SEL_i, Sel_j, nSectionCur)
                        myfrm.Dispose()

                    Catch ex As Exception

                    End Try
                    Refresh()
                Case 1
                    'FOOTING
                    If SEL_N >= 0 Then
                        ' A standalone footing is opened by its own index SEL_N with flag False,
                        ' and -1 for the building indices.
                        Dim myfrm As New FRM_Footing(1, SEL_N, _
                                                     Project3D.GeneralInfo.UnitSystem, _
                                                     Project3D.DesignSections(nSectionCur).StageCur, _
                                                     False, _
                                                     -1, -1, -1, nSectionCur)
                        Try
                            myfrm.Dispose()
                        Catch ex As Exception

                        End Try
                        Refresh()
                    End If
                ' Structures have no edit action here.
                Case 2
                    'STRUCTURE
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renders the plan into a white bitmap the size of the control, using the same origin and
    ''' scale as the screen, and places it on the clipboard. Passing True to SetDataObject keeps the
    ''' data after the application exits. Errors are shown in a message box, and the Finally block
    ''' disposes the graphics and the bitmap.
    ''' </summary>
    Private Sub CTNM_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CTNM_Copy.Click
        Dim X = Width
        Dim Y = Height
        Dim bmp As New Bitmap(X, Y)
        Dim graph_X As Graphics = Graphics.FromImage(bmp)
        Try
            graph_X.Clear(Color.White)
            With project3d
                DrawTopViewDeepEX.DrawPlan(graph_X, myG, .DesignSections(nSectionCur).StageCur, .DesignSections(nSectionCur).Staging(0).MyWall, .Buildings, .Footings, _
                    .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur), .DesignSections(nSectionCur).Water(0, .DesignSections(nSectionCur).StageCur), _
                    .DesignSections(nSectionCur).Supports, MyXc, MyYc, SCLP, SCL, .DesignSections(nSectionCur).ProjectInfo, MyXo, MyYo, X, Y, ShowLetters, ShowLetters, _
                    .DesignSections(nSectionCur), D3_ShowBlackWhite, .DesignSections(nSectionCur).GetWallSection(0, Project3D), Project3D)
            End With
            Clipboard.SetDataObject(bmp, True)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            graph_X.Dispose()
            bmp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Prints one page on the default printer, and PrintDRplan draws that page. Failures are
    ''' ignored silently.
    ''' </summary>
    Private Sub TLR_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TLR_Print.Click
        Try
            Dim myPD As New System.Drawing.Printing.PrintDocument
            AddHandler myPD.PrintPage, AddressOf PrintDRplan
            myPD.Print()
            myPD.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws the project header at (60,60), then draws the plan into a fixed 600 by 800 frame whose
    ''' origin is (60,220) instead of the control's own origin and size. The section's GlobalXY is
    ''' read before drawing and written back afterwards, even if drawing throws.
    ''' </summary>
    Private Sub PrintDRplan(ByVal sender As System.Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim oldGXY As New MODgraphs.GraphSetting()
        oldGXY = Project3D.DesignSections(nSectionCur).GlobalXY
        Dim G1 As Integer = 0
        Dim g As Graphics = ev.Graphics()
        Try
            PrintHeader(Project3D.DesignSections(nSectionCur).ProjectInfo, 60, 60, ev, 1, Project3d)
            With project3d
                DrawTopViewDeepEX.DrawPlan(g, myG, .DesignSections(nSectionCur).StageCur, .DesignSections(nSectionCur).Staging(0).MyWall, .Buildings, .Footings, _
                    .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur), .DesignSections(nSectionCur).Water(0, (.DesignSections(nSectionCur).StageCur)), _
                    .DesignSections(nSectionCur).Supports, MyXc, MyYc, SCLP, SCL, .DesignSections(nSectionCur).ProjectInfo, 60, 220, 600, 800, ShowLetters, ShowLetters, _
                    .DesignSections(nSectionCur), D3_ShowBlackWhite, .DesignSections(nSectionCur).GetWallSection(0, Project3D), Project3D)
            End With
        Catch ex As Exception

        End Try
        project3d.DesignSections(nSectionCur).GlobalXY = oldGXY
    End Sub
    ''' <summary>
    ''' Serves both the plan control and the GMP map. The release position is stored in MouseCur so
    ''' that R_EDIT_Click can detect at the same spot later.
    ''' </summary>
    Private Sub FRM_DrawPlan_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, GMP.MouseUp

        MouseCur.X = e.X
        MouseCur.Y = e.Y
        ' Same screen-to-plan conversion as in R_EDIT_Click, but using the release point.
        Dim xTemp As Double = myG.Xmin + (e.X - MyXo) / SCLP
        Dim YTemp As Double = myG.Ymax - (e.Y - MyYo) / SCLP

        Try
            If Object_Dragging Then
                Dim xold As Double
                Dim yold As Double
                Dim Mystr As String
                Dim RET1 As Integer
                Select Case SEL_T
                    ' Dragging a building footing: the old position is kept so that follow-up work
                    ' runs only if the footing really moved.
                    Case 0
                        'move a Building
                        ' _TBuilding
                        xold = Project3D.Buildings(SEL_N) _
                            _
                            .Foot(SEL_i, Sel_j).x
                        yold = Project3D.Buildings(SEL_N) _
                            _
                            .Foot(SEL_i, Sel_j).y
                        ' If results exist, the user must confirm first. Answering No cancels the
                        ' selection and jumps to FINISH, so nothing moves. Answering Yes resets
                        ' results through ResetCalculated on the stage 0 soil data.
                        If IsCalculated Then
                            Mystr = "This action will reset all calculation results." & vbCrLf
                            Mystr = Mystr & "Do you want to proceed?"
                            Beep()
                            RET1 = (MsgBox(Mystr, MsgBoxStyle.YesNo, _
                                           MyProgName & ": WARNING"))
                            If RET1 <> vbYes Then
                                SEL_T = -1
                                GoTo FINISH
                            Else
                                IsCalculated = False
                                ResetCalculated(Project3D.DesignSections(nSectionCur).Staging(0).S, 0, True)
                                Project3D.Buildings(SEL_N).Foot(SEL_i, Sel_j).x = xTemp
                                Project3D.Buildings(SEL_N).Foot(SEL_i, Sel_j).y = YTemp
                            End If
                        End If
                        Project3D.Buildings(SEL_N).Foot(SEL_i, Sel_j).x = xTemp
                        Project3D.Buildings(SEL_N).Foot(SEL_i, Sel_j).y = YTemp
                        Project3D.Buildings(SEL_N).ShortVersion = False
                        ' Moving the footing, regenerating the base slab mat and offering a load
                        ' recalculation happen only when the position changed. Dropping at the
                        ' same point leaves xold equal to xTemp and skips all three. Each step has
                        ' its own Try, so a failure in one does not skip the next.
                        If xold <> Project3D.Buildings(SEL_N) _
                            _
                            .Foot(SEL_i, Sel_j).x Or yold <> Project3D.Buildings(SEL_N) _
                            _
                            .Foot(SEL_i, Sel_j).y Then
                            Try
                                Project3D.Buildings(SEL_N).MoveBuilding_Footing(SEL_i, Sel_j)
                            Catch
                            End Try
                            Try
                                If Project3D.Buildings(SEL_N).UseBaseSlab Then
                                    Project3D.Buildings(SEL_N).GenerateBuildingMat(True, Project3D)
                                End If
                            Catch ex As Exception

                            End Try
                            Try
                                Mystr = "Building footing moved. Building loads should be recalculated." & vbCrLf
                                Mystr = Mystr & "Do you want to recalculate building loads (recommended)?" & vbCrLf
                                ' The prompt shows the footing's load at the current stage,
                                ' rounded to 2 decimals.
                                Mystr = Mystr & "Current footing load of " & Math.Round(Project3D.Buildings(SEL_N).Foot(SEL_i, Sel_j).P(Project3D.DesignSections(nSectionCur).StageCur), 2) & " will be changed."
                                RET1 = (MsgBox(Mystr, MsgBoxStyle.YesNo, _
                                               MyProgName & ": Recalculate building loads"))
                                If RET1 = vbYes Then
                                    Try
                                        ' Loads are recalculated for every stage of the current
                                        ' section only if the user answers Yes.
                                        Project3D.Buildings(SEL_N).Calc_LoadsGenMat(Project3D, Project3D.DesignSections(nSectionCur).GetNumberOfStages, Project3D.GeneralInfo, True)
                                    Catch exx As Exception
                                    End Try
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    ' Dragging a standalone footing uses the same confirmation. Answering No jumps
                    ' to FINISH and leaves the footing where it was.
                    Case 1
                        'move a Footing
                        If IsCalculated Then
                            Mystr = "This action will reset all calculation results." & vbCrLf
                            Mystr = Mystr & "Do you want to proceed?"
                            Beep()
                            RET1 = (MsgBox(Mystr, MsgBoxStyle.YesNo, _
                                           MyProgName & ":  WARNING"))
                            If RET1 <> vbYes Then
                                GoTo FINISH
                            Else
                                IsCalculated = False
                                ResetCalculated(Project3D.DesignSections(nSectionCur).Staging(0).S, 0, True)
                            End If
                        End If

                        Project3D.Footings(SEL_N).x = xTemp
                        Project3D.Footings(SEL_N).y = YTemp
                    ' Kind 2 here moves a boring, and only after the user agrees. Calculation
                    ' results are not reset for it.
                    Case 2
                        'move Boring
                        Mystr = "Would you like to move boring " & Project3D.Borings(SEL_N).Name
                        If (MsgBox(Mystr, MsgBoxStyle.YesNo, _
                                   MyProgName & ":  WARNING") = MsgBoxResult.Yes) Then
                            Project3D.Borings(SEL_N).X = xTemp
                            Project3D.Borings(SEL_N).Y = YTemp
                        End If

                End Select
                ' After a completed drag, the drag flag, the drag preview picture and the
                ' selection are all cleared.
                Object_Dragging = False
                PictureBox1.Visible = False
                SEL_T = -1
            End If
        Catch ex As Exception

        End Try
' Every path reaches this label, including the cancel jumps. It stops the press timer and zeroes
' the press time. In map mode it clears the selection and switches map dragging back to the left
' button if it had been moved to the right.
FINISH:
        MyTimer.Stop()
        TimeMousePressed = 0
        If IsGMAP Then
            SEL_T = -1
            If GMP.DragButton = Windows.Forms.MouseButtons.Right Then
                GMP.DragButton = Windows.Forms.MouseButtons.Left
                GMP.Cursor = Cursors.Default
            End If
        End If
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Draws a 75 by 75 red disk crossed by a white X at the origin of g1. White is colour-keyed as
    ''' transparent, so the bitmap's background and the X lines let whatever lies beneath show
    ''' through.
    ''' </summary>
    Private Sub Drag_OnPaint(ByRef g1 As Graphics)
        Dim img As New Bitmap(75, 75)
        Dim g2 As Graphics = Graphics.FromImage(img)
        g2.Clear(Color.White)
        Using br As New SolidBrush(Color.Red), pn As New Pen(Color.White)
            g2.FillEllipse(br, 0, 0, img.Width, img.Width)
            g2.DrawLine(pn, 0, 0, img.Width, img.Width)
            g2.DrawLine(pn, img.Width, 0, 0, img.Width)
        End Using
        g2.Dispose()
        Dim ImageAttributes As New System.Drawing.Imaging.ImageAttributes()
        ImageAttributes.SetColorKey(Color.White, Color.White)
        Dim rt As New Rectangle(0, 0, img.Width, img.Height)
        g1.DrawImage(img, rt, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, _
         ImageAttributes)
        ImageAttributes.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' A stage tab change sets iStage and Project3D.StageNumber, then invalidates the control so it
    ''' repaints for that stage. SelectedIndex -1 (no tab) is ignored.
    ''' </summary>
    Public Sub TBStages_IndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBC_Stages.SelectedIndexChanged, TBC_Stages.TabIndexChanged
        Try
            Dim selectedTabPage As Integer = TBC_Stages.SelectedIndex
            If selectedTabPage >= 0 Then
                iStage = selectedTabPage
                Project3D.StageNumber = iStage
                Invalidate()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Draws the preview for the active command. The checks run in order and only the first match
    ''' draws. In map mode, the map-region preview is drawn only when none of the earlier commands
    ''' is active.
    ''' </summary>
    Private Sub DrawTemporaryItems(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double, ByRef SCLlineLOAD As Double, ByRef P3 As Project3D_Deep)
        Dim startPoint As NODE
        If DeepCommandManager.IsActive("PushAddFooting") Then
            Try
                ' If the temporary footing cannot be drawn, tempFooting is rebuilt with defaults
                ' by TempFooting_Redim instead.
                TempFootingLoad_DrawPlan(g, DS, MyN, MyG, Xo, Yo, SCLlineLOAD)
            Catch
                TempFooting_Redim()
            End Try
        ElseIf DeepCommandManager.IsActive("PushAddUniformAreaLoad") Then
            DrawDeepEX2D.DrawExcavate(g, MyClickedX, MyClickedY, MyN, Xo, Yo, MyG, _
                                                  P3.DesignSections(nSectionCur).MyInfo, P3.DesignSections(nSectionCur), Color.Black)
        ElseIf DeepCommandManager.IsActive("PushAddStrut3D") Then
            ' The strut preview appears only after the first click (ClickIs = 1), running from the
            ' cursor position MyXcur/MyYcur.
            If ClickIs = 1 Then
                Dim SCL As Double = MyG.ScaleX
                ' Geometry scale is the horizontal plot scale multiplied by the unit conversion
                ' factor ConvDX.
                Dim SCLGEO As Double = SCL * Project3D.GeneralInfo.ConvDX
                startPoint.X = MyXcur
                startPoint.Y = MyYcur
                tempStrut3D.IsActive(0) = True
                tempStrut3D.DrawPlan_3DStrut_Temporary(g, P3.NODES, MyG, P3.DesignSections(nSectionCur).MyInfo, Xo, Yo, _
                   SCL, SCLGEO, 0, 0, False, P3.WaleSegments, startPoint, P3)
            End If

        ElseIf DeepCommandManager.IsActive("PushAddAnchor3D") Then
            ' As with struts, the anchor preview needs exactly one prior click and is drawn toward
            ' the cursor.
            If ClickIs = 1 Then
                tempAnchor3D.IsActive(0) = True
                tempAnchor3D.DrawPlan_TEMP(g, P3.Tiebacks, P3.DesignSections, P3.NODES, 0, P3.WaleSegments, 0, MyXo, MyYo, MyG, P3.DesignSections(nSectionCur).MyInfo, MyXcur, MyYcur, P3)
            End If
        ElseIf DeepCommandManager.IsActive("PushAddWaleStrutConfig3D") Then
            DrawPlanTempWaleSeg(g, MyG, ClickIs, P3)
        ElseIf DeepCommandManager.IsActive("PushDrawPerimeter3D") Or DeepCommandManager.IsActive("PushAddTunnel3D") Or DeepCommandManager.IsActive("PushDrawWallSegment3D") Or DeepCommandManager.IsActive("PushDraw2DDesignsSection") Or DeepCommandManager.IsActive("PushMovePlan") Or DeepCommandManager.IsActive("PushDrawCrossSection") Or DeepCommandManager.IsActive("PushDrawEmbankmentAlignment") Then
            ' Every line-drawing command shares one dashed red rubber-band line. It is drawn only
            ' after a click, and only while tempLineIsVisible is set.
            If ClickIs > 0 And tempLineIsVisible Then
                Using newPen As New Pen(Color.Red, 2)
                    newPen.DashStyle = Drawing2D.DashStyle.Dash
                    tempLINE.Draw(g, MyXo, MyYo, MyG, newPen)
                End Using
            End If
        ElseIf DeepCommandManager.IsActive("PushDrawSubwayAllignment") Or DeepCommandManager.IsActive("PushDrawUtilityAllignment") Then
            ' The cursor point, at the stored depth SubwayZ, is appended to the alignment only
            ' long enough to draw it.
            If ClickIs > 0 And tempSubwayLineIsVisible Then
                Dim mynode As New MOD_RC_Slab.Node3D
                mynode.X = MyXcur
                mynode.Y = MyYcur
                mynode.Z = SubwayZ
                mynode.X = MyXcur
                SubwayX = mynode.X
                mynode.Y = MyYcur
                SubwayY = mynode.Y
                mynode.Z = SubwayZ
                If showpoints = True Then
                    ShowxyzAxis(SubwayX, SubwayY, SubwayZ)
                End If
                SubPoints = ClickIs
                TempSubwayLine.AddPoint(mynode, alignmenttype)
                Try
                    Using newPen As New Pen(Color.Red, 2)
                        newPen.DashStyle = Drawing2D.DashStyle.Dash
                        TempSubwayLine.Draw(g, MyG, newPen, selectedpoint, MyXo, MyYo)
                    End Using
                Catch ex As Exception

                End Try
                ' Removing the point outside the Try means it is taken off even if drawing failed.
                ' This keeps TempSubwayLine holding only clicked points between repaints.
                TempSubwayLine.removeLastPoint()

            End If
        ElseIf DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") Then
            If ClickIs > 0 Then
                Dim mynode As New MOD_RC_Slab.Node3D
                mynode.X = MyXcur
                mynode.Y = MyYcur
                mynode.Z = SubwayZ
                ' The station preview uses the same append, draw and remove pattern with the
                ' cursor point.
                tempStation.AddPoint(mynode, alignmenttype)
                tempStation.Draw(g, MyG)
                tempStation.removeLastPoint()
            End If

        ElseIf IsGMAP Then
            If DeepCommandManager.IsActive("PushDrawMapRegion") Then
                If ClickIs > 0 And tempLineIsVisible Then
                    Using newPen As New Pen(Color.Red, 2)
                        newPen.DashStyle = Drawing2D.DashStyle.Dash
                        tempLINE.Draw(g, MyXo, MyYo, MyG, newPen)
                    End Using
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets tempFooting to default values at Xcur. The elevation is taken from the first surface
    ''' point of the stage 0 soil data.
    ''' </summary>
    Private Sub TempFooting_Redim()
        Dim NumberOfStages As Integer = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        Dim NumberOfWalls As Integer = Project3D.DesignSections(nSectionCur).GetNumberOfWalls
        ' Count minus one plus one equals Count, the next free index. For example, 3 existing
        ' footings give index 3.
        Dim Fnew As Integer = Project3D.Footings.Count - 1
        Fnew = Fnew + 1
        Dim EL = Project3D.DesignSections(nSectionCur).Staging(0).S(0).SurfaceL(0).Y
        If Not Project3D.DesignSections(nSectionCur).UseRightWall Then
            tempFooting.SetDefault(Xcur, EL, Fnew, 0, Project3D.DesignSections(nSectionCur).Staging(0).S, Project3D.GeneralInfo.UnitSystem, Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D.DesignSections(nSectionCur).GetNumberOfStages, Project3D)
        Else
            ' With a right wall, points at or left of the wall X of Staging(NumberOfWalls) use
            ' Staging(0) soil and wall, and points to the right use Staging(1). For example, wall
            ' X 20 and Xcur 25 select Staging(1).
            If Xcur <= Project3D.DesignSections(nSectionCur).Staging(NumberOfWalls).MyWall.X Then
                tempFooting.SetDefault(Xcur, EL, Fnew, 0, Project3D.DesignSections(nSectionCur).Staging(0).S, Project3D.GeneralInfo.UnitSystem, Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D.DesignSections(nSectionCur).GetNumberOfStages, Project3D)
            Else
                tempFooting.SetDefault(Xcur, EL, Fnew, 0, Project3D.DesignSections(nSectionCur).Staging(1).S, Project3D.GeneralInfo.UnitSystem, Project3D.DesignSections(nSectionCur).Staging(1).MyWall, Project3D.DesignSections(nSectionCur).GetNumberOfStages, Project3D)
            End If
        End If

    End Sub

End Class
