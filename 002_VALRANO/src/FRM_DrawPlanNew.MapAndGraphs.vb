' Draws the project plan and its overlays on the map control and handles plan interaction. Map
' paints route through DrawOnGMAP, which also records the geographic and world coordinates of the
' view corners in Project3D. Mouse clicks drive perimeter drawing and the selection of topo,
' sensor and inclinometer graph containers, and drags move the selected graph through SEL_i,
' PosInit and PosInitNode. Keyboard handlers build a numeric string that feeds subway alignment
' and station coordinates through CoordinatesSelectionBox, with controllpressed set on key down
' and cleared on key up.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports DeepEx2
Imports CBIOS4NET
Imports MODgraphs
Imports ModBorings
Imports ModMain
Imports GeometryLibNet2
Imports DeepEx2.soil
Imports DeepEx2.StructuralMaterials
Imports oasys.DXF
Imports MOD_DeepExFiltersDB
Imports System.Xml.Serialization
Imports MODChartHatch
Imports MODExcavation
Imports MOD_3D_Project
Imports MOD_DrawSiteMasterPlan
Imports MOD_DesignSectionClass
Imports MOD_Draw2DPlan
Imports MOD_3D_Primitives
Imports MOD_3D_ProjectDraw
Imports MOD_InclinoGraphController
Imports MOD_TopoPointConnector
Imports MOD_TopoPointReportGen
Imports MOD_P_I_DS
Imports MOD_SensorConnectorDS
Imports MOD_SensorConnectorDS_Drawing
Imports MOD_GraphContainer
Imports MOD_Struts3D
Imports MOD_InclinoViewer
Imports MOD_GeoMap
Imports MOD_DeepCommandCenter
Imports MOD_PathPoint
Imports GMap.NET
Imports MOD_SubwayAlignment
Imports MOD_Pen
Imports MOD_RC_Slab

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Paints every plan layer onto the map's Graphics, with the origin fixed at 0,0 because the
    ''' map control supplies the pixel frame. Each graph-container layer sits in its own Try, so a
    ''' failure skips only that layer. The temporary items call is outside the outer Try, so
    ''' sketches in progress are still drawn when an earlier layer throws.
    ''' </summary>
    Private Sub DrawOnGMAP(ByRef g As Graphics)
        Try
            MyWidth = GMP.Width
            MyHeight = GMP.Height
            MyXo = 0
            MyYo = 0
            Call ProjectPlanDraw.DrawOnGMAPcontrol(iStage, g, GMP, Project3D, myG, MyWidth, MyHeight, SCLP, MyXc, MyYc, ShowLetters)
            ' Stores the geographic position of the control's top-left pixel and the world extents
            ' of myG, so one view corner can be matched in both coordinate systems.
            Project3D.TopLeftPointLatLong.X = GMP.FromLocalToLatLng(0, 0).Lng
            Project3D.TopLeftPointLatLong.Y = GMP.FromLocalToLatLng(0, 0).Lat
            Project3D.TopLeftPTxy.X = myG.Xmin
            Project3D.TopLeftPTxy.Y = myG.Ymax
            Project3D.BotRightPTxy.X = myG.Xmax
            Project3D.BotRightPTxy.Y = myG.Ymin
            ' The bottom-right pixel (Width, Height) pairs with Xmax/Ymin, because world Y grows
            ' upward while pixel Y grows downward.
            Project3D.BottomRightPointLatLong.X = GMP.FromLocalToLatLng(GMP.Width, GMP.Height).Lng
            Project3D.BottomRightPointLatLong.Y = GMP.FromLocalToLatLng(GMP.Width, GMP.Height).Lat

            Using DrawingPen As New Pen(Color.Red, 3)
                Call DesignSection.DrawSectionsOnPlan(g, myG, DrawingPen, MyXo, MyYo, Project3D.DesignSections)
            End Using
            Call DrawSiteMasterPlan.DrawOnGMAP(g, GMP, MySite, True, myG, MyViewFltrs)
            Try
                ' Graph layers are drawn only when their collections are non-empty, which skips
                ' work for projects with no monitoring data.
                If TopoPointConnectorDS.ShowResult.Count > 0 Then Call TopoPointReportGenerator.DrawTopoGraphContainersOnProjectPlan(g, TopoGraphController.MyGraphs, Project3D.GeneralInfo, myG, MyXo, MyYo)
            Catch ex As Exception
            End Try
            Try
                If SensorGraphController.Connectors.Count > 0 Then Call SensorConnectorDS_Drawing.DrawSensorContainersOnProjectPlan(g, SensorGraphController, myG, MyXo, MyYo)
            Catch ex As Exception
            End Try
            Try
                If InclinoGraphController.Items.Count > 0 Then Call InclinoGraphContainerDrawing.DrawContainersOnProjectPlan(g, InclinoGraphController, myG, MyXo, MyYo, MyOptions.DisplayDate, True, MySite, Project3D.GeneralInfo)
            Catch ex As Exception
            End Try
            Call DrawSelectedPaths_plan(g, Color.Cyan, Project3D)
        Catch ex As Exception
        End Try
        Call DrawTemporaryItems(g, Project3D.DesignSections(nSectionCur), iStage, myG, MyXo, MyYo, 1, 1, Project3D)
    End Sub

    ''' <summary>
    ''' In map mode the plan is not drawn directly: Invalidate raises the map's Paint event, which
    ''' then calls DrawOnGMAP.
    ''' </summary>
    Private Sub DrawBasicOrGMAP()
        If IsGMAP Then
            GMP.Invalidate()
        Else
            Call DrawPlanBuffered()
        End If
    End Sub

    Private Sub GMapCtrl_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GMP.Paint
        Dim g As Graphics = e.Graphics
        Call DrawOnGMAP(g)
    End Sub

    ''' <summary>
    ''' A wheel zoom or the end of a mouse drag changes the map view, so the plan is redrawn after
    ''' either.
    ''' </summary>
    Private Sub GMP_Roller(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GMP.MouseWheel, GMP.MouseUp
        Call DrawPlanBuffered()
    End Sub

    ''' <summary>
    ''' Collects the vertices of the project-area perimeter, one per click. If a project node lies
    ''' under the cursor, the click snaps to that node's world X/Y. tempLINE holds world points, and
    ''' tempGMPPT holds the matching lat/lng taken from the mouse pixel.
    ''' </summary>
    Private Sub Handle_ClickDrawTemporaryLineGMAP(ByVal MyXcur As Double, ByVal MyYcur As Double)
        Dim s1 As List(Of Integer) = DetectNodes3D(Project3D.NODES, Me.MouseCur.X, Me.MouseCur.Y, False)
        If s1.Count > 0 Then
            MyXcur = Project3D.NODES(s1(0)).X
            MyYcur = Project3D.NODES(s1(0)).Y
        End If
        Select Case Me.ClickIs
            ' The first click starts a zero-length line with both points on the click, so the
            ' rubber-band segment has a start to draw from.
            Case 0
                tempLineIsVisible = True
                tempLINE.ResetPoints(1, False)
                tempLINE.PT(0).X = MyXcur
                tempLINE.PT(0).Y = MyYcur
                tempLINE.PT(1).X = MyXcur
                tempLINE.PT(1).Y = MyYcur
                tempGMPPT.Clear()
                tempGMPPT.Add(GMP.FromLocalToLatLng(MouseCur.X, MouseCur.Y))
                Me.ClickIs += 1
            Case Else
                tempLineIsVisible = True
                ' Clicking within 0.5 world units of the start closes the loop. The region is then
                ' built from both point lists, and all click state and the active command are
                ' reset.
                If tempLINE.PointIsCloseToStart(MyXcur, MyYcur, 0.5) Then
                    tempLineIsVisible = False
                    Project3D.ProjectRegion = DeepCommandCenters.AddProjectAreaPerimeter(tempGMPPT, tempLINE)
                    tempLINE.PT = Nothing
                    Me.MyClickIs = 0
                    tempGMPPT.Clear()
                    Me.ClickIs = 0
                    DeepCommandManager.ResetAllCommand()
                Else
                    tempLINE.AddPoint(MyXcur, MyYcur)
                    'this function could be handled better by avoiding mouse coordinates in GMAP
                    tempGMPPT.Add(GMP.FromLocalToLatLng(MouseCur.X, MouseCur.Y))
                    Me.ClickIs += 1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Hit-tests topo graph containers at the mouse pixel and acts on the first hit only. A left
    ''' double-click opens the graph's editor and returns True if the editor reports a change. A
    ''' single left click selects the graph for dragging and returns True. A right click or a miss
    ''' falls through to the default return value of False, although MyS is still set on any hit.
    ''' </summary>
    Private Function Handle_TopoGraphs_Clicks(ByRef ButtonIsLeft As Boolean, ByRef UserDoubleClick As Boolean, ByRef MyS As String) As Boolean
        If MySite Is Nothing = False Then
            Dim IT As List(Of Integer) = GraphContainer.GraphsContainerDetectionPathStatus(Me.MouseCur.X, Me.MouseCur.Y, TopoGraphController.MyGraphs, False)
            If IT.Count > 0 Then
                MyS = "Topo graph: " & TopoGraphController.MyGraphs(IT(0)).Title
                If ButtonIsLeft = True Then
                    If UserDoubleClick = True Then
                        UserDoubleClick = False
                        Dim myform As New FRM_GraphContainer(TopoGraphController.MyGraphs(IT(0)), Project3D.GeneralInfo)
                        If myform.GetVals = True Then
                            Return True
                        End If
                    Else
                        ' At the start of a drag, two values are recorded: the pixel position of
                        ' the container's first detection-path point in PosInit, and the world
                        ' cursor in PosInitNode. HandleMoveGraphContainer measures the move from
                        ' this pair. Later calls while dragging update only PosTempNode.
                        If Object_Dragging = False Then
                            Try
                                ' A missing detection path is ignored, and PosInit keeps its
                                ' previous value.
                                PosInit = TopoGraphController.MyGraphs(IT(0)).MyDetectPath.GRP.PathPoints(0)
                            Catch
                            End Try
                            PosInitNode.X = Me.Xcur
                            PosInitNode.Y = Me.Ycur
                        Else
                            Me.PosTempNode.X = Me.Xcur
                            Me.PosTempNode.Y = Me.Ycur
                        End If
                        SEL_T = SEL_ITEM_TOPOGRAPH
                        SEL_i = IT(0)
                        Return True
                    End If
                Else
                    'right button is pressed
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same selection and drag-start flow as the topo graphs, but applied to the graphs attached to
    ''' sensor connectors.
    ''' </summary>
    Private Function Handle_SensorGraphs_Clicks(ByRef ButtonIsLeft As Boolean, ByRef UserDoubleClick As Boolean, ByRef MyS As String) As Boolean
        If MySite Is Nothing = False Then
            Dim IT As List(Of Integer) = SensorGraphController.SensorConnectGraphContainedPathStatus(Me.MouseCur.X, Me.MouseCur.Y, Nothing)
            If IT.Count > 0 Then
                MyS = "Sensor graph: " & SensorGraphController.Connectors(IT(0)).MyGraph.Title
                If ButtonIsLeft = True Then
                    If UserDoubleClick = True Then
                        UserDoubleClick = False
                        Dim myform As New FRM_GraphContainer(SensorGraphController.Connectors(IT(0)).MyGraph, Project3D.GeneralInfo)
                        If myform.GetVals = True Then
                            Return True
                        End If
                    Else
                        If Object_Dragging = False Then
                            Try
                                PosInit = SensorGraphController.Connectors(IT(0)).MyGraph.MyDetectPath.GRP.PathPoints(0)
                            Catch
                            End Try
                            PosInitNode.X = Me.Xcur
                            PosInitNode.Y = Me.Ycur
                        Else
                            Me.PosTempNode.X = Me.Xcur
                            Me.PosTempNode.Y = Me.Ycur
                        End If
                        SEL_T = SEL_ITEM_SENSORGRAPH
                        SEL_i = IT(0)
                        Return True
                    End If
                Else
                    'right button is pressed
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same selection and drag-start flow again, for inclinometer graph items.
    ''' </summary>
    Private Function Handle_InclinoGraphs_Clicks(ByRef ButtonIsLeft As Boolean, ByRef UserDoubleClick As Boolean, ByRef MyS As String) As Boolean
        If MySite Is Nothing = False Then
            Dim IT As List(Of Integer) = InclinoGraphController.DetectedItems(Me.MouseCur.X, Me.MouseCur.Y)
            If IT.Count > 0 Then
                MyS = "Inclinometer graph: " & InclinoGraphController.Items(IT(0)).MyGraph.Title
                If ButtonIsLeft = True Then
                    If UserDoubleClick = True Then
                        UserDoubleClick = False
                        Dim myform As New FRM_GraphContainer(InclinoGraphController.Items(IT(0)).MyGraph, Project3D.GeneralInfo)
                        If myform.GetVals = True Then
                            Return True
                        End If
                    Else
                        If Object_Dragging = False Then
                            Try
                                PosInit = InclinoGraphController.Items(IT(0)).MyGraph.MyDetectPath.GRP.PathPoints(0)
                            Catch
                            End Try
                            PosInitNode.X = Me.Xcur
                            PosInitNode.Y = Me.Ycur
                        Else
                            Me.PosTempNode.X = Me.Xcur
                            Me.PosTempNode.Y = Me.Ycur
                        End If
                        SEL_T = SEL_ITEM_INCLINOGRAPH
                        SEL_i = IT(0)
                        Return True
                    End If
                Else
                    'right button is pressed
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds up the time the mouse is held, in timer-interval milliseconds, while MyTimer runs.
    ''' </summary>
    Private Sub MyTimerTick() Handles MyTimer.Tick
        TimeMousePressed += MyTimer.Interval
    End Sub

    ''' <summary>
    ''' A negative SEL_i means nothing is selected. Any exception, such as an index past the end of
    ''' the list, leaves the graph where it is.
    ''' </summary>
    Private Sub HandleMoveTopoGraph()
        If SEL_i < 0 Then Exit Sub
        Try
            Call HandleMoveGraphContainer(TopoGraphController.MyGraphs(SEL_i))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleMoveSensorGraph()
        If SEL_i < 0 Then Exit Sub
        Try
            Call HandleMoveGraphContainer(SensorGraphController.Connectors(SEL_i).MyGraph)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleMoveInclinoGraph()
        If SEL_i < 0 Then Exit Sub
        Try
            Call HandleMoveGraphContainer(InclinoGraphController.Items(SEL_i).MyGraph)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the drag displacement into the container's new x/y, with units chosen by PositionType.
    ''' Case 0 stores world units, case 1 stores screen pixels, and case 2 stores a percentage of
    ''' the visible world extent. A PositionType outside 0 to 2 writes 0,0.
    ''' </summary>
    Private Sub HandleMoveGraphContainer(ByRef gr As GraphContainer)
        Dim PX, PY As Integer
        Try
            Select Case gr.PositionType
                Case 0
                    ' Converts the start pixel PosInit back to world coordinates. The Y axis is
                    ' inverted because pixel rows grow downward from Ymax.
                    Dim tX As Double = (Me.PosInit.X - MyXo) / myG.ScaleX + myG.Xmin
                    Dim tY As Double = myG.Ymax - (Me.PosInit.Y - MyYo) / myG.ScaleY
                    ' Adds the world cursor displacement since the drag began and rounds to whole
                    ' world units. For example, a start at X 100 with the cursor moved from 40 to
                    ' 55 gives PX 115.
                    PX = CInt((tX) + Me.Xcur - PosInitNode.X)
                    PY = CInt((tY) + Me.Ycur - PosInitNode.Y)
                Case 1
                    ' Projects the world drag start to pixels, so the pixel offset of the current
                    ' mouse from that point is added to the stored pixel position.
                    Dim tX As Integer = MyXo + (Me.PosInitNode.X - myG.Xmin) * myG.ScaleX
                    Dim tY As Integer = MyYo + (myG.Ymax - Me.PosInitNode.Y) * myG.ScaleY
                    PX = PosInit.X + (Me.MouseCur.X - tX)
                    PY = PosInit.Y + (Me.MouseCur.Y - tY)
                Case 2
                    Dim tX As Double = (Me.PosInit.X - MyXo) / myG.ScaleX + myG.Xmin
                    Dim tY As Double = myG.Ymax - (Me.PosInit.Y - MyYo) / myG.ScaleY
                    Dim NewX As Double = (tX) + Me.Xcur - Me.PosInitNode.X
                    Dim NewY As Double = (tY) + Me.Ycur - Me.PosInitNode.Y
                    ' Expresses the new world point as a percentage of the view. For example, with
                    ' Xmin 0, Xmax 200 and NewX 50, PX is 25. PY is measured down from Ymax.
                    PX = CInt((NewX - myG.Xmin) / (myG.Xmax - myG.Xmin) * 100)
                    PY = CInt((myG.Ymax - NewY) / (myG.Ymax - myG.Ymin) * 100)
            End Select
            gr.x = PX
            gr.y = PY
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ViewSectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewSectionToolStripMenuItem.Click
        ' The parent is typed as Object, so AddCrossSectionTab is resolved late, at run time,
        ' against whatever form hosts this control.
        Dim MyParent As Object = Me.ParentForm
        MyParent.AddCrossSectionTab(SEL_i)
    End Sub

    Private Sub DeleteSectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSectionToolStripMenuItem.Click
        If MsgBox("Would you like to delete this cross-section?", MsgBoxStyle.YesNo, MyProgName & ": Delete item?") = MsgBoxResult.Yes Then
            ' The section is removed from the list first. The same SEL_i is then passed to the
            ' parent so that it removes the tab at that position as well.
            Project3D.GeoSections.RemoveAt(SEL_i)
            Dim MyParent As Object = Me.ParentForm
            MyParent.RemoveCrossSectionTab(SEL_i)
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Shows the three-line coordinate box at the mouse pixel, with one entry for each axis,
    ''' indexed 0 to 2 and matching coordinatesSelection.
    ''' </summary>
    Public Sub ShowxyzAxis(ByRef x As Integer, ByRef y As Double, ByRef z As Double)
        Dim coordinates As Point = New Point
        coordinates.X = Me.MouseCur.X
        coordinates.Y = Me.MouseCur.Y

        Me.CoordinatesSelectionBox.Visible = True
        Me.CoordinatesSelectionBox.Location = coordinates
        Me.CoordinatesSelectionBox.Items(0) = "Point x = " & x
        Me.CoordinatesSelectionBox.Items(1) = "Point y = " & y
        Me.CoordinatesSelectionBox.Items(2) = "Point z = " & z
    End Sub

    ''' <summary>
    ''' Val reads the leading numeric part of the typed text, so partial input still gives a value.
    ''' For example, "" and "-" give 0, and "-12." gives -12. The box shows the raw text, while the
    ''' Subway field holds the parsed number.
    ''' </summary>
    Public Sub ChangeValuexyz(ByRef number As String)

        Dim c As String = ""
        Select Case coordinatesSelection
            Case 0
                c = "Point x = "
                SubwayX = Val(number)
            Case 1
                c = "Point y = "
                SubwayY = Val(number)
            Case 2
                c = "Point z = "
                SubwayZ = Val(number)
        End Select
        Me.CoordinatesSelectionBox.Items(coordinatesSelection) = c & number
        Me.CoordinatesSelectionBox.Refresh()

    End Sub

    ''' <summary>
    ''' Applies one key press to the numeric entry buffer and to the subway drawing state. Digits on
    ''' the main row or the numpad append to Numberstring, and other keys toggle or trigger actions.
    ''' The E and S checks run after the buffer update, so they apply on every call whatever the
    ''' key.
    ''' </summary>
    Public Sub CheckIfKeyIsNUmber(ByRef e As System.Windows.Forms.KeyEventArgs, ByVal CheckTempStation As Boolean)
        Dim number As Integer = -1

        If e.KeyCode = Keys.D0 Or e.KeyCode = Keys.NumPad0 Then
            number = 0
        ElseIf e.KeyCode = Keys.D1 Or e.KeyCode = Keys.NumPad1 Then
            number = 1
        ElseIf e.KeyCode = Keys.D2 Or e.KeyCode = Keys.NumPad2 Then
            number = 2
        ElseIf e.KeyCode = Keys.D3 Or e.KeyCode = Keys.NumPad3 Then
            number = 3
        ElseIf e.KeyCode = Keys.D4 Or e.KeyCode = Keys.NumPad4 Then
            number = 4
        ElseIf e.KeyCode = Keys.D5 Or e.KeyCode = Keys.NumPad5 Then
            number = 5
        ElseIf e.KeyCode = Keys.D6 Or e.KeyCode = Keys.NumPad6 Then
            number = 6
        ElseIf e.KeyCode = Keys.D7 Or e.KeyCode = Keys.NumPad7 Then
            number = 7
        ElseIf e.KeyCode = Keys.D8 Or e.KeyCode = Keys.NumPad8 Then
            number = 8
        ElseIf e.KeyCode = Keys.D9 Or e.KeyCode = Keys.NumPad9 Then
            number = 9
        ElseIf e.KeyCode = Keys.P Then
            ' P toggles whether points are shown.
            If Me.showpoints = True Then
                Me.showpoints = False
            Else
                Me.showpoints = True
            End If
        ElseIf e.KeyCode = Keys.Subtract Or e.KeyCode = Keys.OemMinus Then
            ' Minus toggles a leading sign: "" becomes "-", "-" becomes "", "-12" becomes "12",
            ' and "12" becomes "-12".
            If Me.Numberstring = "-" Then
                Me.Numberstring = ""
            ElseIf Me.Numberstring = "" Then
                Me.Numberstring = "-"
            ElseIf Me.Numberstring(0) = "-" Then
                Dim newstring As String = ""
                For i = 1 To Me.Numberstring.Length - 1
                    newstring += Me.Numberstring(i)
                Next
                Me.Numberstring = newstring
            Else
                Me.Numberstring = "-" + Me.Numberstring.Substring(0, Me.Numberstring.Length)
            End If
        ElseIf e.KeyCode = Keys.A Then
            'abs coordinates
            Me.alignmenttype = 1
        ElseIf e.KeyCode = Keys.L Then
            'lenght and angle
            Me.alignmenttype = 0
        ElseIf e.KeyCode = Keys.OemPeriod Then
            ' Records comasign from the count of CartesianValues before appending the decimal
            ' point.
            Me.comasign = Me.CartesianValues.Count - 0.5
            Numberstring += "."
        ElseIf e.KeyCode = Keys.Z And Me.controllpressed Then
            Me.TempSubwayLine.removeLastPoint()
            Me.Refresh()
        ElseIf e.KeyCode = Keys.Oemcomma Then
            ' Comma cycles the active coordinate x, y, z, then back to x.
            If Me.coordinatesSelection < 2 Then
                Me.coordinatesSelection += 1
            Else
                Me.coordinatesSelection = 0
            End If
        ElseIf e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            ' Backspace or Delete on an empty buffer does nothing.
            If Me.Numberstring.Length - 1 >= 0 Then
                Me.Numberstring = Me.Numberstring.Substring(0, Me.Numberstring.Length - 1)
            End If
        End If

        If number > -1 Then
            Numberstring &= number
        End If
        ' In alignment mode, E adds a vertex from the typed SubwayX/Y/Z and zeroes them for the
        ' next point. S places a station at the cursor with a 150 by 150 rectangle.
        If CheckTempStation = False Then
            If e.KeyCode = Keys.E Then
                Dim node As New Node3D
                node.X = Me.SubwayX
                node.Y = Me.SubwayY
                node.Z = Me.SubwayZ
                TempSubwayLine.AddPoint(node, Me.alignmenttype)
                SubwayX = 0
                SubwayY = 0
                SubwayZ = 0
            ElseIf e.KeyCode = Keys.S Then
                Dim b As New Node3D With {
                    .X = Me.MyXcur,
                    .Y = Me.MyYcur,
                    .Z = Me.SubwayZ
                }
                Dim newStation As New StationTemplate(b)
                Me.StationTemplate.Add(newStation)
                Me.StationTemplate.Item(Me.StationTemplate.Count - 1).addRectangle(150, 150)
                Me.stations = 1

            End If
        Else
            ' In station mode, E adds a vertex at the world cursor and keeps only the typed Z.
            If e.KeyCode = Keys.E Then
                Dim node As New Node3D
                node.X = Me.Xcur
                node.Y = Me.Ycur
                node.Z = Me.SubwayZ
                tempStation.AddPoint(node, Me.alignmenttype)
                SubwayX = 0
                SubwayY = 0
                SubwayZ = 0
            End If
        End If
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.RControlKey Or e.KeyCode = Keys.ControlKey Then
            Me.controllpressed = True
        End If

    End Sub

    ''' <summary>
    ''' Choosing another coordinate line clears the buffer. ChangeValuexyz("") then sets that
    ''' coordinate to 0 and shows its bare label, ready for fresh typing.
    ''' </summary>
    Private Sub CoordinatesSelectionBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinatesSelectionBox.SelectionChanged
        Me.Numberstring = ""
        Me.coordinatesSelection = Me.CoordinatesSelectionBox.SelectedItemIndex
        Me.CoordinatesSelectionBox.Items(Me.coordinatesSelection) = ""
        ChangeValuexyz(Me.Numberstring)
    End Sub

    Private Sub CoordinatesSelectionBox_KeyDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles CoordinatesSelectionBox.KeyDown
        ' Key input is routed only while one of the two subway commands is active. For the station
        ' command, input is accepted only when tempShapeType is 2.
        If DeepCommandManager.IsActive("PushDrawSubwayAllignment") = True Then
            CheckIfKeyIsNUmber(e, False)
            ChangeValuexyz(Me.Numberstring)
        End If
        If DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") = True Then

            If Me.tempShapeType = 2 Then
                CheckIfKeyIsNUmber(e, True)
                ChangeValuexyz(Me.Numberstring)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the Ctrl flag released from the map, the coordinate box or the control itself, so
    ''' Ctrl+Z stops acting once Control is let go.
    ''' </summary>
    Public Sub Key_up(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GMP.KeyUp, CoordinatesSelectionBox.KeyUp, Me.KeyUp
        If e.KeyCode = Keys.Control Or e.KeyCode = Keys.LControlKey Or e.KeyCode = Keys.RControlKey Or e.KeyCode = Keys.ControlKey Then
            Me.controllpressed = False
        End If
    End Sub

    ''' <summary>
    ''' A selectedpoint of -1 means no point is selected, and the selection marker is hidden.
    ''' </summary>
    Private Sub unSelectPoint()
        Me.selectedpoint = -1
        Me.PointSelection.Visible = False
    End Sub

End Class
