' Turns mouse and keyboard input on the plan view into model coordinates, status-bar readouts,
' rubber-band previews, view panning and the click-by-click placement of subway stations. Both
' mouse-move handlers convert the pixel position with myG.Xmin/Ymax, the MyXo/MyYo offsets and
' SCLP, optionally snap it, and store it in Xcur/Ycur. They then ask DeepCommandManager which
' command is active to decide which preview to update and whether to repaint.
' HandleAddingStationTemp and the station branch of Me_Move share ClickIs, tempPTS, tempStation,
' tempShapeType and currentSubwayLineIndx: the first advances that state on each click, and the
' second redraws the preview from it between clicks. Finishing a station, or pressing Escape in
' Key_Press, returns that state to idle (ClickIs 0, currentSubwayLineIndx -1, preview hidden).
Imports MODgraphs

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    'Dim of just the Mouse position and Scale of Plan Drawing

    ' DRAW LINE or CURVE


    Private Sub HandleAddingStationTemp(Optional OptComplete As Boolean = False)

        ' Advances station placement by one click, using ClickIs as the step counter. Step 0 asks
        ' the wizard for a shape and fixes the origin. Rectangles finish on the third click and
        ' circles on the second, while polygons keep collecting vertices until the method is
        ' called with OptComplete. Paths that finish a station reset the shared state and exit
        ' before the closing ClickIs += 1; every other path reaches it.
        Dim xdist As Double
        Dim ydist As Double
        ' With no subway line selected the click is ignored completely, and ClickIs is not
        ' advanced either.
        If currentSubwayLineIndx < 0 Then Exit Sub

        Dim subwayLine As SubwayAlignment = Project3D.SubwayLines(currentSubwayLineIndx)

        Select Case ClickIs
            Case 0
                ' First click: the points of any earlier attempt are discarded before a new shape
                ' is chosen.
                tempPTS.Clear()

                ' The shape type returned here decides which branch every later click of this
                ' station takes.
                tempShapeType = WizardDeepEX3D.AskStationWizardAtSubwayLine(subwayLine)

                tempStation.Points.Clear()

                ' Set origin at current cursor location
                tempPTS.Add(New NODE With {.X = Me.Xcur, .Y = Me.Ycur})
                ' SX is the default width handed to the reference setup: 70 for a rectangle,
                ' dropping to 22 when UnitSystem is above 1; a circle uses 40 or 16 the same way.
                Dim SX As Double = 70.0#
                Me.alignmenttype = 0
                Me.tempSubwayLineIsVisible = False
                Select Case Me.tempShapeType
                    Case 0 'rectangle
                        SX = 70.0#
                        If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22

                        WizardDeepEX3D.HandleSubwayStationSetPointOfReference(Xcur, Ycur, subwayLine, 0, Me.tempStation, SX)
                    Case 1 'circle
                        SX = 40.0#
                        If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 16

                        WizardDeepEX3D.HandleSubwayStationSetPointOfReference(Xcur, Ycur, subwayLine, 0, Me.tempStation, SX)

                    ' A polygon only records the cursor as its reference point; its vertices come
                    ' from the following clicks.
                    Case 2
                        Me.tempStation.PointOfRef = New Node3D With {.X = Me.Xcur, .Y = Me.Ycur}

                End Select


            Case Else
                Dim TX As Double
                Dim TY As Double
                Select Case tempShapeType
                    Case 0 'rectangle
                        ' The rectangle needs two more clicks, told apart by ClickIs.
                        Select Case ClickIs ' Second Click
                            Case 1
                                tempPTS.Add(New NODE With {.X = Me.Xcur, .Y = Me.Ycur})
                                Dim SX As Double = 70.0#
                                If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22

                                ' Second click: the preview rectangle is fitted to this point with
                                ' the default width, and the final width is still open.
                                WizardDeepEX3D.AdjustSubwayStationRect(Me.Xcur, Me.Ycur, subwayLine, 0, tempStation, SX)
                            Case 2
                                tempPTS.Add(New NODE With {.X = Me.Xcur, .Y = Me.Ycur})
                                Dim SX As Double = 70.0#
                                If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22
                                ' Third click: the width is derived from the cursor's offset
                                ' against the point that Projection_PointToLine returns for the
                                ' line through PointOfRef at AngleFromX.
                                Projection_PointToLine(Me.tempStation.PointOfRef.X, Me.tempStation.PointOfRef.Y, Me.tempStation.AngleFromX, Me.Xcur, Me.Ycur, xdist, ydist)
                                ' SX is twice that distance, rounded to one decimal; with the
                                ' cursor at (10,4) and the returned point at (10,0), the distance
                                ' is 4 and SX is 8.0, which replaces the default set above.
                                SX = Math.Round(2.0# * Math.Sqrt((Me.Xcur - xdist) ^ 2 + (Me.Ycur - ydist) ^ 2), 1)
                                TX = tempPTS(0).X
                                TY = tempPTS(0).Y

                                ' tempPTS(0) is the first-click origin and tempPTS(1) the
                                ' second-click point, so the station spans those two points with
                                ' width SX.
                                WizardDeepEX3D.HandleSubwayStationAdding(TX, TY, tempPTS(1).X, tempPTS(1).Y, subwayLine, tempShapeType, Nothing, SX)

                                ' Returning to idle: the next click starts a new station, and with
                                ' currentSubwayLineIndx at -1 the preview code stops reading the
                                ' line.
                                ClickIs = 0
                                tempStationIsVisible = False
                                currentSubwayLineIndx = -1
                                showpoints = False

                                CoordinatesSelectionBox.Visible = False
                                DeepCommandManager.ResetAllCommand()
                                Exit Sub
                        End Select
                    Case 1 'circular
                        ' A circle is complete on its second click; tempPTS then holds the origin
                        ' and this point.
                        tempPTS.Add(New NODE With {.X = Me.Xcur, .Y = Me.Ycur})
                        Dim SX As Double = 70.0#
                        If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22

                        Projection_PointToLine(Me.tempStation.PointOfRef.X, Me.tempStation.PointOfRef.Y, Me.tempStation.AngleFromX, Me.Xcur, Me.Ycur, xdist, ydist)
                        ' Same width rule as the rectangle's third click: twice the cursor's
                        ' distance to the returned point, rounded to one decimal.
                        SX = Math.Round(2.0# * Math.Sqrt((Me.Xcur - xdist) ^ 2 + (Me.Ycur - ydist) ^ 2), 1)
                        ' TX holds the X of the origin and TY its Y; they are passed as TX, TY, so
                        ' the call still receives X first.
                        TX = tempPTS(0).X
                        TY = tempPTS(0).Y

                        WizardDeepEX3D.HandleSubwayStationAdding(TX, TY, tempPTS(1).X, tempPTS(1).Y, subwayLine, tempShapeType, Nothing, SX)

                        ClickIs = 0

                        tempStationIsVisible = False
                        currentSubwayLineIndx = -1
                        showpoints = False

                        CoordinatesSelectionBox.Visible = False
                        DeepCommandManager.ResetAllCommand()
                        Exit Sub

                    Case 2 'Polygonal
                        ' Every click from the second onward appends a vertex at the cursor using
                        ' the current alignment type.
                        Me.tempStation.AddPoint(New Node3D With {.X = Me.Xcur, .Y = Me.Ycur}, Me.alignmenttype)
                        If OptComplete Then

                            ' Closes the ring by appending a copy of the first vertex, so the
                            ' outline handed on starts and ends at the same point.
                            Me.tempStation.AddPoint(New Node3D With {.X = Me.tempStation.Points(0).Point.X, .Y = Me.tempStation.Points(0).Point.Y}, Me.alignmenttype)

                            ' For a polygon the outline travels in tempStation itself, so the end
                            ' point is passed as zeros and the width as a fixed 5.0.
                            WizardDeepEX3D.HandleSubwayStationAdding(tempPTS(0).X, tempPTS(0).Y, 0.0#, 0.0#, subwayLine, tempShapeType, Me.tempStation, 5.0#)

                            ClickIs = 0

                            tempStationIsVisible = False
                            currentSubwayLineIndx = -1

                            showpoints = False

                            CoordinatesSelectionBox.Visible = False
                            DeepCommandManager.ResetAllCommand()
                            Exit Sub

                        End If
                End Select


        End Select
        ' Only reached when the station is not finished yet, so ClickIs counts the clicks taken so
        ' far.
        ClickIs += 1
    End Sub


    ''' <summary>
    ''' Mouse-move handler with the same coordinate, status and preview logic as Me_Move. It also
    ''' moves keyboard focus to MTXT_Command on every move and completes a 2D design section as soon
    ''' as ClickIs reaches 2.
    ''' </summary>
    Private Sub Me_Move_GMP(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim MyXg As Integer
        Dim MyYg As Integer
        Dim TXT1 As String = " "
        Dim TXT2 As String = " "
        MTXT_Command.Focus()
        ' Pixel to model: x grows rightwards from Xmin and y falls downwards from Ymax. With Xmin
        ' 100, e.X 250, MyXo 50 and SCLP 2, MyXcur = 100 + 200/2 = 200.
        MyXcur = myG.Xmin + (e.X - MyXo) / SCLP
        MyYcur = myG.Ymax - (e.Y - MyYo) / SCLP

        If Project3D_Deep.SnapOn Then
            ' Int floors, so snapping always rounds down: 12.7 with Snap 5 gives 10, and -12.7
            ' gives -15.
            MyXcur = Int(MyXcur / Project3D_Deep.Snap) * Project3D_Deep.Snap
            MyYcur = Int(MyYcur / Project3D_Deep.Snap) * Project3D_Deep.Snap
        End If
        Xcur = MyXcur
        Ycur = MyYcur

        ' Status panels 1 and 2 show three decimals; TXT2 holds a two-decimal pair.
        TXT2 = "X, Y: " & Math.Round(MyXcur, 2) & ", " & Math.Round(MyYcur, 2)
        STB.Panels(1).Text = "X: " & Math.Round(MyXcur, 3)
        STB.Panels(2).Text = "Y: " & Math.Round(MyYcur, 3)

        Dim IsMouseOver As Boolean

        If IsProjectPlan Then
            Dim TXT3 As String
            TXT3 = "Showing all items"
            Try

                Dim sn As Integer = Me.TBC_Stages.SelectedIndex
                ' Moving the mouse also sets the project's active stage to the selected stage tab,
                ' before the lowest elevation of that stage is looked up.
                Project3D.StageNumber = sn
                Dim z As Double = Project3D_Deep.Return_3D_LowestLevel(sn, Project3D.WaleSegments, Project3D.D3_CurrentLevel, Project3D)
                TXT3 = "El. " & Math.Round(z, 3) & Project3D.GeneralInfo.UnitL
            Catch ex As Exception

            End Try
            ' If the elevation lookup throws, panel 5 keeps the text "Showing all items".
            STB.Panels(5).Text = TXT3
        End If

        If e.Button = MouseButtons.Middle Then
            Dim MyXo_new As Double = myG.Xmin
            Dim MyYo_new As Double
            If 1 = 1 Then
                ' Middle-button pan: shifting Xmin and Xmax by DX brings the point under the
                ' cursor back to InitialX. If InitialX is 100 and the cursor now maps to 90, DX is
                ' 10 and the same pixel maps to 100 again.
                Dim DX As Double = InitialX - MyXcur
                myG.Xmin += DX
                myG.Xmax += DX

                MyYo_new = myG.Ymax
                Dim bb As Double = Project3D.DesignSections(nSectionCur).MyInfo.Bottom
                ' The vertical shift is applied only through MyYc below; Ymax is left unchanged.
                Dim DY As Double = InitialY - MyYcur

                WhatCalledMe = "1: FormMain_New.vb . Me.MouseRollerDrag"

                MyXg = e.X
                MyYg = e.Y

                MyXc += DX
                MyYc += DY

                If Not IsGMAP Then
                    DrawPlanBuffered()
                End If

            End If
        Else

            ' The rubber-band line is hidden by default and shown again only by the command
            ' branches below.
            tempLineIsVisible = False
            Me.MouseCur.X = e.X
            Me.MouseCur.Y = e.Y

            UpdateCurrentCommand()

            ' Check if mouse is over Model
            DetectMouseIsOver(0, IsMouseOver, False, Project3D, False)

            ' While placing a strut or an anchor, a repaint is forced only during the first stage
            ' (ClickIs 1); in Me_Move it is forced at every stage.
            If DeepCommandManager.IsActive("PushAddStrut3D") Then
                If ClickIs = 1 Then
                    IsMouseOver = True
                End If
            End If
            If DeepCommandManager.IsActive("PushAddAnchor3D") Then
                If ClickIs = 1 Then
                    IsMouseOver = True
                End If
            End If
            If DeepCommandManager.IsActive("PushAddWaleStrutConfig3D") Then
                IsMouseOver = True
            End If

            If DeepCommandManager.IsActive("PushDrawPerimeter3D") _
            Or DeepCommandManager.IsActive("PushAddTunnel3D") _
            Or DeepCommandManager.IsActive("PushDrawEmbankmentAlignment") Then

                IsMouseOver = True
                If ClickIs > 0 Then
                    tempLineIsVisible = True
                    ' The last entry of tempLINE.PT is the floating end that follows the cursor;
                    ' the earlier entries are the clicked points.
                    Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                    tempLINE.PT(uBound).X = MyXcur
                    tempLINE.PT(uBound).Y = MyYcur
                End If

            End If

            If DeepCommandManager.IsActive("PushDraw2DDesignsSection") Then
                IsMouseOver = True
                If ClickIs > 0 Then
                    tempLineIsVisible = True
                    Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                    tempLINE.PT(uBound).X = MyXcur
                    tempLINE.PT(uBound).Y = MyYcur
                    ' Once two points exist, the section is completed from mouse movement alone,
                    ' without another click.
                    If Not ClickIs < 2 Then
                        Handle_Draw_2D_DesignSectionComplete(Project3D)
                    End If
                End If
            End If

            If DeepCommandManager.IsActive("PushDrawSubwayAllignment") Or DeepCommandManager.IsActive("PushDrawUtilityAllignment") Then
                IsMouseOver = True
            End If


            If IsGMAP Then
                If DeepCommandManager.IsActive("PushDrawMapRegion") Then
                    IsMouseOver = True
                    If ClickIs > 0 Then
                        tempLineIsVisible = True
                        Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                        tempLINE.PT(uBound).X = MyXcur
                        tempLINE.PT(uBound).Y = MyYcur
                    End If
                End If
            End If


            If DeepCommandManager.IsActive("PushDrawWallSegment3D") Then
                IsMouseOver = True
                If ClickIs > 0 Then
                    tempLineIsVisible = True
                    Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                    tempLINE.PT(uBound).X = MyXcur
                    tempLINE.PT(uBound).Y = MyYcur
                End If
            End If

            ' A left button held longer than TimeMousePressedDragLimit moves the selected item of
            ' type 20, 21 or 22 with its own handler. If the time is over the limit but SEL_T is
            ' another value, nothing is moved.
            If e.Button = MouseButtons.Left And TimeMousePressed > TimeMousePressedDragLimit Then

                Select Case SEL_T
                    Case 20
                        Me.Object_Dragging = True
                        Me.HandleMoveTopoGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True
                    Case 21
                        Me.Object_Dragging = True
                        Me.HandleMoveSensorGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True
                    Case 22
                        Me.Object_Dragging = True
                        Me.HandleMoveInclinoGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True

                End Select
            Else
                ' Before the time limit, any selection shows PictureBox1 at the cursor pixel and
                ' records the model position in Object_X/Object_Y.
                If SEL_T >= 0 And e.Button = MouseButtons.Left Then
                    Object_Dragging = True
                    Me.PictureBox1.Visible = True
                    Object_X = MyXcur
                    Object_Y = MyYcur
                    Me.PictureBox1.Left = e.X
                    Me.PictureBox1.Top = e.Y
                End If
            End If

            If IsMouseOver Then
                Me.GMP.Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' General mouse-move handler. Unlike Me_Move_GMP, it refreshes SCLP from the map scale when
    ''' IsGMAP is set, hides both temporary lines before deciding what to show, and drives the
    ''' subway station preview.
    ''' </summary>
    Private Sub Me_Move(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim MyXg As Integer
        Dim MyYg As Integer
        Dim TXT1 As String = " "
        Dim TXT2 As String = " "
        If IsGMAP Then
            ' In map mode the scale is read from myG on every move, so the conversion below
            ' follows zooming.
            SCLP = Me.myG.ScaleX
        End If

        MyXcur = myG.Xmin + (e.X - MyXo) / SCLP
        MyYcur = myG.Ymax - (e.Y - MyYo) / SCLP

        If Project3D_Deep.SnapOn Then
            MyXcur = Int(MyXcur / Project3D_Deep.Snap) * Project3D_Deep.Snap
            MyYcur = Int(MyYcur / Project3D_Deep.Snap) * Project3D_Deep.Snap

        End If
        Xcur = MyXcur
        Ycur = MyYcur

        TXT2 = "X, Y: " & Math.Round(MyXcur, 2) & ", " & Math.Round(MyYcur, 2)
        STB.Panels(1).Text = "X: " & Math.Round(MyXcur, 3)
        STB.Panels(2).Text = "Y: " & Math.Round(MyYcur, 3)

        If IsProjectPlan Then
            Dim TXT3 As String = "Showing all items"
            Try
                Dim sn As Integer = Me.TBC_Stages.SelectedIndex
                Project3D.StageNumber = sn
                Dim z3D_level As Double = Project3D_Deep.Return_3D_LowestLevel(sn, Project3D.WaleSegments, Project3D.D3_CurrentLevel, Project3D)
                TXT3 = "El. " & Math.Round(z3D_level, 3) & Project3D.GeneralInfo.UnitL

            Catch ex As Exception

            End Try
            STB.Panels(5).Text = TXT3

        End If

        If e.Button = MouseButtons.Middle Then
            Dim MyXo_new As Double = myG.Xmin
            Dim MyYo_new As Double
            If 1 = 1 Then
                ' Pans the same way as in Me_Move_GMP: X through Xmin/Xmax so the grabbed point
                ' stays at InitialX, and Y only through MyYc.
                Dim DX As Double = InitialX - MyXcur
                myG.Xmin += DX
                myG.Xmax += DX

                MyYo_new = myG.Ymax
                Dim bb As Double = Project3D.DesignSections(nSectionCur).MyInfo.Bottom
                Dim DY As Double = InitialY - MyYcur

                WhatCalledMe = "1: FormMain_New.vb . Me.MouseRollerDrag"

                MyXg = e.X
                MyYg = e.Y

                MyXc += DX
                MyYc += DY

                If Not IsGMAP Then
                    DrawPlanBuffered()
                End If

            End If

        Else

            tempLineIsVisible = False
            tempSubwayLineIsVisible = False
            Me.MouseCur.X = e.X
            Me.MouseCur.Y = e.Y

            UpdateCurrentCommand()

            ' Check if mouse is over Model
            Dim IsMouseOver As Boolean
            DetectMouseIsOver(0, IsMouseOver, False, Project3D, False)

            If DeepCommandManager.IsActive("PushAddStrut3D") Then
                IsMouseOver = True
            End If
            If DeepCommandManager.IsActive("PushAddAnchor3D") Then
                IsMouseOver = True
            End If
            If DeepCommandManager.IsActive("PushAddWaleStrutConfig3D") Then
                IsMouseOver = True
            End If

            ' Each of these commands draws a rubber-band segment from the last clicked point to
            ' the cursor once at least one point exists.
            If DeepCommandManager.IsActive("PushDrawPerimeter3D") Or DeepCommandManager.IsActive("PushAddTunnel3D") _
            Or DeepCommandManager.IsActive("PushDraw2DDesignsSection") Or DeepCommandManager.IsActive("PushMovePlan") _
            Or DeepCommandManager.IsActive("PushDrawCrossSection") Or DeepCommandManager.IsActive("PushDrawEmbankmentAlignment") Then
                IsMouseOver = True
                If ClickIs > 0 Then
                    tempLineIsVisible = True
                    Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                    tempLINE.PT(uBound).X = MyXcur
                    tempLINE.PT(uBound).Y = MyYcur
                End If
            End If

            If DeepCommandManager.IsActive("PushDrawSubwayAllignment") Or DeepCommandManager.IsActive("PushDrawUtilityAllignment") Then
                IsMouseOver = True
                tempSubwayLineIsVisible = True
                If ClickIs > 0 Then

                    ' The coordinate entry box is hidden after the first click when stations is 1.
                    ' Otherwise it is hidden only once more clicks have been made than SubPoints.
                    If (Me.stations = 1) Then
                        Me.CoordinatesSelectionBox.Visible = False
                    Else
                        If (Me.SubPoints < Me.ClickIs) Then
                            Me.CoordinatesSelectionBox.Visible = False
                        End If
                    End If
                End If

            End If


            If IsGMAP Then
                If DeepCommandManager.IsActive("PushDrawMapRegion") Then
                    IsMouseOver = True
                    If ClickIs > 0 Then
                        tempLineIsVisible = True
                        Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                        tempLINE.PT(uBound).X = MyXcur
                        tempLINE.PT(uBound).Y = MyYcur
                    End If
                End If
            End If


            If DeepCommandManager.IsActive("PushDrawWallSegment3D") Then
                IsMouseOver = True
                If ClickIs > 0 Then

                    tempLineIsVisible = True
                    Dim uBound As Integer = tempLINE.PT.GetUpperBound(0)
                    tempLINE.PT(uBound).X = MyXcur
                    tempLINE.PT(uBound).Y = MyYcur

                End If

            End If


            If DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") Then
                ' The station preview is redrawn between clicks from the state that
                ' HandleAddingStationTemp builds. It indexes SubwayLines with
                ' currentSubwayLineIndx, which that method resets to -1 at the same time as it
                ' hides the preview.
                If Me.tempStationIsVisible Then
                    If ClickIs > 0 Then
                        Select Case tempShapeType  'rectangle
                            Case 0
                                ' Rectangle before its second click: the outline follows the
                                ' cursor with the default width.
                                If ClickIs < 2 Then
                                    Dim SX As Double = 70.0#
                                    If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22
                                    WizardDeepEX3D.AdjustSubwayStationRect(Xcur, Ycur, Project3D.SubwayLines(currentSubwayLineIndx), 0, tempStation, SX)

                                    IsMouseOver = True
                                Else
                                    Dim SX As Double = 70.0#
                                    If Project3D.GeneralInfo.UnitSystem > 1 Then SX = 22
                                    Dim xdist As Double
                                    Dim ydist As Double

                                    ' Rectangle after its second click: the width follows the
                                    ' cursor with the same doubled-distance rule used on the final
                                    ' click. The rectangle stays anchored at the second-click
                                    ' point tempPTS(1).
                                    Projection_PointToLine(Me.tempStation.PointOfRef.X, Me.tempStation.PointOfRef.Y, Me.tempStation.AngleFromX, Me.Xcur, Me.Ycur, xdist, ydist)
                                    SX = Math.Round(2.0# * Math.Sqrt((Me.Xcur - xdist) ^ 2 + (Me.Ycur - ydist) ^ 2), 1)
                                    WizardDeepEX3D.AdjustSubwayStationRect(tempPTS(1).X, tempPTS(1).Y, Project3D.SubwayLines(currentSubwayLineIndx), 0, Me.tempStation, SX)

                                    IsMouseOver = True
                                End If

                            Case 1
                                If ClickIs < 2 Then
                                    ' A circle's preview follows the cursor until its completing
                                    ' click.
                                    WizardDeepEX3D.AdjustSubwayStationCircular(Xcur, Ycur, Project3D.SubwayLines(currentSubwayLineIndx), 1, tempStation)
                                    IsMouseOver = True
                                End If
                            Case 2
                                ' A polygon's preview needs no adjustment here; it is repainted
                                ' once at least one vertex has been added.
                                If ClickIs > 1 Then
                                    IsMouseOver = True
                                End If

                        End Select
                    End If

                End If

            End If
            If e.Button = MouseButtons.Left And TimeMousePressed > TimeMousePressedDragLimit Then
                Select Case SEL_T
                    Case 20
                        Me.Object_Dragging = True
                        If IsGMAP Then
                            If Me.Object_Dragging Then
                                ' While an item is dragged in map mode, GMP's drag button is
                                ' switched to Right, so left-button movement goes to the item
                                ' rather than to GMP's own dragging.
                                Me.GMP.DragButton = Windows.Forms.MouseButtons.Right
                            End If
                        End If
                        Me.HandleMoveTopoGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True
                    Case 21
                        Me.Object_Dragging = True
                        If IsGMAP Then
                            If Me.Object_Dragging Then
                                Me.GMP.DragButton = Windows.Forms.MouseButtons.Right
                            End If
                        End If
                        Me.HandleMoveSensorGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True
                    Case 22
                        Me.Object_Dragging = True
                        If IsGMAP Then
                            If Me.Object_Dragging Then
                                Me.GMP.DragButton = Windows.Forms.MouseButtons.Right
                            End If
                        End If
                        Me.HandleMoveInclinoGraph()
                        Me.Cursor = Cursors.NoMove2D
                        IsMouseOver = True

                End Select
            Else
                If SEL_T >= 0 And e.Button = MouseButtons.Left Then
                    Object_Dragging = True
                    Object_X = MyXcur
                    Object_Y = MyYcur
                    ' PictureBox1 is only shown on the non-map view; in map mode only the model
                    ' position is recorded.
                    If Not IsGMAP Then
                        Me.PictureBox1.Visible = True
                        Me.PictureBox1.Left = e.X
                        Me.PictureBox1.Top = e.Y
                    End If


                End If
            End If

            If IsMouseOver Then
                If IsGMAP Then
                    If Object_Dragging Then
                        Me.GMP.DragButton = Windows.Forms.MouseButtons.Right
                    End If
                    Me.GMP.Invalidate()
                Else
                    ' The map control repaints through Invalidate, while the plain view redraws
                    ' through DrawBasicOrGMAP.
                    DrawBasicOrGMAP()
                End If
            End If
            ' Restores GMP's left-button dragging once no item is being dragged, undoing the
            ' switch made above.
            If Not Me.Object_Dragging Then
                If IsGMAP Then
                    If Me.GMP.DragButton = Windows.Forms.MouseButtons.Right Then
                        Me.GMP.DragButton = Windows.Forms.MouseButtons.Left
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Double-click: a left double-click reports the click to model detection, and a right
    ''' double-click selects the item under the cursor and opens the context menu.
    ''' </summary>
    Private Sub Me_MouseDoubleClick(ByVal Sender As Object, ByVal e As MouseEventArgs) Handles GMP.MouseDoubleClick, Me.MouseDoubleClick

        Me.MouseCur.X = e.X
        Me.MouseCur.Y = e.Y
        ' Uses the same pixel-to-model conversion as the move handlers but without snapping, so
        ' detection works on the exact clicked position.
        Dim Xorig As Double = myG.Xmin + (e.X - MyXo) / SCLP
        Dim Yorig As Double = myG.Ymax - (e.Y - MyYo) / SCLP
        If IsProjectPlan Then
            Dim ClickFlg As Boolean
            If e.Button = MouseButtons.Left Then ClickFlg = True
            Dim IsMouseOver As Boolean
            DetectMouseIsOver(0, IsMouseOver, True, Project3D, ClickFlg)


        End If

        Try
            If e.Button = MouseButtons.Right Then
                DetectPlan_MouseDown(Project3D.DesignSections(nSectionCur).StageCur, Xorig, Yorig, Project3D.Buildings, Project3D.DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, True, nSectionCur, MouseCur, Project3D)
                ' The context menu opens only when the detection left a selection (SEL_T 0 or
                ' above); any exception during detection or display is swallowed.
                If SEL_T >= 0 Then
                    RightMenu.Show(Me, MouseCur)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Enter runs the typed command. Arrow keys pan the view centre, and Delete removes the
    ''' selection for the current stage. Other keys feed numeric coordinate entry while an alignment
    ''' or polygonal station is being drawn.
    ''' </summary>
    Public Sub Key_Down(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MTXT_Command.KeyDown, GMP.KeyDown, Me.KeyDown

        If e.KeyCode = Keys.Enter Then

            Dim TXT1 As String = " "
            HandleEnterPress(TXT1)
        Else
            Dim viewPanned As Boolean
            ' The pan step is 5 per key press, or 2 when UnitSystem is above 1. Up and Right
            ' increase MyYc and MyXc, while Down and Left decrease them.
            Dim step01 As Double = 5.0#
            If Project3D.GeneralInfo.UnitSystem > 1 Then step01 = 2
            If e.KeyCode = Keys.Up Then
                viewPanned = True
                MyYc += step01
            End If
            If e.KeyCode = Keys.Left Then
                viewPanned = True
                MyXc += -step01
            End If
            If e.KeyCode = Keys.Right Then
                viewPanned = True
                MyXc += step01
            End If
            If e.KeyCode = Keys.Down Then
                viewPanned = True
                MyYc += -step01
            End If
            If e.KeyCode = Keys.Delete Then
                Handle_Delete_Pressed(Me.TBC_Stages.SelectedIndex, Project3D)
            Else

                ' Delete skips this branch, so a Delete press never triggers a repaint or numeric
                ' entry here.
                If viewPanned Then
                    Me.Invalidate()
                End If

                If DeepCommandManager.IsActive("PushDrawSubwayAllignment") Or DeepCommandManager.IsActive("PushDrawUtilityAllignment") Then
                    ' Digit keys build Numberstring, which ChangeValuexyz then applies. The flag
                    ' passed to CheckIfKeyIsNUmber is False for alignments and True for polygonal
                    ' stations.
                    CheckIfKeyIsNUmber(e, False)

                    ChangeValuexyz(Numberstring)
                Else
                    If DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") Then
                        If tempShapeType = 2 Then
                            CheckIfKeyIsNUmber(e, True)
                            ChangeValuexyz(Numberstring)
                        End If
                    End If

                End If

            End If

        End If


    End Sub

    Public Sub Key_Press(sender As Object, ex As KeyPressEventArgs) Handles MTXT_Command.KeyPress, Me.KeyPress

        ' Character input for the command line. Escape cancels every command and clears all
        ' temporary drawing state; Enter marks the general tree for an update. Both clear the
        ' command text and redraw, and every path ends by refreshing the current command.
        Dim key As Integer
        Dim sn As Integer = Project3D.DesignSections(nSectionCur).StageCur
        ' The flag is cleared on every key press and set again only by Enter, so it stays True
        ' only for the Enter press itself.
        UpdateGenTreeNow = False
        Dim TXT2 As String = ""
        TXT2 = ex.KeyChar.ToString
        key = Asc(ex.KeyChar)

        ' Escape (code 27) resets the same state that a finished station resets, and also clears
        ' SubPoints, TempSubwayLine and status panel 4.
        If key = 27 Then
            DeepCommandManager.ResetAllCommand()
            ClickIs = 0
            STB.Panels(4).Text = ""

            SubPoints = 0
            Me.tempSubwayLineIsVisible = False
            Me.currentSubwayLineIndx = -1
            Me.tempStationIsVisible = False
            TempSubwayLine = New SubwayAlignment
            Me.CoordinatesSelectionBox.Visible = False
            Me.CoordinatesSelectionBox.Hide()



        ElseIf key = 13 Then
            UpdateGenTreeNow = True

        Else
            ' Keys other than Escape and Enter skip the clearing and redraw and go to the editing
            ' handling at label 100.
            GoTo 100
        End If

        MTXT_Command.Text = ""
        If Not IsGMAP Then
            DrawPlanBuffered()
        End If
        GoTo exita

100:    If key = 8 Then 'backspace
            Try
                TXT2 = MTXT_Command.Text
                ' For backspace, TXT2 becomes the command text less its last character. A single
                ' character leaves "", and an empty text (L = -1) stays empty.
                Dim L As Integer = TXT2.Length - 1
                If L > 0 Then
                    TXT2 = TXT2.Substring(0, TXT2.Length - 1)
                ElseIf L = 0 Then
                    TXT2 = ""
                End If

            Catch ex1 As Exception

            End Try

        Else
            TXT2 = ex.KeyChar
            Try
            Catch ex1 As Exception
            End Try
        End If

' Every path through the method ends here, so the current command display is refreshed after each
' key.
exita:

        UpdateCurrentCommand()

    End Sub
    ''' <summary>
    ''' Redraws the plain plan view; in map mode it does nothing, and any drawing exception is
    ''' swallowed.
    ''' </summary>
    Private Sub TSB_Letters_Click(sender As Object, e As EventArgs)
        Try

            If Not IsGMAP Then
                DrawPlanBuffered()
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
