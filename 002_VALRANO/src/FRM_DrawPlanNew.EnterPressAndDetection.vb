' Finishes interactive plan-drawing commands when Enter is pressed, reports what the mouse is over
' in the plan view, and outlines selected objects. HandleEnterPress reads shared in-progress
' buffers (tempLINE, tempGMPPT, MyClickedX/MyClickedY, TempSubwayLine, tempStation). It passes
' them to the completion routine for whichever command IsActive reports, then clears the click
' counters and command state. DetectMouseIsOver probes object categories in a fixed priority order
' and stops at the first hit, then updates the tree selection and writes a label to status panel
' 3. DrawSelectedPaths_plan outlines each object whose detection path has IsSelected set.
Imports VALRANO.ModBorings
Imports Elegant.Ui
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D

Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers


Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Text commands (WALLITEM, ROTATE STRUCTURES, MOVE STRUCTURE ELEVATIONS) are matched first, by
    ''' upper-cased prefix, so "wallitem 5" also matches. Otherwise the active drawing command is
    ''' finished. Most drawing branches form one ElseIf chain, so only one runs. The subway-station
    ''' check and the wall-segment check are separate Ifs, so both can run in one call.
    ''' </summary>
    Private Sub HandleEnterPress(ByRef commandText As String)
        Dim NewNode As MOD_Draw2DPlan.NODE
        Dim i, uB As Integer
        ' The current stage of the current design section; the new area load is generated for this
        ' stage.
        Dim DetectedItemIndex As Integer = Project3D.DesignSections(nSectionCur).StageCur
        Dim F As FRM_3DWallItem

        ' This branch does not exit, so the commandText checks below still run after an area load is
        ' finished.
        If IsActive("PushAddUniformAreaLoad") Then
            ' An upper bound above 0 means at least two clicked X values. With fewer, no load is
            ' created, but the command is still reset below.
            uB = MyClickedX.GetUpperBound(0)
            If uB > 0 Then
                Dim TempWidth(0) As Double
                ' The new surcharge is appended to the array, so its index is read back from the
                ' upper bound on the next line.
                UniformAreaSurcharge_Add(Project3D.UniformAreaSurcharges,
                                        Nothing, TempWidth, -20, 20)
                uB = Project3D.UniformAreaSurcharges.GetUpperBound(0)
                With Project3D.UniformAreaSurcharges(uB)
                    ' Builds the surcharge geometry from the clicked X/Y lists against the current
                    ' design section and its stage.
                    .GenerateFromPoints(Project3D.DesignSections(nSectionCur),
                                                 DetectedItemIndex,
                                                 MyClickedX, MyClickedY, 1, Project3D)
                    UpdateGenTreeNow = True
                    Dim FRM_Temp = New FRM_AreaSurcharge(uB, uB)
                    UpdateTreeItem = eModelTreeItem.pAreaSurchargeStaging
                    UpdateGenTreeNow = True
                End With
            End If
            ' Clearing the click counter and resetting commands ends area-load mode, so the next
            ' click starts a new input; Invalidate repaints the host control.
            MyClickIs = 0
            ResetAllCommand()
            Me.Parent.Invalidate()
        End If


        If commandText.ToUpper.StartsWith("WALLITEM") Then
            F = New FRM_3DWallItem(commandText, 0, 0)
        ElseIf commandText.ToUpper.StartsWith("ROTATE STRUCTURES") Then
            ' The map reference angle is negated before Mod_Math.RAD, so structures are turned
            ' opposite to the map's reference rotation.
            Dim RefAxisRad As Double = Mod_Math.RAD(-Project3D.MapRef.RefTheta)


            ExtrudedStructure.RotateCoordList(Project3D.ExtrudedStructures, _
                                              NewNode, RefAxisRad)

        Else
            ' The base elevation must be the fourth space-separated word, e.g. "MOVE STRUCTURE
            ' ELEVATIONS 12.5" gives Spl(3) = "12.5". If that word is missing or not numeric, the
            ' exception is swallowed and control falls through to the drawing-command checks.
            If commandText.ToUpper.StartsWith("MOVE STRUCTURE ELEVATIONS") Then
                Dim Spl() As String
                Spl = commandText.Split(" ")
                Try
                    Dim BaseEL As Double = CDbl(Spl(3))
                    ExtrudedStructure.MoveElevations(BaseEL, Project3D.ExtrudedStructures)
                    ResetCalculatedDesignSection(Project3D.DesignSections)
                    ' Leaving here means a successful elevation move never also finishes an active
                    ' drawing command.
                    Exit Sub
                Catch ex As Exception
                End Try
            End If

            If IsActive("PushDrawPerimeter3D") Then
                ' The last point of tempLINE is dropped before completion. Upper bound 4 gives i =
                ' 3, keeping points 0..3. Upper bound 1 gives i = 0, so no trim happens and both
                ' points are kept.
                i = tempLINE.PT.GetUpperBound(0) - 1
                If i > 0 Then ReDim Preserve tempLINE.PT(i)
                Handle_Perimeter3DdrawCompleted(tempLINE, Project3D, True)
                ResetAllCommand()

            ElseIf IsActive("PushDrawCrossSection") Then
                ' No trailing point is trimmed in this branch. Command state is reset before
                ' AddCrossSection consumes tempLINE and tempGMPPT.
                ResetAllCommand()
                ClickIs = 0
                DeepCommandCenters.AddCrossSection(tempLINE, Project3D, tempGMPPT, 1)

            ElseIf IsActive("PushAddTunnel3D") Then
                i = tempLINE.PT.GetUpperBound(0) - 1
                If i > 0 Then ReDim Preserve tempLINE.PT(i)
                ' Here, and for embankments, the reset comes before the completion handler; for
                ' perimeters and wall segments it comes after.
                ResetAllCommand()
                Handle_3DTunnelDrawCompleted(tempLINE, True)

            ElseIf IsActive("PushDrawEmbankmentAlignment") Then
                i = tempLINE.PT.GetUpperBound(0) - 1
                If i > 0 Then ReDim Preserve tempLINE.PT(i)
                ResetAllCommand()
                Handle_Embankment_Alignment_Completed(tempLINE, True)

            ElseIf IsActive("PushDraw2DDesignsSection") Then
                i = tempLINE.PT.GetUpperBound(0) - 1
                If i > 0 Then ReDim Preserve tempLINE.PT(i)
                ' This branch does not call ResetAllCommand, so the command stays active after the
                ' section is handled.
                Handle_Draw_2D_DesignSectionComplete(Project3D)

            ElseIf IsActive("PushDrawMapRegion") And IsGMAP Then
                ResetAllCommand()
                ' Replaces any existing project region with one built from the map points and the
                ' plan line; both buffers and both click counters are then cleared.
                Project3D.ProjectRegion = DeepCommandCenters.AddProjectAreaPerimeter(tempGMPPT, tempLINE)
                tempLINE.PT = Nothing
                MyClickIs = 0
                tempGMPPT.Clear()
                ClickIs = 0


            Else
                If IsActive("PushDrawSubwayAllignment") Then

                    ClickIs = 0
                    MyClickIs = 0
                    ResetAllCommand()
                    tempSubwayLineIsVisible = False
                    ' This template-tagged instance is kept only if GenerateNodes returns Nothing;
                    ' otherwise it is replaced by a clone of the temporary line.
                    Dim newSubwayLine As New MOD_SubwayAlignment.SubwayAlignment(Project3D.GetNextSubwayLineTemplateTag)

                    Dim N = TempSubwayLine.GenerateNodes()
                    If N IsNot Nothing Then
                        newSubwayLine = TempSubwayLine.Clone(False)
                        newSubwayLine.name = "Line " & Project3D.SubwayLines.Count + 1
                        newSubwayLine.SetStationXatPoints()
                        Project3D.SubwayLines.Add(newSubwayLine)
                    End If
                    ' Resets the builder so the next alignment starts with no points.
                    SubPoints = 0
                    TempSubwayLine = New MOD_SubwayAlignment.SubwayAlignment
                    CoordinatesSelectionBox.Visible = False
                Else
                    If IsActive("PushDrawSubwayStationAtLine") Then
                        tempStationIsVisible = False
                        ' A station needs more than two collected points; with fewer it is only
                        ' hidden and nothing is added.
                        If tempStation.Points.Count > 2 Then
                            HandleAddingStationTemp(True)
                        End If
                    End If

                    If IsActive("PushDrawWallSegment3D") Then
                        i = tempLINE.PT.GetUpperBound(0) - 1
                        If i > 0 Then ReDim Preserve tempLINE.PT(i)
                        Handle_WallSegment3DdrawCompleted(tempLINE, Project3D, True)
                        ResetAllCommand()
                    ElseIf IsActive("PushDrawUtilityAllignment") Then

                        ClickIs = 0
                        MyClickIs = 0
                        ResetAllCommand()
                        tempSubwayLineIsVisible = False
                        ' Utilities reuse the subway builder TempSubwayLine, but the result is
                        ' typed as utility.
                        Dim newUtilityNetwork As New MOD_SubwayAlignment.SubwayAlignment(Project3D.GetNextUtilityQuickTemplateTag)

                        Dim N = TempSubwayLine.GenerateNodes()
                        If N IsNot Nothing Then
                            newUtilityNetwork = TempSubwayLine.Clone(False)
                            ' Named from the current utility count, e.g. 0 existing gives "Utility
                            ' 1".
                            newUtilityNetwork.name = "Utility " & Project3D.UtilityLines.Count + 1
                            newUtilityNetwork.SetStationXatPoints()
                            newUtilityNetwork.TYPE = ENUM_LineType.utility

                            Dim Frm = New FRM_SubwayLineEditor(newUtilityNetwork)
                            ' The line is added only when the editor's GetVals returns True;
                            ' otherwise it is dropped.
                            If Frm.GetVals Then Project3D.UtilityLines.Add(newUtilityNetwork)
                        End If
                        SubPoints = 0
                        TempSubwayLine = New MOD_SubwayAlignment.SubwayAlignment
                        CoordinatesSelectionBox.Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Graph click handlers run first. If one handles the event, control jumps straight to the
    ''' status text, so object detection, tree selection and double-click handling are skipped.
    ''' </summary>
    Private Sub DetectMouseIsOver(ByRef nDESmodel As Integer,
                                  ByRef SelectedItemChanged As Boolean,
ByVal DoubleClickB As Boolean,
                                  ByRef P3 As Project3D_Deep, ByRef ButtonIsMouseIsLeft As Boolean)

        Dim k As Integer
        Dim IsInHull As Boolean

        Dim RichText As String
        Dim DetectedItemIndex As Integer

        '****************************************************
        'Initialize Detection Stuff
        '****************************************************
        RichText = ""
        DetectedItemIndex = TBC_Stages.SelectedIndex


        Dim FoundMatch As Boolean = False
        Dim ClosestDetectedItem As Integer = -1
        Dim tempDets As New DetectionCollection            'Detected Objects
        Dim ClickedItemIndex As Integer = -1
        Dim RichTextAdd As String
        Dim OnlyInfront, doIT As Boolean
        Dim MouseOverInclino As Boolean


        '-------------------------------------------------
        Dim R As LayerData

        Try
            If ButtonIsMouseIsLeft Then
                k = k
            End If
            If Handle_TopoGraphs_Clicks(ButtonIsMouseIsLeft, DoubleClickB, RichText) Then GoTo ShowDetectedText
            If Handle_SensorGraphs_Clicks(ButtonIsMouseIsLeft, DoubleClickB, RichText) Then GoTo ShowDetectedText
            If Handle_InclinoGraphs_Clicks(ButtonIsMouseIsLeft, DoubleClickB, RichText) Then GoTo ShowDetectedText

            'Detect Borings
            Try
                ' Borings and extruded structures are tested with MouseCur; building and isolated
                ' footings use Xcur/Ycur.
                tempDets.valDetBorings3D = Project3D.DetectBorings3D(Project3D.Borings, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                ' With no boring under the cursor, Exit Try moves on to footing detection.
                If tempDets.valDetBorings3D.Count = 0 Then Exit Try
                If DoubleClickB Then
                    DoubleClickB = DoubleClickB
                    ' A double-click opens layer data for the first detected boring. Its plan
                    ' selection is then cleared and DoubleClickB reset, so the later double-click
                    ' tree handling does not also run.
                    R = New LayerData(tempDets.valDetBorings3D(0), nDesignSection, IsInHull, True)
                    If R.GetVals Then
                    End If
                    Project3D.Borings(tempDets.valDetBorings3D(0)).DetectPathPlan.IsSelected = False
                    DoubleClickB = False
                    GoTo DetectionDone
                ElseIf tempDets.valDetBorings3D IsNot Nothing Then
                    ' Only the first detected boring is named in the status text.
                    RichText = "Boring : " & Project3D.Borings(tempDets.valDetBorings3D.Item(0)).Name
                    GoTo DetectionDone
                End If
            Catch ex As Exception

            End Try


            '-------------------------------------------------
            'Detect Building Footing
            Dim FootI, FootJ As Integer
            Try
                For k = 0 To P3.Buildings.Count - 1
                    ' Only buildings active at the current stage are tested, and the first footing
                    ' hit wins. An exception clears the text and continues to isolated footings.
                    If P3.Buildings(k).IsActive(P3.DesignSections(nSectionCur).StageCur) Then
                        IsInHull = P3.Buildings(k).DetectPlan_BuildingFootings(P3.DesignSections(nSectionCur).StageCur,
                                                                            Xcur, Ycur, FootI, FootJ)
                        If IsInHull Then
                            RichText = "Bldg: " & P3.Buildings(k).Name & ", Footing: "
                            RichText &= P3.Buildings(k).Foot(FootI, FootJ).Name
                            GoTo DetectionDone
                        End If
                    End If
                Next
            Catch ex As Exception
                RichText = ""
            End Try

            '-------------------------------------------------
            'Detect Isolated Footings
            Try
                For k = 0 To Project3D.Footings.Count - 1
                    If Project3D.Footings(k).IsActive(P3.DesignSections(nSectionCur).StageCur) Then
                        IsInHull = Project3D.Footings(k).DetectPlan(Xcur, Ycur, P3.DesignSections(nSectionCur).StageCur)
                        If IsInHull Then
                            ' The label shows both the list index k and the footing name.
                            RichText = "Footing :" & k & ", Name: " & P3.Footings(k).Name
                            GoTo DetectionDone
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try

            'Detecting Extruded Structures (excavators)
            Try

                ' Hidden extruded structures are never detected.
                If Not Project3D.HideExtrudedStructures Then
                    For i As Integer = 0 To Project3D.ExtrudedStructures.Count - 1
                        With Project3D.ExtrudedStructures(i)
                            If .IsDetected(MouseCur.X, MouseCur.Y, IsInHull) Then
                                RichText = "Structure :" & i & ": " & Project3D.ExtrudedStructures(i).Name
                                GoTo DetectionDone
                            End If
                        End With
                    Next
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

' Reached after the first hit or after all probes miss; tree selection and area detection happen
' only in the project plan view.
DetectionDone:

        If IsProjectPlan Then
            If DoubleClickB Then
                ClickedItemIndex = ClickedItemIndex
            End If

            'UPDATE SELECTION ON PROJECT TREE
            Try
                k = TBC_Stages.SelectedIndex
                ' Returns the clicked item index and may supply RichTextAdd. If it throws,
                ' ClickedItemIndex keeps its initial -1.
                ClickedItemIndex = P3.UpdateDetectedItems(k, myG, MouseCur, tempDets, SelectedItemChanged, RichTextAdd, False)
            Catch ex As Exception

            End Try

            '-------------------------------------------------
            'Detect Project Areas
            If IsGMAP Then
                ' A project-area hit adds 1, so -1 becomes 0 and passes the redraw and
                ' double-click checks. doIT marks that the project area form should open.
                If MOD_ProjectAreas.ProjectArea.DetectProjectArea(Project3D.ProjectRegion, MouseCur.X, MouseCur.Y, OnlyInfront) Then
                    ClickedItemIndex = ClickedItemIndex + 1
                    doIT = True
                End If
                If MOD_InclinoViewer.MySite IsNot Nothing Then
                    MOD_InclinoViewer.SiteImage.SetDetectedInclinometers(MouseCur.X, MouseCur.Y, MOD_InclinoViewer.MySite, MouseOverInclino)
                End If
            End If


            ' Redraws only when something was detected or an inclinometer lies under the mouse.
            If ClickedItemIndex >= 0 Or MouseOverInclino Then
                DrawBasicOrGMAP()
            End If
        End If

ShowDetectedText:
        ' Concatenating an unset RichTextAdd adds nothing, since VB treats a Nothing string as
        ' empty in &.
        RichText &= RichTextAdd

        ' Panel 3 always receives a non-empty string.
        If RichText = "" Then RichText = " "
        STB.Panels(3).Text = RichText

        'HANDLE DOUBLE CLICK MODEL TREE
        If DoubleClickB And ClickedItemIndex >= 0 Then
            ' Runs only for double-clicks that reached detection. After tree handling, a
            ' project-area hit also opens the project area form.
            HandleDoubleClickItemDetected(ClickedItemIndex, tempDets, P3)
            If doIT Then
                Dim FRM_PA As New FRM_ProjectArea(Project3D.ProjectRegion)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws the detection path of every selected object with a 2-pixel pen in MyColor. Most
    ''' categories are wrapped in their own Try, so a failure in one still lets the later ones draw.
    ''' </summary>
    Private Function DrawSelectedPaths_plan(ByRef g As Graphics, ByRef MyColor As Color, ByRef P3 As Project3D_Deep)


        Dim i As Integer
        Dim MyPen As Pen
        MyPen = New Pen(MyColor)
        MyPen.Width = 2
        Try
            For Each D In P3.DesignSections
                ' Sections linked to another design section are never outlined.
                If Not D.LinkToDesignSection Then
                    If D.MyPlanDetect.IsSelected Then
                        g.DrawPath(MyPen, D.MyPlanDetect.GRP)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        If P3.UtilityNetworks.Count > 0 Then
            Try
                For Each U In P3.UtilityNetworks
                    For Each itm In U.Items
                        If itm.MyDP.IsSelected Then g.DrawPath(MyPen, itm.MyDP.GRP)
                    Next
                Next
            Catch ex As Exception
            End Try
        End If

        If Project3D.ExtrudedStructures.Count > 0 Then
            ' Hidden extruded structures are not outlined even when selected.
            If Not Project3D.HideExtrudedStructures Then
                Try
                    For Each D In Project3D.ExtrudedStructures
                        If D.MyDetect.IsSelected Then g.DrawPath(MyPen, D.MyDetect.GRP)
                    Next

                Catch ex As Exception
                End Try
            End If

        End If

        If Project3D.ProjectRegion IsNot Nothing Then
            Try

                If Project3D.ProjectRegion.Perimeter.DetectPath.IsSelected Then g.DrawPath(MyPen, Project3D.ProjectRegion.Perimeter.DetectPath.GRP)
            Catch ex As Exception
            End Try
        End If


        Try
            If Project3D.GeoSections IsNot Nothing Then
                For Each GS In Project3D.GeoSections
                    If GS.Path.DetectPath.IsSelected Then g.DrawPath(MyPen, GS.Path.DetectPath.GRP)
                Next
            End If
        Catch ex As Exception
        End Try


        Try
            If P3.Struts3D IsNot Nothing Then
                For i = 0 To Project3D.Struts3D.Count - 1
                    If P3.Struts3D(i).DetectPath.IsSelected Then g.DrawPath(MyPen, P3.Struts3D(i).DetectPath.GRP)
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If P3.Anchors3D IsNot Nothing Then
                For i = 0 To P3.Anchors3D.Count - 1
                    If P3.Anchors3D(i).DetectPath.IsSelected Then g.DrawPath(MyPen, P3.Anchors3D(i).DetectPath.GRP)
                Next
            End If
        Catch ex As Exception
        End Try


        Try
            If P3.WaleSegments IsNot Nothing Then
                For i = 0 To P3.WaleSegments.Count - 1
                    If P3.WaleSegments(i).DetectPath.IsSelected Then g.DrawPath(MyPen, P3.WaleSegments(i).DetectPath.GRP)
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If P3.SteelConnections IsNot Nothing Then
                For i = 0 To P3.SteelConnections.Count - 1
                    If P3.SteelConnections(i).DetectPath.IsSelected Then g.DrawPath(MyPen, P3.SteelConnections(i).DetectPath.GRP)
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If P3.NODES IsNot Nothing Then
                ' NODES is an array, so its bound comes from GetUpperBound rather than Count.
                For i = 0 To P3.NODES.GetUpperBound(0)

                    If P3.NODES(i).DetectPath.IsSelected Then g.DrawPath(MyPen, P3.NODES(i).DetectPath.GRP)

                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If P3.WallPerimeters IsNot Nothing Then
                For i = 0 To P3.WallPerimeters.Count - 1
                    If P3.WallPerimeters(i).SEGS IsNot Nothing Then
                        ' Each wall perimeter's segments are outlined one by one; perimeters with
                        ' no segment list are skipped.
                        For j = 0 To P3.WallPerimeters(i).SEGS.Count - 1
                            If P3.WallPerimeters(i).SEGS(j).MyDetect.IsSelected Then g.DrawPath(MyPen, P3.WallPerimeters(i).SEGS(j).MyDetect.GRP)
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        If Project3D.SubwayLines.Count > 0 Then
            Dim P As New Pen(Color.Blue, 3)
            P.DashStyle = DashStyle.Solid
            For i = 0 To Project3D.SubwayLines.Count - 1
                ' A selected subway line is redrawn through its own Draw with a 3-pixel blue pen,
                ' then outlined. Its stations are checked even when the line itself is not
                ' selected.
                If Project3D.SubwayLines(i).MyDetect.IsSelected Then
                    Project3D.SubwayLines(i).Draw(g, myG, P, selectedpoint, MyXo, MyYo)
                    g.DrawPath(MyPen, Project3D.SubwayLines(i).MyDetect.GRP)
                End If
                For Each Stn In Project3D.SubwayLines(i).Stations
                    If Stn.MyDetect.IsSelected Then g.DrawPath(MyPen, Stn.MyDetect.GRP)
                Next
            Next
            P.Dispose()

        End If
        If Project3D.UtilityLines.Count > 0 Then
            Dim P As New Pen(Color.Blue, 3)
            P.DashStyle = DashStyle.Solid
            For i = 0 To Project3D.UtilityLines.Count - 1
                If Project3D.UtilityLines(i).MyDetect.IsSelected Then
                    ' Utility lines get the same redraw-and-outline treatment, but they have no
                    ' stations to check.
                    Project3D.UtilityLines(i).Draw(g, myG, P, selectedpoint, MyXo, MyYo)
                    g.DrawPath(MyPen, Project3D.UtilityLines(i).MyDetect.GRP)
                End If
            Next
            P.Dispose()
        End If
        For i = 0 To Project3D.BasementWalls.Count - 1
            ' Basement walls draw their own highlight in blue through MyDetect.Draw instead of
            ' using MyPen.
            If Project3D.BasementWalls(i).MyDetect.IsSelected Then Project3D.BasementWalls(i).MyDetect.Draw(g, Color.Blue)
        Next
        ' Both pens are created here, so both are disposed here once drawing ends.
        MyPen.Dispose()

    End Function

End Class
