' Drives the interactive placement of struts and anchors in the plan control, and shows the
' instruction prompt for every interactive drawing command. UpdateCurrentCommand reads which
' command DeepCommandManager reports as active, together with the click counter ClickIs (and
' tempShapeType for stations), and writes a matching instruction into status bar panel 4. The two
' handlers run once per click. On the first click (ClickIs 0) they hit-test wale segments at the
' mouse and record the point and wale in MyClickedX/MyClickedY/MyClickedItem. They then fill the
' shared tempStrut3D or tempAnchor3D and advance ClickIs. The second click completes the object,
' resets the command manager, adds the object to the project for the selected stage, and builds an
' editor form for the new index.
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_DXF_GENERIC
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_PLAN_GLOBALS
Imports Microsoft.Extensions.Logging
Imports ZedGraph
Imports Microsoft.VisualBasic.ApplicationServices
Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

#Region "Declarations"


#End Region

#Region "Special Commands"


    'keeps track of the current command
    Private Sub UpdateCurrentCommand()
        ' Any failing step, such as a status bar that has no fifth panel, is skipped silently
        ' rather than raised.
        On Error Resume Next

        ' An empty string means no prompt applies, so the panel keeps its previous text when no
        ' branch below matches.
        Dim tempText As String = "" ' display for given command

        ' Commands are tested in a fixed order and the first active one wins; a ClickIs value
        ' other than 0 or 1 leaves the text empty.
        If DeepCommandManager.IsActive("PushAddStrut3D") = True Then

            Select Case ClickIs
                Case 0
                    tempText = "Select start point for strut on a waler"
                Case 1
                    tempText = "Select end point for strut on a waler"
            End Select

        ElseIf DeepCommandManager.IsActive("PushAddAnchor3D") = True Then
            Select Case ClickIs
                Case 0
                    tempText = "Select start point for anchor (tieback) on a waler"
                Case 1
                    tempText = "Select end point for anchor in ground (or on waler for tierod)"
            End Select

        ElseIf DeepCommandManager.IsActive("PushDesignSupport") = True Then
            tempText = "Select waler or strut to optimize"
        Else

            If DeepCommandManager.IsActive("PushSplit3D") = True Then
                tempText = "Select waler or wall segment to split"
            ElseIf DeepCommandManager.IsActive("PushAddWaleStrutConfig3D") = True Then
                Select Case ClickIs
                    Case 0
                        tempText = "Select start point for waler on a wall with a braceline"
                    Case 1
                        tempText = "Select end point for waler on a wall with a braceline"
                End Select
            ElseIf DeepCommandManager.IsActive("PushDrawPerimeter3D") = True Then
                tempText = "Click on points to draw 3D perimeter (for walls etc)"
            ElseIf DeepCommandManager.IsActive("PushDrawCrossSection") = True Then
                tempText = "Click on points to draw a cross-section"
            ElseIf DeepCommandManager.IsActive("PushAddTunnel3D") = True Then
                tempText = "Click on points to draw a 3D tunnel alignment (press enter to complete)"
            ElseIf DeepCommandManager.IsActive("PushDrawWallSegment3D") = True Then
                tempText = "Click on point to draw wall segment (press enter to complete)"
            ElseIf DeepCommandManager.IsActive("PushDrawWalerFull3D") = True Then
                tempText = "Select wall segment to add a waler on"
            ElseIf DeepCommandManager.IsActive("PushDrawMapRegion") = True Then
                ' Region drawing works only on the map view, so without IsGMAP the prompt explains
                ' that instead.
                If IsGMAP = True Then tempText = "Click on map to draw the project region (long-lat), enter to complete" Else tempText = "Draw region option only available if map view is selected."

            Else

                ' This test stands apart from the ElseIf chain below, so a match further down the
                ' chain would overwrite its text.
                If DeepCommandManager.IsActive("PushDraw2DDesignsSection") = True Then
                    Select Case ClickIs
                        Case 0
                            tempText = "Select start point the new 2D design section"
                        Case 1
                            tempText = "Select end point the new 2D design section"
                    End Select

                End If

                If DeepCommandManager.IsActive("PushMovePlan") = True Then
                    Select Case ClickIs
                        Case 0
                            tempText = "Select original point for moving"
                        Case 1
                            tempText = "Select new point for ending move"
                    End Select

                ElseIf DeepCommandManager.IsActive("PushDraw2DDesignSectionsAtTunnels") = True Then
                    tempText = "Select tunnel to create design sections"

                ElseIf DeepCommandManager.IsActive("PushPositionBoringOnMap") = True Then
                    tempText = "Select location of boring on plan"

                ElseIf DeepCommandManager.IsActive("PushPositionAddBoringOnMap") = True Then
                    tempText = "Select location on plan to add new boring"

                ElseIf DeepCommandManager.IsActive("PushDrawEmbankmentAlignment") = True Then
                    tempText = "Click on points to draw an embankment alignment (press enter to complete)"
                ElseIf DeepCommandManager.IsActive("PushDraw2DDesignSectionsAtEmbankment") = True Then
                    tempText = "Select embankment to create design sections"

                ElseIf DeepCommandManager.IsActive("PushDrawSubwayAllignment") = True Then
                    Select Case ClickIs
                        Case 0
                            tempText = "Select 1st point for new subway alignment"
                        Case 1
                            tempText = "Next point (enter complete, A= arc, L= line)"
                    End Select

                ElseIf DeepCommandManager.IsActive("PushDrawSubwayStationAtLine") = True Then
                    ' The first-point prompt is the default for ClickIs 0; shape type 2 only
                    ' rewords it. For example, with tempShapeType 1 and ClickIs 2 the prompt
                    ' becomes the shaft-radius text.
                    tempText = "Select 1st point on subway line to add station (point of ref)"
                    If tempShapeType = 2 Then tempText = "Select point of reference on subway line to add station"
                    Select Case ClickIs

                        Case 1
                            Select Case tempShapeType
                                Case 0 : tempText = "Select 2nd point on subway line to add rectangular station"
                                Case 1 : tempText = "Move mouse to define shaft radius"
                                Case 2 : tempText = "Select 1st point for station"
                            End Select

                        Case 2
                            Select Case tempShapeType
                                Case 0 : tempText = "Move mouse to define station width"
                                Case 1 : tempText = "Move mouse to define shaft radius"
                                Case Else
                                    tempText = "Select next point of subway station"
                            End Select

                        Case Else
                            tempText = "Select next point of subway station"
                    End Select

                ElseIf DeepCommandManager.IsActive("PushDrawUtilityAllignment") = True Then
                    Select Case ClickIs

                        Case 0
                            tempText = "Select 1st point for utility line"
                        Case 1
                            tempText = "Next point (enter complete, A= arc, L= line)"
                    End Select

                End If
            End If
        End If


        ' Panel index 4 is the fifth panel of the status bar.
        If tempText <> "" Then STB.Panels(4).Text = tempText

    End Sub

    ''' <summary>
    ''' Two-click strut placement. A wale-to-wale click pair makes a normal strut, and a
    ''' wale-then-strut pair makes a splay strut branching off the hit strut.
    ''' </summary>
    Private Sub Handle_Add_Strut3D(myXcur As Double, myYcur As Double, ByRef P3 As Project3D_Deep)
        ' On any error the handler jumps to the end label; fields already written to tempStrut3D
        ' and ClickIs stay as they are.
        On Error GoTo 1


        Dim hitWales As List(Of Integer) = New List(Of Integer)
        Dim hitStruts As List(Of Integer) = New List(Of Integer)

        Dim k As Integer
        Dim m As Integer
        Dim i As Integer
        Dim changeOccurred As Boolean

        Dim tempOFF As Double
        Dim isChanged As Boolean
        Dim N As Integer
        Dim SN As Double
        Dim tempXcur, tempYcur As Integer
        Dim N1xx, N2xx As NODE
        Dim Xoffsx, yoffsx As Double

        ' The selected stage tab index is passed to each hit test, together with the current 3D
        ' level.
        k = Me.TBC_Stages.SelectedIndex

        If ClickIs = 0 Then
            ' Hit testing uses the integer MouseCur position, while the Double myXcur/myYcur
            ' arguments are the values stored and measured against.
            tempXcur = MouseCur.X
            tempYcur = MouseCur.Y
            hitWales = P3.DetectWaleSegments3D(P3.WaleSegments, tempXcur, tempYcur, changeOccurred, False, k, P3.D3_CurrentLevel)
            tempStrut3D.GENERALTYPE = 0
            ' A click that hits no wale leaves ClickIs at 0, so the command simply waits for
            ' another click.
            If hitWales.Count > 0 Then
                ClickIs += 1
                ' Resizing to one element discards clicks left over from any earlier command.
                ReDim MyClickedX(0), MyClickedY(0), MyClickedItem(0)
                MyClickedX(0) = myXcur
                MyClickedY(0) = myYcur
                N = hitWales(0)
                MyClickedItem(0) = N
                ReDim tempStrut3D.IsActive(0)
                tempStrut3D.IsActive(0) = True

                ' The two calls differ only in the Boolean flag. The code pairs the True result
                ' with node N1 and the False result with N2, so the strut attaches relative to
                ' whichever wale end is nearer. For example, 1.2 and 4.8 choose N1 with OFFset1
                ' 1.2.
                tempOFF = P3.WaleSegments(N).DistanceFromPoint(myXcur, myYcur, True, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                SN = P3.WaleSegments(N).DistanceFromPoint(myXcur, myYcur, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)

                If tempOFF <= SN Then
                    tempStrut3D.UseWaleN1 = True
                    tempStrut3D.WL1_Index = N
                    tempStrut3D.N1 = P3.WaleSegments(N).N1
                    tempStrut3D.OFFset1 = Math.Round(tempOFF, 3)
                    tempStrut3D.OFFset2 = 0
                Else
                    tempStrut3D.UseWaleN1 = True
                    tempStrut3D.WL1_Index = N
                    tempStrut3D.N1 = P3.WaleSegments(N).N2
                    tempStrut3D.OFFset1 = Math.Round(SN, 3)
                    tempStrut3D.OFFset2 = 0
                End If

                ' The far end is not yet attached to a wale; the second click decides that.
                tempStrut3D.UseWaleN2 = False
                Exit Sub
            End If

        ElseIf ClickIs = 1 Then
            hitWales = P3.DetectWaleSegments3D(P3.WaleSegments, MouseCur.X, MouseCur.Y, False, False, k, P3.D3_CurrentLevel)

            If hitWales.Count > 0 Then
                ' Clicking the starting wale again is ignored and ClickIs stays 1, so the user can
                ' still pick a different wale.
                If hitWales(0) = MyClickedItem(0) Then
                    Exit Sub
                Else
                    ClickIs = 0
                End If

                ' Preserve keeps the first click at index 0 while adding the end click at index 1.
                ReDim Preserve MyClickedX(1), MyClickedY(1), MyClickedItem(1)
                MyClickedX(1) = myXcur
                MyClickedY(1) = myYcur
                MyClickedItem(1) = hitWales(0)
                ' The command ends as soon as a valid end is found, so the next click starts
                ' fresh.
                DeepCommandManager.ResetAllCommand()
                N = hitWales(0)

                tempOFF = P3.WaleSegments(N).DistanceFromPoint(myXcur, myYcur, True, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                SN = P3.WaleSegments(N).DistanceFromPoint(myXcur, myYcur, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                tempStrut3D.GENERALTYPE = 0

                ' Same nearer-end rule as the first click, applied to end 2 and OFFset2.
                If tempOFF <= SN Then
                    tempStrut3D.UseWaleN2 = True
                    tempStrut3D.WL2_Index = N
                    tempStrut3D.N2 = P3.WaleSegments(N).N1
                    tempStrut3D.OFFset2 = Math.Round(tempOFF, 3)
                Else
                    tempStrut3D.UseWaleN2 = True
                    tempStrut3D.WL2_Index = N
                    tempStrut3D.N2 = P3.WaleSegments(N).N2
                    tempStrut3D.OFFset2 = Math.Round(SN, 3)
                End If

                ' m is the last stage index. k is clamped because SelectedIndex is -1 when no tab
                ' is selected.
                m = Me.TBC_Stages.TabPages.Count - 1
                k = Me.TBC_Stages.SelectedIndex
                k = Math.Max(k, 0)

                tempStrut3D.Add_NewStrut3D(Project3D.Struts3D, k, m, Project3D)
                ' The new strut is taken to be the last entry of the list.
                i = Project3D.Struts3D.Count - 1

                Dim myStyle As New FRM_3DStruts(i, P3.Struts3D, P3)

            Else
                ' When no wale is under the mouse, the end may instead land on an existing strut,
                ' which produces a splay.
                hitStruts = P3.DetectStrut3D(Project3D.Struts3D, MouseCur.X, MouseCur.Y, False, False, k, P3.D3_CurrentLevel)

                If hitStruts.Count > 0 Then

                    ClickIs = 0

                    ReDim Preserve MyClickedX(1), MyClickedY(1), MyClickedItem(1)
                    MyClickedX(1) = myXcur
                    MyClickedY(1) = myYcur
                    MyClickedItem(1) = hitStruts(0)
                    DeepCommandManager.ResetAllCommand()

                    With Project3D.Struts3D(hitStruts(0))
                        ' The call is relied on to fill N1xx and N2xx with the end nodes of the
                        ' hit strut; the distances below measure from those nodes.
                        .SetStartAndEndNodes(N1xx, N2xx, P3.NODES, Xoffsx, yoffsx, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
                    End With

                    Dim Offs1 As Double
                    Dim Offs2 As Double

                    ' The offset is measured from the hit strut's nearer end, rounded to two
                    ' decimals, and OffsetFromEnd records when that end is N2. For example, a
                    ' click 3 from N1 and 7 from N2 gives OFFset2 3.00 with OffsetFromEnd False.
                    Offs1 = Math.Sqrt((MyClickedX(1) - N1xx.X) ^ 2 + (MyClickedY(1) - N1xx.Y) ^ 2)
                    Offs2 = Math.Sqrt((MyClickedX(1) - N2xx.X) ^ 2 + (MyClickedY(1) - N2xx.Y) ^ 2)

                    If Offs1 <= Offs2 Then
                        tempStrut3D.OffsetFromEnd = False
                        Offs1 = Math.Round(Offs1, 2)
                    Else
                        Offs1 = Math.Round(Offs2, 2)
                        tempStrut3D.OffsetFromEnd = True
                    End If
                    tempStrut3D.OFFset2 = Offs1
                    ' GENERALTYPE 2 marks a splay strut; its second end is tied to no wale and no
                    ' node.
                    tempStrut3D.GENERALTYPE = 2
                    tempStrut3D.UseWaleN2 = False
                    tempStrut3D.WL2_Index = -1
                    tempStrut3D.N2 = 0

                    m = Me.TBC_Stages.TabPages.Count - 1
                    k = Me.TBC_Stages.SelectedIndex
                    k = Math.Max(k, 0)

                    ' The host strut's Tag is passed so the splay can be linked to the strut it
                    ' branches from.
                    tempStrut3D.Add_NewStrutSplay3D(Project3D.Struts3D, k, m, Project3D.Struts3D(hitStruts(0)).Tag, Project3D)
                    i = Project3D.Struts3D.Count - 1
                    ' The type is set back to 0 so the next strut placed starts as a normal
                    ' wale-to-wale strut.
                    tempStrut3D.GENERALTYPE = 0
                    Dim myStyle As New FRM_3DStruts(i, P3.Struts3D, P3)

                End If
            End If

        End If


1:

    End Sub
    ''' <summary>
    ''' Two-click anchor placement. The first click must hit a wale, which becomes the head. A
    ''' second click on another wale makes a wale-to-wale anchor, and a click elsewhere makes a
    ''' ground anchor whose direction and lengths come from the two clicked points.
    ''' </summary>
    Private Sub Handle_Add_Anchor3D(myXcur As Double, myYcur As Double, ByRef P3 As Project3D_Deep)
        ' Errors jump to the end label and leave any partly filled tempAnchor3D in place.
        On Error GoTo 1


        Dim hitWales As List(Of Integer)
        Dim k As Integer
        Dim m As Integer
        Dim i As Integer
        Dim changeOccurred As Boolean

        Dim tempXcur, tempYcur As Integer, tempX4, tempY4 As Double
        Dim isChanged As Boolean



        k = Me.TBC_Stages.SelectedIndex

        If ClickIs = 0 Then
            tempXcur = MouseCur.X
            tempYcur = MouseCur.Y

            hitWales = P3.DetectWaleSegments3D(P3.WaleSegments, tempXcur, tempYcur, changeOccurred, False, k, P3.D3_CurrentLevel)
            ' A miss keeps ClickIs at 0, so the first click must land on a wale.
            If hitWales.Count > 0 Then
                ClickIs += 1
                ReDim MyClickedX(0), MyClickedY(0), MyClickedItem(0)
                MyClickedX(0) = myXcur
                MyClickedY(0) = myYcur
                m = hitWales(0)
                MyClickedItem(0) = m
                ReDim tempAnchor3D.IsActive(0)
                tempAnchor3D.IsActive(0) = True
                ' Start type 1 ties the head to the wale. End type 0 means the end is not on a
                ' wale until the second click proves otherwise.
                tempAnchor3D.ConnectedAtStartType = 1

                tempAnchor3D.WS_Index1 = m
                ' Unlike the strut, the anchor always measures from node N1 using the True-flag
                ' distance; it does not pick the nearer end.
                tempAnchor3D.N1 = P3.WaleSegments(m).N1
                Dim TempOF As Double = P3.WaleSegments(m).DistanceFromPoint(myXcur, myYcur, True, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                tempAnchor3D.Xoff1 = Math.Round(TempOF, 3)
                tempAnchor3D.Xoff2 = 0

                tempAnchor3D.ConnectedAtEndType = 0
                Exit Sub
            End If

        ElseIf ClickIs = 1 Then
            hitWales = P3.DetectWaleSegments3D(P3.WaleSegments, MouseCur.X, MouseCur.Y, False, False, k, P3.D3_CurrentLevel)
            If hitWales.Count > 0 Then
                ' The starting wale clicked again is ignored and the handler keeps waiting for the
                ' end point.
                If hitWales(0) = MyClickedItem(0) Then
                    Exit Sub
                Else
                    ClickIs = 0
                End If

                ReDim Preserve MyClickedX(1), MyClickedY(1), MyClickedItem(1)
                MyClickedX(1) = myXcur
                MyClickedY(1) = myYcur
                MyClickedItem(1) = hitWales(0)
                DeepCommandManager.ResetAllCommand()
                m = hitWales(0)
                Dim tempOFF As Double = P3.WaleSegments(m).DistanceFromPoint(myXcur, myYcur, True, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                Dim SN As Double = P3.WaleSegments(m).DistanceFromPoint(myXcur, myYcur, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, True)
                ' End type 1 attaches the far end to the second wale, which the prompt text calls
                ' a tierod, again measured from that wale's N1.
                tempAnchor3D.ConnectedAtEndType = 1
                tempAnchor3D.WS_Index2 = m
                tempAnchor3D.N2 = P3.WaleSegments(m).N1
                tempAnchor3D.Xoff2 = Math.Round(tempOFF, 3)
                tempAnchor3D.AutoAngle = True
                tempAnchor3D.AutoGEN = False
                ' New anchors get angleZ 20 with AutoAngle on.
                tempAnchor3D.angleZ = 20
                tempAnchor3D.AutoAngle = True
                m = Me.TBC_Stages.TabPages.Count - 1
                k = Me.TBC_Stages.SelectedIndex
                k = Math.Max(k, 0)

                tempAnchor3D.Add_NewAnchor3D(P3.Anchors3D, k, m, P3)
                i = P3.Anchors3D.Count - 1

                Dim myStyle As New FRM_3DAnchors(i)

            Else

                    ' Any click that is not on a wale ends the command and makes a ground anchor
                    ' at the clicked position.
                    ClickIs = 0
                    DeepCommandManager.ResetAllCommand()

                    ReDim Preserve MyClickedX(1), MyClickedY(1), MyClickedItem(1)
                    MyClickedX(1) = myXcur
                    MyClickedY(1) = myYcur

                    ' The head wale comes from the first click, stored earlier in WS_Index1.
                    i = tempAnchor3D.WS_Index1
                    Dim n1, n2 As Integer
                    n1 = P3.WaleSegments(i).N1
                    n2 = P3.WaleSegments(i).N2

                    ' Anga1 is the wale direction turned by 90 degrees, which is the wale's
                    ' normal. Anga2 is the direction from the first click to the second. Their
                    ' difference, converted to degrees, rounded and negated, becomes the plan
                    ' angle angleB, so a drag along that normal gives 0.
                    Dim Anga1 As Double = Mod_Math.FindAnglefromX(P3.NODES(n2).X, P3.NODES(n2).Y, P3.NODES(n1).X, P3.NODES(n1).Y)
                    Anga1 += Math.PI / 2
                    Dim Anga2 As Double = Mod_Math.FindAnglefromX(MyClickedX(1), MyClickedY(1), MyClickedX(0), MyClickedY(0))
                    Dim AngX As Double = Anga1 - Anga2
                    AngX = AngX * (180 / Math.PI)
                    AngX = -Math.Round(AngX, 0)
                    tempAnchor3D.AutoAngle = True
                    tempAnchor3D.angleZ = 20
                    tempAnchor3D.angleB = AngX
                    tempAnchor3D.AutoAngle = True
                    tempAnchor3D.ConnectedAtEndType = 0
                    ' The plan distance between the clicks is split into one third fixed length
                    ' and two thirds free length, each rounded to 0.1. For example, 9.0 gives Lfix
                    ' 3.0 and Lfree 6.0. Lfix must be computed before Lfree is overwritten.
                    tempAnchor3D.Lfree = Math.Sqrt((MyClickedX(1) - MyClickedX(0)) ^ 2 + (MyClickedY(1) - MyClickedY(0)) ^ 2)
                    tempAnchor3D.Lfix = Math.Round(tempAnchor3D.Lfree / 3, 1)
                    tempAnchor3D.Lfree = Math.Round((tempAnchor3D.Lfree * 2 / 3), 1)
                    m = Me.TBC_Stages.TabPages.Count - 1
                    k = Me.TBC_Stages.SelectedIndex
                    k = Math.Max(k, 0)

                    ' The anchor is added to the selected stage (clamped to 0) with m as the last
                    ' stage index, and the last list entry is taken as the new anchor.
                    tempAnchor3D.Add_NewAnchor3D(P3.Anchors3D, k, m, P3)
                    i = P3.Anchors3D.Count - 1
                    Dim myStyle As New FRM_3DAnchors(i, P3.Anchors3D)
                End If
            End If
1:

    End Sub


#End Region


End Class
