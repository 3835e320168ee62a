' Mouse-click handlers for a plan-view drawing control that edit a 3D excavation model passed in
' as P3. The edits are placing waler segments with struts between two bracing lines, optimizing a
' picked waler or strut section, splitting a wall-perimeter segment at the click, and drawing a
' temporary polyline that becomes a perimeter. The form-level counter ClickIs carries multi-click
' commands from one call to the next, and each handler reads the screen cursor from MouseCur.
' Handlers that change the model clear P3.Frame3DisCalculated and call
' DeepCommandManager.ResetAllCommand, except where the add-multiple option keeps the waler command
' active.
Imports GMap.NET
Imports System.Math
Imports VALRANO.MOD_3D_Project.Project3D_Utilities

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' A two-click command: the first click fixes the first bracing line and waler position, and
    ''' the second click picks the bracing line for the strut. LX1, WALETAG1 and tempWaleSeg are
    ''' kept in form-level state between the two clicks.
    ''' </summary>
    Private Sub Handle_Add_WaleStrutConfig3D(ByVal MyXcur As Double, ByRef myYcur As Double, ByRef MyN As Integer,
                                             ByVal MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)
        Dim IsOnAnyWallPerimeter As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim IDXs As List(Of Integer)
        Dim LowestLevel As Double
        Dim DZ As Double
        Dim WaleStruttTag As String
        Dim IDXsSEG As List(Of Integer)

        Dim W As Integer
        Dim Seg As Integer

        ' Any click that misses a perimeter, brace line or segment returns early and leaves
        ' ClickIs at 0, so the user simply clicks again.
        If ClickIs = 0 Then 'αναζήτησε περίγραμμα
            X = MouseCur.X
            Y = MouseCur.Y
            IDXs = P3.DetectWallPerimeters3D(P3.WallPerimeters, X, Y, IsOnAnyWallPerimeter)
            If IDXs.Count = 0 Then Exit Sub
            ' DZ is half a unit, passed with the lowest level to the brace-line search at that
            ' elevation.
            DZ = 1 / 2.0
            LowestLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
            WaleStruttTag = P3.WallPerimeters(IDXs(0)).ReturnDetectedBraceLineTagAtElevation(LowestLevel, DZ, X, Y, IsOnAnyWallPerimeter, MyXcur, myYcur, P3)
            If WaleStruttTag <> "" Then 'βρες grid
                ' The clicked-point arrays are resized to indexes 0 and 1, and existing entries
                ' are kept; only index 0 is filled on this click.
                ReDim Preserve MyClickedX(1)
                ReDim Preserve MyClickedY(1)
                ReDim Preserve MyClickedItem(1)
                MyClickedX(0) = MyXcur
                MyClickedY(0) = myYcur

                'βρες τμήμα περιγράμματος και Lx1
                IDXsSEG = MOD_WallPerimeters.DetectWallSegments3D(P3.WallPerimeters(IDXs(0)).SEGS, X, Y, IsOnAnyWallPerimeter)

                ' A Nothing result ends the click before LX1 is set, so the configuration still
                ' holds its earlier values.
                If IDXsSEG Is Nothing Then Exit Sub

                ' LX1 is the distance from the segment start to the projection of the clicked
                ' point on that segment.
                WaleStrutAddConfiguration.LX1 = P3.WallPerimeters(IDXs(0)).SEGS(IDXsSEG(0)).DistanceFromStartAtProjection(MyXcur, myYcur, P3.NODES, P3.NODES_VAR)
                ' Int floors to a whole multiple of RoundDL. For example, LX1 = 7.37 with RoundDL
                ' = 0.5 gives Int(14.74) = 14, so LX1 becomes 7.0.
                If WaleStrutAddConfiguration.RoundDistances Then WaleStrutAddConfiguration.LX1 = (Int(WaleStrutAddConfiguration.LX1 / WaleStrutAddConfiguration.RoundDL)) * WaleStrutAddConfiguration.RoundDL

                'βρες grid1
                WaleStrutAddConfiguration.WALETAG1 = WaleStruttTag

                'find brace
                Dim mybracename As BracingLine3D = Project3D.GetBracingLineByTag(WaleStrutAddConfiguration.WALETAG1, W, Seg)

                ' The waler span is centred on LX1 with total length L, and both ends are rounded
                ' to 3 decimals. For example, LX1 = 7.0 and L = 4 give a span from 5.0 to 9.0
                ' along the segment.
                Dim WA_Min_1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 - WaleStrutAddConfiguration.L / 2.0, 3)
                Dim WA_MAX_1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 + WaleStrutAddConfiguration.L / 2.0, 3)

                'Create a waler-strut configuration
                tempWaleSeg = Project3D_Utilities.WaleSegmentToBracingLine.CreateWaleSegmentToBracingLine(P3, mybracename, P3.WallPerimeters(IDXs(0)).SEGS(IDXsSEG(0)), WA_Min_1, WA_MAX_1, IDXs(0), IDXsSEG(0), 0, 0, WaleStrutAddConfiguration.WaleSecIndx, False)

                ' The next click now runs the second block.
                ClickIs += 1 '= 1
            End If

            ' This return keeps the second block from running on the same click after ClickIs has
            ' just become 1.
            Exit Sub
        End If 'ClickIs = 0

        ' Second click: the bracing line for the strut is found from the cursor, which is measured
        ' against the temporary waler made on the first click.
        If ClickIs = 1 Then 'καθορισμός ίχνους 2
            X = MouseCur.X
            Y = MouseCur.Y
            IDXs = P3.DetectWallPerimeters3D(P3.WallPerimeters, X, Y, IsOnAnyWallPerimeter)
            If IDXs.Count = 0 Then Exit Sub
            DZ = 1 / 2.0
            LowestLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)

            'find the orientation of the other strut!! There is no second strut's point
            Dim ENDS = tempWaleSeg.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            ' AngleRef is the direction of the temporary waler, from its end node ENDS(1) to
            ' ENDS(0).
            Dim AngleRef As Double = FindAnglefromX(ENDS(1), ENDS(0))
            Dim StrutPtN As New NODE
            ' The candidate strut point starts at the form's current cursor coordinates, Xcur and
            ' Ycur.
            StrutPtN.X = Xcur
            StrutPtN.Y = Ycur
            Dim CenteredPt As New NODE
            ' The waler midpoint is the vertex for the angle measured next.
            CenteredPt.X = 0.5 * (ENDS(0).X + ENDS(1).X)
            CenteredPt.Y = 0.5 * (ENDS(0).Y + ENDS(1).Y)


            ' AngleN is the angle at the waler midpoint between the waler end ENDS(1) and the
            ' candidate strut point.
            Dim AngleN As Double = FindAngle_From3Points(CenteredPt.X, CenteredPt.Y, ENDS(1).X, ENDS(1).Y, StrutPtN.X, StrutPtN.Y)
            ' With KeepNormal set, a sine of 0.9 or more in magnitude covers angles of roughly 64°
            ' to 116° on either side. In that case, AngleN is reset to AngleRef − π/2, and
            ' StrutPtN is recomputed from the midpoint, that angle and the cursor.
            If WaleStrutAddConfiguration.KeepNormal Then
                'Turns out the two straight lines are in the same direction, which is wrong
                'the second straight line should make at least 90 degrees with the first beam
                'thus this test:
                If Math.Abs(Math.Sin(AngleN)) >= 0.9 Then 'εμφανίστηκε θέμα
                    'Angle2 should be corrected
                    AngleN = AngleRef - Math.PI / 2.0
                    'now find the projection of PTN that is normal to the beam
                    FindProjectionPointToLine(CenteredPt.Y, CenteredPt.X, AngleN, Xcur, Ycur, StrutPtN.X, StrutPtN.Y)
                End If
            End If
            'make the new point the projection of the candidate point to the Start-End line for the orientation of the second beam


            'find bracename of other strut
            WaleStruttTag = P3.WallPerimeters(IDXs(0)).ReturnDetectedBraceLineTagAtElevation(LowestLevel, DZ, X, Y, IsOnAnyWallPerimeter, StrutPtN.X, StrutPtN.Y, P3)
            ' An empty tag leaves ClickIs at 1, so the user can click again to find the second
            ' line.
            If WaleStruttTag <> "" Then 'βρες  grid
                IDXsSEG = MOD_WallPerimeters.DetectWallSegments3D(P3.WallPerimeters(IDXs(0)).SEGS, X, Y, IsOnAnyWallPerimeter)
                If IDXsSEG Is Nothing Then Exit Sub
                ' LX2 is measured along the segment under the mouse at the projection of StrutPtN,
                ' and it is rounded the same way as LX1.
                WaleStrutAddConfiguration.LX2 = P3.WallPerimeters(IDXs(0)).SEGS(IDXsSEG(0)).DistanceFromStartAtProjection(StrutPtN.X, StrutPtN.Y, P3.NODES, P3.NODES_VAR)
                If WaleStrutAddConfiguration.RoundDistances Then WaleStrutAddConfiguration.LX2 = (Int(WaleStrutAddConfiguration.LX2 / WaleStrutAddConfiguration.RoundDL)) * WaleStrutAddConfiguration.RoundDL
                WaleStrutAddConfiguration.WALETAG2 = WaleStruttTag
                ' ClickIs is reset before the model is changed, so the next click starts a new
                ' configuration.
                ClickIs = 0 '= 2
                'Adds the waler segments and their struts to the structure
                Project3D_Utilities.WaleSegmentToBracingLine.AddWaleSegmentsWithStrutsToTwoBracingLines(P3.WaleSegments, Project3D.Struts3D, TBC_Stages.TabCount - 1, TBC_Stages.SelectedIndex, P3)
                ' With OptAddMult set, the command stays active so that more configurations can be
                ' added.
                If Not WaleStrutAddConfiguration.OptAddMult Then
                    DeepCommandManager.ResetAllCommand()
                End If


            Else
            End If 'έχουμε grid
        Else
        End If 'ClickIs

    End Sub

    ''' <summary>
    ''' The waler and strut branches are independent, so a click that detects both asks about and
    ''' optimizes each in turn.
    ''' </summary>
    Private Sub Handle_Optimize_Member(myXcur As Double, myYcur As Double, ByRef P3 As Project3D_Deep)
        ' Any exception, e.g. an index into an empty detection list, ends the handler with a
        ' message.
        Try


            Dim Detections As DetectionCollection
            Dim selectedItemChanged As Boolean
            Dim itemText As String, textmsg As String = ""
            Dim solutionFound As Boolean
            Dim X As Integer = MouseCur.X
            Dim Y As Integer = MouseCur.Y

            ' Detections is filled by UpdateDetectedItems from the mouse position for the selected
            ' stage; only the first detected item of each kind is used.
            P3.UpdateDetectedItems(TBC_Stages.SelectedIndex, myG, MouseCur, Detections, selectedItemChanged, itemText, False)

            If Detections.valDETwales3D IsNot Nothing AndAlso Detections.valDETwales3D.Count > 0 Then
                Dim MainIDX As Integer = Detections.valDETwales3D(0)
                ' textmsg starts empty here, while the strut branch overwrites it, so the waler
                ' text is never carried over.
                textmsg = textmsg & "Waler section properties will be replaced by optimization."
                textmsg = textmsg & "Would you like to optimize waler " & P3.WaleSegments(MainIDX).Name & "?"
                If MsgBox(textmsg, MsgBoxStyle.YesNo, MyProgName & ":  Warning") = MsgBoxResult.Yes Then
                    Dim Predefined As Integer = 0
                    ' The design section comes from the first wall perimeter's DS_Index, or index
                    ' 0 when there are no perimeters.
                    If P3.WallPerimeters IsNot Nothing Then
                        Predefined = P3.WallPerimeters(0).DS_Index
                    End If

                    ' The optimizer returns whether it found a section; the model is marked
                    ' uncalculated and its sections are refreshed even when it finds none.
                    solutionFound = P3.WaleSegments(MainIDX).OptimizeWaler(P3.WaleSegments, P3.WaleSections, MainIDX, P3.DesignSections(0).DEEP_RED, P3.DesignSections(Predefined), P3)
                    If Not solutionFound Then MsgBox("Optimization did not find a solution", , MyProgName & ":  Warning")


                    P3.Frame3DisCalculated = False
                    DeepCommandManager.ResetAllCommand()
                    P3.UpdateWaleSectionsInModel()
                End If
            End If
            If Detections.valDETstr3D IsNot Nothing AndAlso Detections.valDETstr3D.Count > 0 Then
                Dim MainIDX As Integer = Detections.valDETstr3D(0)
                textmsg = "Strut section properties will be replaced by optimization."
                textmsg = textmsg & "Would you like to optimize strut " & P3.Struts3D(MainIDX).Name & "?"
                If MsgBox(textmsg, MsgBoxStyle.YesNo, MyProgName & ":  Warning") = MsgBoxResult.Yes Then
                    Dim Predefined As Integer = 0
                    If P3.WallPerimeters IsNot Nothing Then
                        Predefined = P3.WallPerimeters(0).DS_Index
                    End If

                    solutionFound = Project3D.Struts3D(MainIDX).OptimizeStruts3D(P3.Struts3D, P3.Struts, MainIDX, P3.DesignSections(Predefined), P3)
                    If Not solutionFound Then MsgBox("Optimization did not find a solution", , MyProgName & ":  Warning")

                    P3.Frame3DisCalculated = False
                    DeepCommandManager.ResetAllCommand()

                    Project3D.UpdateStrutSectionsInModel()

                End If
            End If
        Catch ex As Exception
            MsgBox("Optimization could not be completed. The model may be partly updated." & vbCrLf & ex.Message, , MyProgName & ":  Warning")
        End Try

    End Sub
    ''' <summary>
    ''' ClickIs is set to 0 both before and after the split, so the command always takes a single
    ''' click, even when an error is caught.
    ''' </summary>
    Private Sub Handle_SPLIT_3D(ByVal myXcur As Double, ByVal myYcur As Double, ByRef P3 As Project3D_Deep)
        Try


            Dim string1 As String
            Dim myW_idx As Integer = TBC_Stages.SelectedIndex
            Dim IsOnAnyWallPerimeter As Boolean

            ClickIs = 0

            ' Wales are searched only at the current 3D level and for the selected stage, and
            ' perimeters are searched at the same mouse point.
            Dim IDXS_WA = P3.DetectWaleSegments3D(P3.WaleSegments, MouseCur.X, MouseCur.Y, IsOnAnyWallPerimeter, True, myW_idx, P3.D3_CurrentLevel)
            Dim IDXS_WP = P3.DetectWallPerimeters3D(P3.WallPerimeters, MouseCur.X, MouseCur.Y, IsOnAnyWallPerimeter)
            If IDXS_WP.Count = 0 Then
                ' When the mouse is on a wale but no perimeter is hit, the perimeter is taken from
                ' that wale's WP_Index.
                If IDXS_WA.Count > 0 Then 'there is a wale. find the wallperimeter index
                    IDXS_WP = New List(Of Integer)
                    IDXS_WP.Add(0)
                    IDXS_WP(0) = P3.WaleSegments(IDXS_WA(0)).WP_Index
                End If
            End If

            If IDXS_WP.Count > 0 Then 'βρέθηκε περίγραμμα
                Dim ClickedWALLPERIMETERidx As Integer = IDXS_WP(0)
                Dim ClickedWALLPERIMETERTAG As Integer = P3.WallPerimeters(ClickedWALLPERIMETERidx).PER_Index
                ' ReturnDetectedSegmentIndex reads the segment the perimeter detected; a negative
                ' value means none was detected, and the wale's WS_Index is used instead.
                Dim ClickedSEGidx As Integer = P3.WallPerimeters(ClickedWALLPERIMETERidx).ReturnDetectedSegmentIndex()
                'Notice: 3D Dimension changes try to resolve by changing the MyXcur, MyYcur to the clicked point
                'so here the segment index has been altered according to the chosen segment
                If ClickedSEGidx < 0 Then
                    ClickedSEGidx = P3.WaleSegments(IDXS_WA(0)).WS_Index
                End If


                ' The split point is the clicked myXcur and myYcur, and the perimeter list and
                ' node arrays of P3 are passed so the split can update them.
                P3.WallPerimeters(ClickedWALLPERIMETERidx).SplitSegment(ClickedSEGidx, myXcur, myYcur, P3.NODES, P3.NODES_VAR, ClickedWALLPERIMETERidx, P3.WallPerimeters, P3)

                P3.Frame3DisCalculated = False
                DeepCommandManager.ResetAllCommand()

                'ask for change of point coordinates
                string1 = "Would you like to edit the coordinates of the new point?"
                If MsgBox(string1, MsgBoxStyle.YesNo, MyProgName & ":  Edit point") = MsgBoxResult.Yes Then 'edit point
                    ' The last entry of NODES is treated as the node the split created, and the
                    ' dialog opens with its X, Y and Z.
                    Dim NODEIndex As Integer = P3.NODES.GetUpperBound(0)
                    Dim frm As New FRM_Node3D(P3.NODES(NODEIndex).X, P3.NODES(NODEIndex).Y, P3.NODES(NODEIndex).Z)
                    If frm.GetValues Then 'OK
                        ' After the point is edited, the bracing lines are rebuilt. Walers on the
                        ' edited node are then checked, using a WaleSegment instance made only to
                        ' call RemoveInadequateItemsWalersConnectedToNode.
                        Project3D_Utilities.BracingLinesForWallPerimeters.ResetBracingLines(P3.WallPerimeters, P3)
                        Dim NodeWaleSeg As New MOD_Wales3D.WaleSegment(False, Nothing)
                        NodeWaleSeg.RemoveInadequateItemsWalersConnectedToNode(NODEIndex, P3.WaleSegments, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Project3D)
                    End If
                End If
                ' The control is redrawn whether or not the point was edited.
                Me.Refresh()
            Else

            End If
        Catch ex As Exception
            MsgBox("Split could not be completed. The model may be partly updated." & vbCrLf & ex.Message, , MyProgName & ":  Warning")
        End Try
        ClickIs = 0

    End Sub
    ''' <summary>
    ''' Each click adds a vertex to tempLINE, and a click near the first vertex closes the line into
    ''' a perimeter.
    ''' </summary>
    Private Sub Handle_ClickDrawTemporaryLine(MyXcur As Double, MyYcur As Double, ByRef P3 As Project3D_Deep)

        Dim IDXs As List(Of Integer)
        Dim IsOnAnyNode As Boolean = False

        ' A click on an existing node snaps to that node's exact X and Y.
        IDXs = MOD_Struts3D.DetectNodes3D(P3.NODES, MouseCur.X, MouseCur.Y, IsOnAnyNode)
        If IDXs.Count > 0 Then 'main node selected
            MyXcur = P3.NODES(IDXs(0)).X
            MyYcur = P3.NODES(IDXs(0)).Y
        End If

        Select Case ClickIs
            Case 0
                tempLineIsVisible = True
                ' The first click resets the line so that PT(0) and PT(1) exist, and both are
                ' placed at the click.
                tempLINE.ResetPoints(1, False)
                tempLINE.PT(0).X = MyXcur : tempLINE.PT(0).Y = MyYcur
                tempLINE.PT(1).X = MyXcur : tempLINE.PT(1).Y = MyYcur
                ClickIs += 1
            Case Else
                tempLineIsVisible = True
                ' A click within 0.5 of the line's start, in model coordinates, hides the
                ' temporary line and passes it to the perimeter-completion handler.
                If tempLINE.PointIsCloseToStart(MyXcur, MyYcur, 0.5) Then
                    tempLineIsVisible = False
                    Handle_Perimeter3DdrawCompleted(tempLINE, P3, True)

                Else

                    ' Any other click appends a vertex and advances ClickIs.
                    tempLINE.AddPoint(MyXcur, MyYcur)
                    ClickIs += 1

                End If
        End Select


    End Sub

End Class
