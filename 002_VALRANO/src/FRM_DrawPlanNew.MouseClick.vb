' Handles a mouse click on the plan control in two phases that share one pair of plan coordinates.
' The click pixel is first mapped to plan coordinates, then the command active in
' DeepCommandManager picks a single branch that adds, erases or edits project items such as
' footings, borings, walers and temporary lines. A second phase, run inside its own Try, detects
' what lies under the cursor to open context menus, toggle monitoring graphs or finish commands
' that need a picked item. Module-level state such as SEL_T, SEL_i, ClickIs, Xcur and Ycur carries
' a selection or a drawing from one click to the next. Unless a branch exits early, the method
' ends by refreshing the selected point.
Imports GMap.NET

Imports System.Security.Cryptography
Imports VALRANO.MODgraphs
Imports VALRANO.ModMain
Imports DeepEx2  
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Point
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports MIDASAPI.MOD_MidasConnection
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MODprojectStage
Imports VALRANO.MOD_TiltMeter
Imports Utilities
Imports VALRANO.MOD_DrawDeepEX2D
Imports MODFlood3D
Imports VALRANO.MOD_SectionTunnels

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

#Region "MOUSE"


    ''' <summary>
    ''' Any branch that calls Exit Sub skips both the detection phase and the point reselection at
    ''' the end, so adding or removing an early exit changes what later clicks see as selected.
    ''' </summary>
    Private Sub Mouse_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim i As Integer
        Dim j As Integer
        Dim X As Double
        Dim Y As Double
        Dim h As Integer
        ' Starts at zero, so with no design sections the loop below leaves it at 0; otherwise it
        ' ends as the largest stage count of any section, e.g. sections with 3, 5 and 4 stages
        ' give 5.
        Dim nStg As Integer = 0
        ' Passed to the right-click detection call; tfChnPath plays the same role for the
        ' left-click detection, and nj is passed to detection and later reused as prompt text.
        Dim tf As Boolean
        Dim tfChnPath As Boolean
        Dim nj As String


        With Project3D

            For h = 0 To .DesignSections.GetUpperBound(0)

                nStg = Max(nStg, .DesignSections(h).GetNumberOfStages)

            Next

            ' The timer is started only for a left press while TimeMousePressed is zero or
            ' negative; with a positive TimeMousePressed a click leaves the timer alone.
            If e.Button = MouseButtons.Left AndAlso TimeMousePressed <= 0 Then MyTimer.Start()

            If TrackCommand = TrackingType.OnClick Then


                i = e.X
                j = e.Y


                ' Pixel to plan mapping: subtract the drawing origin, divide by the scale, then
                ' offset from the view's left edge; Y is taken down from the top edge because
                ' screen rows grow downward. Example: Xmin 100, MyXo 20, SCLP 2 and a click at
                ' column 220 give 100 + 200 / 2 = 200; Ymax 500, MyYo 10 and row 110 give 500 -
                ' 100 / 2 = 450. In map mode the buffered plan is not redrawn.
                MyXc = myG.Xmin + (i - MyXo) / SCLP
                MyYc = myG.Ymax - (j - MyYo) / SCLP
                If IsGMAP = False Then DrawPlanBuffered()

            End If

            MouseCur.X = e.X
            MouseCur.Y = e.Y

            ' The same mapping is recomputed for every click whatever the tracking mode; these X
            ' and Y go to the command handlers below, while some branches use Xcur and Ycur
            ' instead.
            X = myG.Xmin + (e.X - MyXo) / SCLP
            Y = myG.Ymax - (e.Y - MyYo) / SCLP


            If DeepCommandManager.IsActive("PushAddFooting") Then


                ' The count taken before the add lets the catch remove only a footing this branch
                ' appended, so a failure part way leaves the Footings list with its earlier
                ' length.
                Dim nFootingsBefore As Integer = .Footings.Count
                Try
                    .Footings.Add(New Footing(True))
                    Dim dex As Int32 = .Footings.Count - 1

                    ' The elevation is the ground surface at the clicked X for the current stage
                    ' of the current section; SetDefault also receives nStg, and the plan Y is
                    ' written after SetDefault so the clicked position replaces whatever Y it set.
                    Dim tel As Double = Y_Surface(.DesignSections(nSectionCur).StageCur, X, .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur), .DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
                    .Footings(dex).SetDefault(X, tel, dex, .DesignSections(nSectionCur).StageCur, .DesignSections(nSectionCur).Staging(0).S, .DesignSections(nSectionCur).MyInfo.UnitSystem, .DesignSections(nSectionCur).Staging(0).MyWall, nStg, Project3D)
                    .Footings(dex).Y = Y

                    ' The footing form is given the new index dex together with the current
                    ' section and stage.
                    Dim frm As New FRM_Footing(0, dex, .DesignSections(nSectionCur).MyInfo.UnitSystem, .DesignSections(nSectionCur).StageCur, False, -1, -1, -1, nSectionCur)
                    ' Reached only if every step above succeeded. On an exception the catch
                    ' leaves the command active.
                    DeepCommandManager.ResetAllCommand()
                Catch ex As Exception
                    ' The count test covers a failure inside Add itself, when nothing was appended
                    ' and nothing must be removed.
                    If .Footings.Count > nFootingsBefore Then .Footings.RemoveAt(.Footings.Count - 1)
                    MsgBox(ex.Message, MsgBoxStyle.Critical, MyProgName & ": Add Footing")
                End Try


            ElseIf DeepCommandManager.IsActive("PushErase") Then

                Try
                    ' Only SEL_T = 1 is acted on, using the index SEL_N left by an earlier
                    ' detection; any other selection type does nothing, and exceptions in this
                    ' branch are discarded without a message.
                    Select Case SEL_T

                        Case 1

                            i = MsgBox("Are you sure you want to erase this footing?", MsgBoxStyle.YesNo, MyProgName & ": Erase Item?")

                            If i = vbYes Then
                                EraseFooting(.Footings, SEL_N)
                            End If
                    End Select
                Catch ex As Exception
                End Try


            ElseIf DeepCommandManager.IsActive("PushAddUniformAreaLoad") Then
                ' Each click appends Xcur and Ycur to the two arrays, growing them by one with
                ' ReDim Preserve; the first click also sets DrawDeepEX2D to use the clicked
                ' points. After three clicks MyClickIs is 3 and the arrays hold indices 0 to 2.
                If MyClickIs = 0 Then DrawDeepEX2D.UseClickedXY = True
                ReDim Preserve MyClickedX(0 To MyClickIs)
                ReDim Preserve MyClickedY(0 To MyClickIs)

                MyClickedX(MyClickIs) = Xcur
                MyClickedY(MyClickIs) = Ycur
                MyClickIs += 1
                .DesignSections(nSectionCur).UpdateBitmapsNow = True

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushSplit3D") Then
                ' The project-plan branches below act only on the left button and pass the plan
                ' coordinates to their handlers; a right click with one of these commands active
                ' enters the branch, does nothing, and goes on to the detection phase.
                If e.Button = MouseButtons.Left Then

                    Handle_SPLIT_3D(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushAddStrut3D") Then
                If e.Button = MouseButtons.Left Then

                    Handle_Add_Strut3D(X, Y, Project3D)

                End If
            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushAddAnchor3D") Then
                If e.Button = MouseButtons.Left Then

                    Handle_Add_Anchor3D(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushAddWaleStrutConfig3D") Then
                If e.Button = MouseButtons.Left Then

                    ' Wale-strut configuration also takes the stage selected in the stage tab and
                    ' the current 3D level.
                    Handle_Add_WaleStrutConfig3D(X, Y, TBC_Stages.SelectedIndex, .D3_CurrentLevel, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDesignSupport") Then

                If e.Button = MouseButtons.Left Then

                    Handle_Optimize_Member(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDrawPerimeter3D") Then

                If e.Button = MouseButtons.Left Then

                    ' Perimeter, cross section, tunnel, 2D section, embankment and wall segment
                    ' drawing all call this same temporary line handler with the plan point, so at
                    ' click time they differ only by which command is active.
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDrawCrossSection") Then

                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushAddTunnel3D") Then

                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If
            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDraw2DDesignsSection") Then

                ' Because this branch comes first, the later PushDraw2DDesignsSection branch is
                ' reached only when IsProjectPlan is False.
                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDrawEmbankmentAlignment") Then

                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If
            ElseIf IsGMAP AndAlso DeepCommandManager.IsActive("PushDrawMapRegion") Then

                ' Map region drawing goes through the map variant of the handler, which takes only
                ' the plan point and not Project3D.
                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLineGMAP(X, Y)
                End If

            ElseIf IsProjectPlan AndAlso DeepCommandManager.IsActive("PushDrawWallSegment3D") Then

                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLine(X, Y, Project3D)

                End If

            ElseIf DeepCommandManager.IsActive("PushDraw2DDesignsSection") Then

                ' Outside the project plan, the section is completed once ClickIs reaches 2; the
                ' exit on any left click skips the detection phase and the final point reselection
                ' even when fewer points exist.
                If e.Button = MouseButtons.Left Then

                    If ClickIs >= 2 Then

                        Handle_Draw_2D_DesignSectionComplete(Project3D)

                    End If
                    Exit Sub

                End If

            ElseIf DeepCommandManager.IsActive("PushMovePlan") Then

                ' Each left click adds a map point; once two points exist the plan is moved, and
                ' the exit skips the rest of the method either way.
                If e.Button = MouseButtons.Left Then
                    Handle_ClickDrawTemporaryLineGMAP(X, Y)
                    If ClickIs >= 2 Then

                        Handle_MovePlan()

                    End If
                    Exit Sub

                End If

            ElseIf DeepCommandManager.IsActive("PushDrawWalerFull3D") Then

                ' Wall detection uses the pixel position MouseCur, not plan coordinates, and only
                ' the first detected perimeter and its first detected segment are used; a click
                ' over no wall leaves the command active for another try.
                Dim detectedWallPerimters As List(Of Integer) = Project3D.DetectWallPerimeters3D(MOD_3D_Project.Project3D.WallPerimeters, MouseCur.X, MouseCur.Y, False)

                If detectedWallPerimters.Count > 0 Then

                    Dim DetectedWallSegmentKey As List(Of Integer) = MOD_WallPerimeters.DetectWallSegments3D(MOD_3D_Project.Project3D.WallPerimeters(detectedWallPerimters(0)).SEGS, MouseCur.X, MouseCur.Y, False)

                    If DetectedWallSegmentKey.Count > 0 Then

                        ' The new waler is read back as the last element of WaleSegments after
                        ' this call, then filled from the wall segment's end nodes and from the
                        ' perimeter and segment indices, with the other indices and the section
                        ' type set to 0.
                        MOD_3D_Project.Project3D.WallPerimeters(detectedWallPerimters(0)).AddWalerSegment(MOD_3D_Project.Project3D.WaleSegments, True, MOD_3D_Project.Project3D)
                        Dim waleSeg As MOD_Wales3D.WaleSegment = MOD_3D_Project.Project3D.WaleSegments(MOD_3D_Project.Project3D.WaleSegments.Count - 1)
                        Dim wallSeg As MOD_WallPerimeters.WallSegment = MOD_3D_Project.Project3D.WallPerimeters(detectedWallPerimters(0)).SEGS(DetectedWallSegmentKey(0))
                        With waleSeg
                            .N1 = wallSeg.N1
                            .N2 = wallSeg.N2

                            .WS_Index = DetectedWallSegmentKey(0)
                            .WP_Index = detectedWallPerimters(0)
                            .WL_Index = 0
                            .SP_Index = 0
                            .WalerSectionType = 0

                            ' A current level index of zero or more takes that level's elevation
                            ' from D3_Levels; a negative index falls back to the lowest level
                            ' returned for the current stage.
                            Dim levelZ As Double
                            If MOD_3D_Project.Project3D.D3_CurrentLevel >= 0 Then
                                levelZ = MOD_3D_Project.Project3D.D3_Levels(MOD_3D_Project.Project3D.D3_CurrentLevel)
                            Else
                                levelZ = Project3D_Deep.Return_3D_LowestLevel(MOD_3D_Project.Project3D.StageNumber, MOD_3D_Project.Project3D.WaleSegments, MOD_3D_Project.Project3D.D3_CurrentLevel, MOD_3D_Project.Project3D)
                            End If

                            .Z = levelZ
                            ' The waler form receives the new segment, its wall perimeter and the
                            ' wall segment's bracing lines; the command is reset only after a
                            ' segment was found.
                            Dim frm As New FRM_3DWaleSegment(waleSeg, MOD_3D_Project.Project3D.WallPerimeters(detectedWallPerimters(0)), False, wallSeg.BracingLines)
                        End With
                        DeepCommandManager.ResetAllCommand()
                    End If
                End If

            ElseIf e.Button = MouseButtons.Left AndAlso DeepCommandManager.IsActive("PushPositionBoringOnMap") Then

                ' The command is cleared before anything else, so one click ends positioning even
                ' when the section has no boring to move.
                DeepCommandManager.ResetAllCommand()

                ClickIs = 0
                Dim bor As Integer = .DesignSections(ModMain.nDesignSection).BoringIndex
                ' Only a boring index above zero is moved; an index of 0 or less leaves all
                ' borings untouched and skips the form and the redraw.
                If bor > 0 Then

                    ' Xcur and Ycur give the plan position; in map mode the same pixel is also
                    ' converted to latitude and longitude through the map control.
                    .Borings(bor).X = Xcur
                    .Borings(bor).Y = Ycur

                    If IsGMAP Then
                        .Borings(bor).Latitude = GMP.FromLocalToLatLng(MouseCur.X, MouseCur.Y).Lat
                        .Borings(bor).Longitude = GMP.FromLocalToLatLng(MouseCur.X, MouseCur.Y).Lng
                    End If

                    Dim frm As New LayerData(bor, ModMain.nDesignSection, False, False)
                    If IsGMAP = True Then
                        GMP.Invalidate()
                    End If
                    Me.ParentForm.Invalidate()
                End If
            ElseIf DeepCommandManager.IsActive("PushPositionAddBoringOnMap") Then

                ' The command is cleared first, so each click adds at most one boring.
                DeepCommandManager.ResetAllCommand()

                ClickIs = 0
                Dim bo As New Boring(False)
                ' The boring at index 1 is the template: its layers are copied, then shifted so
                ' the top layer's elevation matches the initial ground at the new point.
                .Borings(1).CopyTo(bo, False, False)

                bo.X = Xcur
                bo.Y = Ycur


                Dim elev As Double = Project3D_Deep.GetInitialSurfaceElevationAtPoint(bo.X, bo.Y, Project3D)

                ' Every layer moves by the same rounded difference, so layer thicknesses are kept.
                ' Example: ground 102.5 and top layer EL 100.0 give ddelt 2.5, so layers at 100,
                ' 95 and 90 become 102.5, 97.5 and 92.5.
                Dim ddelt As Double = Math.Round(elev - bo.MyLayers(1).EL, 3)
                For Each lay In bo.MyLayers
                    lay.EL += ddelt
                Next

                ' Arithmetic binds before &, so with 3 borings in the list the new name is "B4".
                bo.Name = "B" & .Borings.Count + 1
                .Borings.Add(bo)


                ' The new boring is the last list item, and that index goes to the layer data
                ' form.
                Dim bor As Integer = .Borings.Count - 1
                Dim frm As New LayerData(bor, ModMain.nDesignSection, False, False)


            End If

        End With


        ' The detection phase runs after every branch above that did not exit; any exception in it
        ' is discarded, and the point reselection below still runs.
        Try


            ' Outside the project plan, DetectPlan_MouseDown is given the plan point, buildings
            ' and project info along with SEL_T, SEL_N, SEL_i and Sel_j, and the tests below read
            ' SEL_T after it returns.
            If Not IsProjectPlan Then
                DetectPlan_MouseDown(Project3D.DesignSections(nSectionCur).StageCur, X, Y, Project3D.Buildings, Project3D.DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, True, nSectionCur, MouseCur, Project3D)

                ' With an item selected, a double click or a right click opens the item menu,
                ' except while the erase command is active.
                If SEL_T >= 0 And Not DeepCommandManager.IsActive("PushErase") Then


                    If e.Clicks = 2 Or e.Button = MouseButtons.Right Then

                        RightMenu.Show(Me, MouseCur)

                    End If


                End If


                ' A negative SEL_T means nothing was detected; a right click then opens the
                ' general menu instead.
                If SEL_T < 0 And e.Button = MouseButtons.Right Then

                    CTNM_Right.Show(Me, MouseCur)

                End If

            Else

                If e.Button = MouseButtons.Right Then

                    Dim detections As New DetectionCollection
                    Dim tStage As Integer = TBC_Stages.SelectedIndex
                    ' Right click in the project plan: detection uses the stage selected in the
                    ' tab, and a negative index means nothing was hit, so no menu opens.
                    Dim detectIndex As Integer = Project3D.UpdateDetectedItems(tStage, myG, MouseCur, detections, tf, nj, False)

                    If detectIndex >= 0 Then


                        ' Keeps the pixel at which the menu was requested.
                        MouseCurSelected.X = MouseCur.X
                        MouseCurSelected.Y = MouseCur.Y

                        ' Priority is utility lines, subway lines, subway stations, then cross
                        ' sections; the first non-empty list sets the selection and opens its
                        ' menu, and the exit stops later lists from overriding it. Utility lines
                        ' share the subway alignment menu but set their own SEL_T.
                        If detections.valUtilityLines IsNot Nothing Then
                            If detections.valUtilityLines.Count > 0 Then

                                SEL_i = detections.valUtilityLines(0)
                                SEL_T = SEL_ITEM_UTILITYLINE

                                CNTM_SubwayAlignment.Show(Me, MouseCur)
                                Exit Sub
                            End If

                        End If

                        If detections.valSubwayLines IsNot Nothing Then
                            If detections.valSubwayLines.Count > 0 Then

                                SEL_i = detections.valSubwayLines(0)
                                SEL_T = SEL_ITEM_SUBWAYLINE

                                CNTM_SubwayAlignment.Show(Me, MouseCur)
                                Exit Sub
                            End If
                        End If

                        If detections.valSubStations IsNot Nothing Then
                            If detections.valSubStations.Count > 0 Then

                                ' A subway station is addressed by two indices, kept in SEL_i and
                                ' Sel_j.
                                SEL_i = detections.valSubStations(0).Index1
                                Sel_j = detections.valSubStations(0).Index2

                                SEL_T = SEL_ITEM_SUBWAYSTATION

                                CNTM_SubwayAlignment.Show(Me, MouseCur)
                                Exit Sub
                            End If
                        End If

                        If detections.valCrossSec IsNot Nothing Then
                            If detections.valCrossSec.Count > 0 Then

                                ' Cross sections set SEL_i but leave SEL_T as it was.
                                SEL_i = detections.valCrossSec(0)

                                CNTM_Sections.Show(Me, MouseCur)
                                Exit Sub
                            End If

                        End If

                        ' Any other detected item opens the support menu.
                        SupportMenu.Show(Me, MouseCur)

                    End If


                ElseIf e.Button = MouseButtons.Left And e.Clicks = 1 Then

                    Dim detections As New DetectionCollection
                    Dim tStage As Integer = TBC_Stages.SelectedIndex
                    ' Detection runs before the monitoring checks because the section wizards and
                    ' alignment commands further down read the same collection, even when no
                    ' monitoring site is loaded.
                    Dim detectIndex As Integer = Project3D.UpdateDetectedItems(tStage, myG, MouseCur, detections, tfChnPath, nj, False)

                    ' Monitoring graphs are handled only with a loaded site. Existing graph boxes
                    ' are tested before the items they plot, in the order topo, sensor,
                    ' inclinometer; a hit selects that graph, records the click both in pixels and
                    ' in plan coordinates, and exits.
                    If MOD_InclinoViewer.MySite IsNot Nothing Then

                        Dim detected As List(Of Integer) = GraphContainer.GraphsContainerDetectionPathStatus(MouseCur.X, MouseCur.Y, TopoGraphController.MyGraphs, False)


                        If detected.Count > 0 Then

                            SEL_T = SEL_ITEM_TOPOGRAPH

                            SEL_i = detected(0)

                            PosInit.X = MouseCur.X
                            PosInit.Y = MouseCur.Y


                            PosInitNode.X = Xcur
                            PosInitNode.Y = Ycur
                            Exit Sub

                        Else

                            Dim detected_sensors As List(Of Integer) = SensorGraphController.SensorConnectGraphContainedPathStatus(MouseCur.X, MouseCur.Y, False)
                            If detected_sensors.Count > 0 Then

                                SEL_T = SEL_ITEM_SENSORGRAPH
                                SEL_i = detected_sensors(0)

                                PosInit.X = MouseCur.X
                                PosInit.Y = MouseCur.Y


                                PosInitNode.X = Xcur
                                PosInitNode.Y = Ycur
                                Exit Sub

                            Else
                                Dim detected_incls As List(Of Integer) = InclinoGraphController.DetectedItems(MouseCur.X, MouseCur.Y)

                                If detected_incls.Count > 0 Then
                                    SEL_T = SEL_ITEM_INCLINOGRAPH
                                    SEL_i = detected_incls(0)

                                    PosInit.X = MouseCur.X
                                    PosInit.Y = MouseCur.Y

                                    PosInitNode.X = Xcur
                                    PosInitNode.Y = Ycur
                                    Exit Sub
                                End If
                            End If
                        End If

                        ' Clicking a topo measurement set toggles its path check: checking finds
                        ' or adds its connector and rebuilds the graph at the click, unchecking
                        ' rebuilds it with False and then removes the connector. When unchecking
                        ' finds no connector, the index is negative and the code continues to the
                        ' next checks.
                        If detections.valTopo.Count > 0 Then

                            Dim selectedsetdetectionpath As MOD_TopoMonitoringDrawing.TopoMeasurementSetDetectionPath = MOD_InclinoViewer.MySite.TopoDetection(detections.valTopo(0))
                            selectedsetdetectionpath.DetectPath.IsChecked = Not selectedsetdetectionpath.DetectPath.IsChecked

                            If selectedsetdetectionpath.DetectPath.IsChecked Then

                                Dim ConnectorIndex As Integer = TopoGraphController.TopoContain.GetTopoConnectorIndexFromMatchOrAdd(selectedsetdetectionpath.TAG_SET, selectedsetdetectionpath.TAG_GROUP)

                                TopoPointReportGenerator.RegenerateGraphFromMatchTopoConnector(TopoGraphController, ConnectorIndex, True, MOD_InclinoViewer.MyOptions.DisplayDate, Nothing, MOD_InclinoViewer.MySite, Xcur, Ycur)

                                Me.Refresh()

                                Exit Sub

                            Else

                                Dim ConnectorIndex As Integer = TopoGraphController.TopoContain.GetTopoConnectorIndexFromMatch(selectedsetdetectionpath.TAG_SET, selectedsetdetectionpath.TAG_GROUP)

                                If ConnectorIndex >= 0 Then

                                    TopoPointReportGenerator.RegenerateGraphFromMatchTopoConnector(TopoGraphController, ConnectorIndex, False, MOD_InclinoViewer.MyOptions.DisplayDate, Nothing, MOD_InclinoViewer.MySite, Xcur, Ycur)

                                    TopoGraphController.TopoContain.Items.RemoveAt(ConnectorIndex)
                                    Me.Refresh()

                                    Exit Sub

                                End If

                            End If

                        End If

                        ' Sensors use the same toggle; a checked sensor gets its curves
                        ' regenerated and its graph shown at Xcur + 5 and Ycur, sized in pixels
                        ' with a date x-axis. Unchecking only removes the matching connector and
                        ' does not exit, so the later checks still run for this click.
                        If detections.valSens.Count > 0 Then

                            Dim selectedsensor As MOD_TiltMeter.SensorCollection = MOD_InclinoViewer.MySite.Sensors(detections.valSens(0))
                            selectedsensor.DetectPath.IsChecked = Not selectedsensor.DetectPath.IsChecked

                            If selectedsensor.DetectPath.IsChecked Then

                                Dim ConnectorIndex As Integer = SensorGraphController.ReturnConnectorIndexOrAddForMatchingSensor(selectedsensor, True, Xcur, Ycur)
                                MOD_SensorConnectorDS_Drawing.SensorConnectorDS_Drawing.GenerateGraphCurves(SensorGraphController.Connectors(ConnectorIndex), MOD_InclinoViewer.MySite)

                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.x = Xcur + 5
                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.y = Ycur
                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.IsVisible = True


                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.PositionType = MODgraphs.EnumGraphPosition.xposres
                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.DimensionType = MODgraphs.EnumGraphDimension.pixel
                                SensorGraphController.Connectors(ConnectorIndex).MyGraph.xAxisIsDate = True

                                Me.Refresh()

                                Exit Sub

                            Else

                                Dim ConnectorIndexTodelete As SensorConnector2D_Simple = SensorGraphController.ReturnConnectorForMatchingSensor(selectedsensor)

                                If Not ConnectorIndexTodelete Is Nothing Then

                                    SensorGraphController.Connectors.Remove(ConnectorIndexTodelete)

                                End If

                            End If

                        End If

                        ' Inclinometers toggle the same way, with the graph added at Xcur + 5 and,
                        ' when unchecked, looked up by inclinometer index and removed if found.
                        If detections.valINCL.Count > 0 Then

                            Dim selectedinclinmeter As Inclino = MOD_InclinoViewer.MySite.Inclinometers(detections.valINCL(0))
                            selectedinclinmeter.DetectPath.IsChecked = Not selectedinclinmeter.DetectPath.IsChecked

                            If selectedinclinmeter.DetectPath.IsChecked Then

                                InclinoGraphController.AddUpdateGraph(MOD_InclinoViewer.MyOptions.DisplayDate, Xcur + 5, Ycur, MOD_InclinoViewer.MySite, MOD_3D_Project.Project3D.GeneralInfo, detections.valINCL(0), selectedinclinmeter)

                                Me.Refresh()

                                Exit Sub

                            Else

                                Dim inclinotodelete As InclinoGraphContainer = InclinoGraphController.FindItem(detections.valINCL(0))

                                If Not inclinotodelete Is Nothing Then

                                    InclinoGraphController.Items.Remove(inclinotodelete)

                                End If

                            End If

                        End If

                    End If

                    ' Requires a detected utility network; otherwise the command stays active.
                    ' Defaults are 100 and 50, or 300 and 150 when UnitSystem is 1. The command is
                    ' reset before the dialogs, so it is cleared whatever they return.
                    If DeepCommandManager.IsActive("PushDraw2DDesignSectionsAtTunnels") Then

                        If detections.valUtils IsNot Nothing Then

                            If detections.valUtils.Count > 0 Then

                                Dim section_interval As Double = 100
                                Dim section_width As Double = 50

                                If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Then
                                    section_interval = 300
                                    section_width = 150
                                End If

                                DeepCommandManager.ResetAllCommand()

                                Dim generic_input_interval As New FRM_GenericInput("Interval for generating 2D design sections", "Interval (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", section_interval)
                                generic_input_interval.ShowDialog()
                                Dim interval As Double = generic_input_interval.getValue
                                generic_input_interval.Dispose()

                                Dim generic_input_sectionwidth As New FRM_GenericInput("Model width", "Interval (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", section_width)
                                generic_input_sectionwidth.ShowDialog()
                                Dim sectionwidth As Double = generic_input_sectionwidth.getValue
                                generic_input_sectionwidth.Dispose()

                                Dim IsTunnelGenerated As Boolean = False
                                Dim TUN As New TunnelInstance
                                ' Answering No leaves IsTunnelGenerated False and passes a new
                                ' TunnelInstance; Yes uses the result of the tunnel form only when
                                ' its tunnelinstanceref is set. That form always starts from the
                                ' first design section.
                                Dim tunnelresult As DialogResult = MessageBox.Show("Generate construction stages and tunnel section with the FEM tunnel wizard?", "", MessageBoxButtons.YesNo)

                                If tunnelresult = Windows.Forms.DialogResult.Yes Then

                                    Dim frmTunnel As New Tunnel_Wizard(MOD_3D_Project.Project3D.DesignSections(0), True)
                                    frmTunnel.ShowDialog()

                                    If Not IsNothing(frmTunnel.tunnelinstanceref) Then

                                        IsTunnelGenerated = True
                                        TUN = frmTunnel.tunnelinstanceref

                                    End If
                                    frmTunnel.Dispose()

                                End If


                                Dim Util As UtilityNetwork = MOD_3D_Project.Project3D.UtilityNetworks(detections.valUtils(0))

                                ' The generator also receives the network's index and -1 as its
                                ' last argument; Util is then written back to the same slot of
                                ' UtilityNetworks.
                                MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughTunnelRegularIntevals(Util, interval, sectionwidth, MOD_3D_Project.Project3D, detections.valUtils(0), IsTunnelGenerated, TUN, -1)

                                MOD_3D_Project.Project3D.UtilityNetworks(detections.valUtils(0)) = Util


                                Me.Refresh()
                                Me.ParentForm.Invalidate()

                                Exit Sub
                            End If
                        End If

                    End If


                    ' Embankment lines follow the same flow with defaults 25 and 50, or 50 and 150
                    ' when UnitSystem is 1, and the command is again reset before any input is
                    ' asked.
                    If DeepCommandManager.IsActive("PushDraw2DDesignSectionsAtEmbankment") Then

                        If detections.valEmbank IsNot Nothing Then

                            If detections.valEmbank.Count > 0 Then

                                Dim section_interval As Double = 25
                                Dim section_width As Double = 50
                                If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Then
                                    section_interval = 50
                                    section_width = 150
                                End If


                                DeepCommandManager.ResetAllCommand()


                                Dim generic_input_interval As New FRM_GenericInput("Interval for generating 2D design sections", "Interval (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", section_interval)
                                generic_input_interval.ShowDialog()
                                Dim interval As Double = generic_input_interval.getValue

                                Dim generic_input_sectionwidth As New FRM_GenericInput("Model width", "Width (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", section_width)
                                generic_input_sectionwidth.ShowDialog()
                                Dim sectionwidth As Double = generic_input_sectionwidth.getValue

                                nj = "Would you like to set water flood elevations?"
                                ' Flood elevations are asked only after a Yes; otherwise lpl and
                                ' rwl stay 0 and isflood stays False. That same 0 is the value
                                ' each flood input form starts with.
                                Dim Findex As Boolean = MsgBox(nj, MsgBoxStyle.YesNo, MyProgName & ": Flood elevation options") = MsgBoxResult.Yes
                                Dim isflood As Boolean = False
                                Dim lpl As Double
                                Dim rwl As Double


                                If Findex Then
                                    isflood = True


                                    Dim generic_input_leftflood As New FRM_GenericInput("Water elevation on left side", "Left water EL (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", lpl)
                                    generic_input_leftflood.ShowDialog()
                                    lpl = generic_input_leftflood.getValue


                                    Dim generic_input_rightflood As New FRM_GenericInput("Water elevation on right side", "Right water EL (" & MOD_3D_Project.Project3D.GeneralInfo.UnitL & ")", rwl)
                                    generic_input_rightflood.ShowDialog()
                                    rwl = generic_input_rightflood.getValue


                                End If


                                nj = "Would you like to create a condensed model (initial stage + stage with embankment)?"
                                ' Doembankment is True only when the user asks for a condensed
                                ' model and False otherwise.
                                Dim condenseStages As Boolean = MsgBox(nj, MsgBoxStyle.YesNo, MyProgName & ": Condense Stages") = MsgBoxResult.Yes
                                Dim Doembankment As Boolean
                                If condenseStages Then
                                    Doembankment = True
                                End If

                                ' The embankment index is kept in tEmb so the updated line is
                                ' written back to the same slot after generation.
                                Dim Util As UtilityNetwork = MOD_3D_Project.Project3D.EmbankmentLines(detections.valEmbank(0))
                                Dim tEmb As Integer = detections.valEmbank(0)
                                MOD_3D_Wizard.WizardDeepEX3D.GenerateSectionsThroughEmbankmentRegularIntevals(Util, interval, sectionwidth, MOD_3D_Project.Project3D, -1, isflood, lpl, rwl, Doembankment)

                                MOD_3D_Project.Project3D.EmbankmentLines(tEmb) = Util

                                Me.Refresh()
                                Me.ParentForm.Invalidate()

                                Exit Sub
                            End If
                        End If

                    End If


                    ' Each click adds one alignment point at the plan position and the current
                    ' SubwayZ, counting clicks in ClickIs and copying the count to SubPoints; the
                    ' coordinate selection box is hidden while drawing.
                    If DeepCommandManager.IsActive("PushDrawSubwayAllignment") Or DeepCommandManager.IsActive("PushDrawUtilityAllignment") Then
                        ClickIs += 1


                        tempSubwayLineIsVisible = True
                        CoordinatesSelectionBox.Visible = False
                        Dim subcoords As New MOD_RC_Slab.Node3D
                        subcoords.X = X
                        SubwayX = subcoords.X
                        subcoords.Y = Y
                        SubwayY = subcoords.Y
                        subcoords.Z = SubwayZ


                        ' The axis display at the new point is shown only when showpoints is set.
                        If showpoints Then

                            ShowxyzAxis(SubwayX, SubwayY, SubwayZ)

                        End If


                        SubPoints = ClickIs

                        TempSubwayLine.AddPoint(subcoords, alignmenttype)
                    ElseIf DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") Then

                        ' The first click on a subway line fixes currentSubwayLineIndx; later
                        ' clicks, and clicks that hit no line, still add a temporary station
                        ' point. When the subway line list is Nothing, a point is added only if
                        ' the template shape is a subway station.
                        If detections.valSubwayLines IsNot Nothing Then

                            If detections.valSubwayLines.Count > 0 Then

                                tempStationIsVisible = True

                                If ClickIs = 0 Then
                                    currentSubwayLineIndx = detections.valSubwayLines(0)
                                End If
                                HandleAddingStationTemp(False)


                            Else

                                HandleAddingStationTemp(False)

                            End If

                        Else

                            Select Case tempShapeType

                                Case EnumTemplateShape.stationsubway

                                    HandleAddingStationTemp(False)

                            End Select

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

        End Try

        ' Runs after both phases unless an earlier branch exited: a previously selected point with
        ' an index above zero is released before SelectPoint selects again.
        If selectedpoint > 0 Then

            unSelectPoint()

        End If
        SelectPoint()


    End Sub


#End Region

 End Class
