' Turns the points the user has just drawn on the plan view into project objects: 3D perimeters
' and the walls, wall perimeters, excavation surfaces and anchors generated from them, wall
' segments, tunnels, embankments, new 2D design sections, and a plan-wide move. Each handler reads
' the drawn points (a SurfaceLine or the form's tempLINE), asks the user through message boxes and
' dialog forms, and writes the result into the project. It then clears the drawing state by
' setting ClickIs to 0, and where used empties the point list or hides the temporary line. The
' perimeter, wall-segment, tunnel and embankment handlers finish through UpdateDrawing, while the
' design-section and move handlers call Refresh. The tunnel and embankment handlers read design
' section 0, and the wall-segment handler writes into wall perimeter 0, so those entries must
' already exist.
Imports DeepEx
Imports DeepExLink
Imports MOD_UtilityLines

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds a Perimeter3D from the drawn points and stores it either as a new perimeter or in
    ''' place of an existing one. It can then hand the perimeter to one of four generators picked in
    ''' FRM_3D_GenFromPerimeterOptions.
    ''' </summary>
    Private Sub Handle_Perimeter3DdrawCompleted(ByRef s As ModBorings.SurfaceLine, ByRef P3 As Project3D_Deep, Optional AskWhatIsNext As Boolean = True)
        Dim p As New MOD_Perimeters3D.Perimeter3D
        p.Name = "Perimeter3D" & P3.Perimeters3D.Count + 1
        ' The elevation tolerance shrinks as the plan scale grows: ScaleX 2 gives 5 / 2 = 2.5. A
        ' zero scale leaves it at 0 instead of dividing by zero.
        Dim MaxElevationError = 0.0
        If myG.ScaleX <> 0 Then
            MaxElevationError = 5 / myG.ScaleX
        End If
        Project3D_Utilities.Perimeters.GeneratePerimeterAndNodesFromDpoints(p, P3.NODES, s.PT, 0, True, MaxElevationError)
        ' idx starts at the last existing perimeter. The Yes branch moves it to the slot it
        ' appends, so with 3 perimeters a new one lands at index 3.
        Dim idx As Integer = P3.Perimeters3D.Count - 1
        Dim caddNew As Integer
        Dim returnIdxFrom As Integer = -1
        Dim IdxTo As Integer
        Dim s1 = "Would you like to add this as a new perimeter?" & vbCrLf & "Select no to change an existing perimeter."
        IdxTo = -1
        Dim r As MsgBoxResult = MsgBox(s1, MsgBoxStyle.YesNo, MyProgName & ":  What's next?")
        If r = MsgBoxResult.Yes Then
            idx = idx + 1
            P3.Perimeters3D.Add(New MOD_Perimeters3D.Perimeter3D)
            caddNew = idx
            ' Both markers are -2 for a new perimeter and stay -1 otherwise. They only reach
            ' FRM_3Dwizard in option 0, since options 1 and 3 overwrite returnIdxFrom with the new
            ' wall perimeter index.
            returnIdxFrom = -2
            IdxTo = -2
        Else
            Dim items(idx) As String
            For i = 0 To idx
                items(i) = P3.Perimeters3D(i).Name
            Next
            Dim FRM_WHICH As New FRM_SelectFromList(items, idx)
            Dim SelIdx As Integer = FRM_WHICH.val
            caddNew = SelIdx
            ' A cancelled list selection returns here, before the final redraw and before ClickIs
            ' is reset.
            If SelIdx < 0 Then Exit Sub
            ' Items attached to the chosen perimeter are removed before it is replaced, and the
            ' new shape keeps the old name.
            Project3D_Utilities.Perimeters.DeleteItemsAttachedToPerimeter(SelIdx, P3.WallPerimeters, P3.WaleSegments, P3, False)
            p.Name = items(SelIdx)
        End If

        s1 = "Would you like to edit the points in this perimeter?"

        ' The drawn points get topo elevations before the optional point editor opens. The stored
        ' copy is adjusted again below because the editor may have changed the points.
        MOD_3D_Project.Project3D_Deep.AdjustPerimeterElevationsForTopo(p, P3)
        Dim F3dw1 As FRM_3DPerimeterWiz
        r = MsgBox(s1, MsgBoxStyle.YesNo, MyProgName & ":  What's next?")
        If r = MsgBoxResult.Yes Then F3dw1 = New FRM_3DPerimeterWiz(p, True)
        ' p is written into slot idx. That is the appended slot for a new perimeter, and the last
        ' slot when an existing one was chosen.
        p.Copy(P3.Perimeters3D(idx))
        ' ADJUST IN Z
        MOD_3D_Project.Project3D_Deep.AdjustPerimeterElevationsForTopo(P3.Perimeters3D(idx), P3)


        If AskWhatIsNext = True Then
            s1 = "Would you like to use this perimeter to add a wall or another item?"
            r = MsgBox(s1, MsgBoxStyle.YesNo, MyProgName & ":  What's next?")
            If r = MsgBoxResult.Yes Then

                Dim WHichIdx As Integer = -1
                ' The options form supplies the choice (0 to 3), the design section and wall
                ' indices, the start and end point selections and the anchor option.
                Dim Frm As New FRM_3D_GenFromPerimeterOptions(p)
                WHichIdx = Frm.SelectedVal
                Dim dsidx As Integer = Frm.DS_Index
                Dim wallidx As Integer = Frm.WallIndex
                Dim Si As Integer = Frm.CBX_StartPT.SelectedIndex
                Dim Ei As Integer = Frm.CBX_EndPT.SelectedIndex
                ' These text-to-number conversions run inside the Try below, so non-numeric form
                ' input is reported by the handler further down.
                Dim El As Double

                Dim IndexOption As Integer = Frm.CBX_AnchorGenOptions.SelectedIndex
                Dim ceilAnchors As Double
                Dim St_ As Double
                Dim tMAxSupportHeightSpecified As Double
                ' Option 0 hands the indices to the 3D wizard, then refreshes walls, supports,
                ' surfaces and the whole model in that order, as the other options do.
                If WHichIdx = 0 Then
                    Dim DSI As Integer = dsidx
                    Dim widx As Integer = wallidx
                    Dim ChangesMade As Boolean = False
                    Dim frmNewWallWizard As FRM_3Dwizard = New VALRANO.FRM_3Dwizard(DSI, widx, ChangesMade, Nothing, caddNew, returnIdxFrom, IdxTo)
                    P3.UpdateWallPerimetersInModel()
                    P3.UpdateSupportsInModel(False)
                    P3.UpdateSurfacesInModel()
                    P3.UpdateAllInModel(True)
                ElseIf WHichIdx = 1 Then
                    ' generates a new wall perimeter
                    Dim MinStage As Integer = P3.DesignSections(dsidx).GetNumberOfStages()
                    ' SelectedIndex is -1 when no stage tab is selected, so the clamp makes the
                    ' top stage 0 in that case.
                    Dim Maxstage As Integer = TBC_Stages.SelectedIndex
                    Maxstage = Math.Max(Maxstage, 0)
                    ' 
                    Dim ct As Integer = P3.WallPerimeters.Count - 1
                    ' Count before the Add is the index the new wall perimeter will occupy.
                    returnIdxFrom = ct + 1
                    Dim WP As New MOD_WallPerimeters.WallPerimeter(True, MOD_3D_Project.Project3D)
                    P3.WallPerimeters.Add(WP)
                    ' IsActive is resized to MinStage + 1 entries, keeping existing values, before
                    ' SetFromPerimeter fills the wall perimeter.
                    ReDim Preserve P3.WallPerimeters(returnIdxFrom).IsActive(MinStage)
                    P3.WallPerimeters(returnIdxFrom).SetFromPerimeter(P3.Perimeters3D(caddNew), caddNew, dsidx, wallidx, MinStage, Maxstage, P3)

                    P3.UpdateWallPerimetersInModel()
                    P3.UpdateSupportsInModel(False)
                    P3.UpdateSurfacesInModel()
                    P3.UpdateAllInModel(True)
                ElseIf WHichIdx = 2 Then
                    ' generates a new surface
                    Dim d1 = P3.Surfaces3D.Count - 1
                    d1 = d1 + 1
                    Dim DS As New MOD_Surfaces3D.Surface3D
                    DS.UsePerimeter = True
                    DS.iPER = caddNew
                    DS = DS.SetDefault_ExcavationSurface(P3.NODES_VAR, P3.DesignSections(dsidx), P3.NODES, P3.Perimeters3D(caddNew), caddNew, 1)
                    ' d1 equals the count before the Add, so with 2 surfaces the new one is named
                    ' "Excavation surface 3".
                    DS.Name = "Excavation surface " & (d1 + 1)
                    P3.Surfaces3D.Add(DS)
                    P3.UpdateWallPerimetersInModel()
                    P3.UpdateSupportsInModel(False)
                    P3.UpdateSurfacesInModel()
                    P3.UpdateAllInModel(True)
                ElseIf WHichIdx = 3 Then

                    ' Option 3 builds a wall perimeter, its wall items, an excavation surface and
                    ' anchor levels in one pass.
                    Try
                        El = Frm.TXT_ELexc.Text
                        ceilAnchors = Frm.TXT_CantileverMax.Text
                        St_ = Frm.TXT_DSTEP.Text
                        tMAxSupportHeightSpecified = Frm.TXT_SupportVert.Text
                        Dim MinStage As Integer = P3.DesignSections(dsidx).GetNumberOfStages()
                        Dim Maxstage As Integer = TBC_Stages.SelectedIndex
                        Maxstage = Math.Max(Maxstage, 0)
                        Dim ct As Integer = P3.WallPerimeters.Count - 1
                        ' WALL is the wall section named by the first entry of the design
                        ' section's MyWallIndex, and it is passed to the wall-item generator.
                        Dim WALL = P3.WallSections(P3.DesignSections(dsidx).MyWallIndex(0))
                        returnIdxFrom = ct + 1
                        Dim WP As New MOD_WallPerimeters.WallPerimeter(True, P3)
                        P3.WallPerimeters.Add(WP)
                        ReDim Preserve P3.WallPerimeters(returnIdxFrom).IsActive(MinStage)
                        ' Unlike option 1, this call also passes the start and end point
                        ' selections from the form's combo boxes.
                        P3.WallPerimeters(returnIdxFrom).SetFromPerimeter(P3.Perimeters3D(caddNew), caddNew, dsidx, wallidx, MinStage, Maxstage, P3, Si, Ei)
                        'SET default 
                        Mod_Math.ArraySetVal(P3.WallPerimeters(returnIdxFrom).IsActive, -1)
                        ' The project is reinitialised and the wall sections refreshed with the
                        ' new wall perimeter in place, before wall items are generated for it.
                        P3.InitializeFromProject()
                        P3.UpdateWallSectionsInModel()
                        ' DO support STUFF
                        Project3D_Utilities.WallPerimeterWiz.GenerateWallItemsForWallPerimeter(P3.WallPerimeters(returnIdxFrom), P3, WALL)
                        P3.UpdateWallPerimetersInModel()
                        ' Elevations are fitted to topo after the items exist, and the model is
                        ' refreshed again so it carries the adjusted values.
                        MOD_3D_Project.Project3D_Deep.AdjustWallPerimeterElevationsForTopo(P3.WallPerimeters(returnIdxFrom), P3)
                        P3.UpdateWallPerimetersInModel()
                        Dim DX = P3.WallPerimeters(returnIdxFrom).SEGS(0).GetSegmentDx(P3)
                        P3.DxLinkWrap.UpdateFromProject(P3)

                        ' surface object  
                        Dim s5 = P3.Surfaces3D.Count - 1
                        ' s5 is the index the new surface will have after the Add, so
                        ' P3.Surfaces3D(s5) in the anchor call refers to it.
                        s5 = s5 + 1
                        Dim DS As New MOD_Surfaces3D.Surface3D
                        DS.UsePerimeter = True
                        DS.iPER = caddNew
                        DS = DS.SetDefault_ExcavationSurface(P3.NODES_VAR, P3.DesignSections(dsidx), P3.NODES, P3.Perimeters3D(caddNew), caddNew, 1)
                        DS.Name = "Excavation surface " & (s5 + 1)
                        ' Zuser is grown to two entries, and the second holds the excavation
                        ' elevation typed in the form.
                        ReDim Preserve DS.Zuser(1)
                        DS.Zuser(1) = El

                        P3.Surfaces3D.Add(DS)
                        ' do anchors
                        Dim s_EXCAV_ELinc = St_
                        Dim s_EXCAV_LevelOffset = ceilAnchors
                        Dim T_MAXSupportHeightSpecified = tMAxSupportHeightSpecified
                        ' The level offset comes from the cantilever field, the maximum support
                        ' height from the support field, and the elevation step from the step
                        ' field.
                        Mod_3D_Wizard.WizardDeepEX3D.GenerateLevelsAnchorsTopoWallPerimeter(s_EXCAV_LevelOffset, T_MAXSupportHeightSpecified, s_EXCAV_ELinc, P3.WallPerimeters(returnIdxFrom), P3.Surfaces3D(s5), P3, IndexOption, returnIdxFrom)
                        Dim DX1 = P3.WallPerimeters(returnIdxFrom).SEGS(0).GetSegmentDx(P3)
                        P3.UpdateSupportsInModel(False)
                        P3.RESET_3D_LEVELS()

                    Catch ex As Exception
                        ' Any failure in the block, including a non-numeric field, lands here.
                        ' Objects added before the failure stay in the project.
                        MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error generation")
                    End Try

                    ' Only option 3 selects the last design section tab and invalidates the parent
                    ' form.
                    UpdateSelectLastDesignSectionTab = P3.DesignSections.GetUpperBound(0)
                    Me.ParentForm.Invalidate()
                End If
            End If
        End If
        ' Every path reaches this point except the cancelled selection above.
        Me.UpdateDrawing()
        ClickIs = 0
    End Sub
    ''' <summary>
    ''' Appends the drawn polyline to wall perimeter 0 as one segment per pair of consecutive
    ''' points. The segments inherit design section settings from the perimeter's last existing
    ''' segment.
    ''' </summary>
    Private Sub Handle_WallSegment3DdrawCompleted(ByRef s As ModBorings.SurfaceLine, ByRef P3 As Project3D_Deep, Optional AskWhatIsNext As Boolean = True)
        Dim p As New MOD_Perimeters3D.Perimeter3D
        p.Name = "Perimeter3D" & P3.Perimeters3D.Count + 1
        ' Unlike the perimeter handler, the elevation tolerance here is 0.
        Project3D_Utilities.Perimeters.GeneratePerimeterAndNodesFromDpoints(p, P3.NODES, s.PT, 0, True, 0)
        Dim idx As Integer

        Dim PerimeterIdx = 0
        Dim s1 = "Would you like to edit the points in this wall segment?"

        Dim r As MsgBoxResult = MsgBox(s1, MsgBoxStyle.YesNo, MyProgName & ":  What's next?")
        Dim F3dw As FRM_3DPerimeterWiz
        If r = MsgBoxResult.Yes Then F3dw = New FRM_3DPerimeterWiz(p, True)

        ' wall segments are added to the current perimeter 
        Dim c1 = P3.WallPerimeters(PerimeterIdx).SEGS.Count - 1
        ' c1 is the last segment index before anything is added, or -1 if there is none. A single
        ' point has upper bound 0 and adds nothing.
        If p.N1.GetUpperBound(0) > 0 Then
            ' copy points to the project
            For i = 1 To p.N1.GetUpperBound(0)
                ' Names continue after the existing segments: with 3 segments (c1 = 2) and 3 drawn
                ' points, the new ones are WS_4 and WS_5.
                P3.WallPerimeters(PerimeterIdx).AddNewSegment()
                idx = P3.WallPerimeters(PerimeterIdx).SEGS.Count - 1
                With P3.WallPerimeters(PerimeterIdx).SEGS(idx)
                    .Name = "WS_" & (c1 + 1 + i)
                    ' Each segment joins point i - 1 to point i, so n points give n - 1 segments.
                    .N1 = p.N1(i - 1)
                    .N2 = p.N1(i)
                    .DSindex = 0
                    .WallIndex = 0
                    ' When earlier segments exist, their last one supplies the design section and
                    ' wall, and the new segment is marked as using a custom design section.
                    If c1 >= 0 Then
                        .DSindex = P3.WallPerimeters(PerimeterIdx).SEGS(c1).DSindex
                        .WallIndex = P3.WallPerimeters(PerimeterIdx).SEGS(c1).WallIndex
                        .UseCustomDS = True
                    End If

                End With
            Next

            ' idx now points at the first newly added segment.
            idx = c1 + 1

            Dim FRM As FRM_3dWallSegment

            ' Only the first new segment is edited in the dialog, and the current stage tab index
            ' is passed along.
            FRM = New FRM_3dWallSegment(P3.WallPerimeters(PerimeterIdx).SEGS(idx), PerimeterIdx, idx,
                                                                TBC_Stages.SelectedIndex)
            ' If the dialog is accepted, its design section, wall and custom flag are copied to
            ' every later new segment.
            If FRM.GetVals = True Then
                For i = idx + 1 To P3.WallPerimeters(PerimeterIdx).SEGS.Count - 1
                    With P3.WallPerimeters(PerimeterIdx).SEGS(i)
                        .DSindex = P3.WallPerimeters(PerimeterIdx).SEGS(idx).DSindex
                        .WallIndex = P3.WallPerimeters(PerimeterIdx).SEGS(idx).WallIndex
                        .UseCustomDS = P3.WallPerimeters(PerimeterIdx).SEGS(idx).UseCustomDS
                    End With
                Next
            End If
        End If
        ' the next segment starts from a fresh click, as after a perimeter
        ClickIs = 0
        UpdateDrawing()
    End Sub

    ''' <summary>
    ''' Builds a tunnel utility network from the drawn line at a user-entered elevation and adds it
    ''' to the form's Project3D if the tunnel dialog is accepted.
    ''' </summary>
    Private Sub Handle_3DTunnelDrawCompleted(ByRef s As ModBorings.SurfaceLine, Optional AskWhatIsNext As Boolean = True)
        Dim p As New MOD_UtilityLines.UtilityNetwork(True)
        p.NAME = "Tunnel " & Project3D.UtilityNetworks.Count + 1

        Dim idx As Integer = 0
        ' The default is the first ground point of design section 0, stage 0, minus 30, rounded. A
        ' ground point at 102.4 gives 72.
        Dim ElevationDefault = Math.Round(Project3D.DesignSections(0).Staging(0).S(0).SurfaceL(0).Y - 30, 0)
        Dim FRM As New FRM_GenericInput("Tunnel elevation", "Enter tunnel elevation", ElevationDefault)
        FRM.ShowDialog()
        ' An empty entry cancels: the click state is reset and the point list becomes a
        ' single-element array.
        If FRM.getValue = "" Then ClickIs = 0 : s.PT = New Dpoint(0) {} : Exit Sub
        ' The entered text is converted to Double here, so non-numeric input raises an error.
        ElevationDefault = FRM.getValue

        ' With no tunnel sections yet, a default one is created so that index 0 below exists.
        If Project3D.TunnelSections.Count = 0 Then
            Dim TS As New MOD_Tunnels.TunnelSection(True)
            TS.SetDefault(Project3D.GeneralInfo)
            Project3D.TunnelSections.Add(TS)
        End If

        p.AddFromSurfaceLine(s, ElevationDefault, Project3D.TunnelSections(idx), Project3D.GeneralInfo, Project3D.Linings)
        idx = 0
        Dim FRM1 As New FRM_Tunnel3D(p, idx)
        ' The network is added only when the tunnel dialog confirms. Either way the drawing state
        ' is cleared below.
        If FRM1.GetVals = True Then
            Project3D.UtilityNetworks.Add(p)

        End If
        ClickIs = 0
        s.PT = New Dpoint(0) {}
        Me.UpdateDrawing()

    End Sub

    ''' <summary>
    ''' Turns the temporary plan line into a new 2D design section, appended to the end of
    ''' P3.DesignSections.
    ''' </summary>
    Private Sub Handle_Draw_2D_DesignSectionComplete(ByRef P3 As Project3D_Deep)
        Dim s = "Would you like to create a new design section from this line?"
        Dim r As MsgBoxResult = MsgBox(s, MsgBoxStyle.YesNo, MyProgName & ": Warning")

        ' Declining, or a generator result of Nothing, clears the click state, hides the temporary
        ' line and resets all commands before leaving.
        If r = MsgBoxResult.No Then ClickIs = 0 : tempLineIsVisible = False : DeepCommandManager.ResetAllCommand() : Exit Sub
        Dim DSNEW As MOD_DesignSectionClass.DesignSection
        DSNEW = MOD_DesignSectionClass.DesignSection.GenerateFrom3DPlanAndSection(tempLINE, P3.WallPerimeters, P3, True)
        If DSNEW Is Nothing Then ClickIs = 0 : tempLineIsVisible = False : DeepCommandManager.ResetAllCommand() : Exit Sub

        Dim dsi = P3.DesignSections.GetUpperBound(0)
        dsi = dsi + 1
        ' The array grows by one, and the generated section is copied into the new last slot with
        ' the given set of copy flags.
        ReDim Preserve P3.DesignSections(dsi)
        DSNEW.Copy_DesignSection(P3.DesignSections(dsi), True, True, True, True, True, True, True, True, True, True, False, True, True, Project3D)
        ClickIs = 0
        tempLineIsVisible = False
        DeepCommandManager.ResetAllCommand() : Me.Refresh()


        ' The new section's index is stored so the parent form selects its tab when it next
        ' repaints.
        UpdateSelectLastDesignSectionTab = dsi
        Me.ParentForm.Invalidate()
    End Sub

    ''' <summary>
    ''' Moves buildings and items in plan by the vector of the temporary line. It can also move
    ''' project nodes and then the 2D design sections.
    ''' </summary>
    Private Sub Handle_MovePlan()
        ' The line and click state are cleared first, so they are reset even if the user declines.
        tempLineIsVisible = False
        ClickIs = 0
        Dim s = "Are you certain you wish to move all buildings and items?"
        Dim r = MsgBox(s, MsgBoxStyle.YesNo, MyProgName & ": Move Coordinates")
        If r = MsgBoxResult.No Then Exit Sub
        Try
            ' The shift runs from the first to the second point. From (10, 5) to (13, 1) it gives
            ' DX = 3, DY = -4.
            Dim DX = tempLINE.PT(1).X - tempLINE.PT(0).X
            Dim DY = tempLINE.PT(1).Y - tempLINE.PT(0).Y
            Dim M_nodes = False
            s = "Would you like to move project nodes also?"
            s = s & vbCrLf & "DX= " & Math.Round(DX, 3) & ", DY= " & Math.Round(DY, 3)
            r = MsgBox(s, MsgBoxStyle.YesNo, MyProgName & ": Move Coordinates")
            If r = MsgBoxResult.Yes Then
                M_nodes = True
            End If
            ' buildings and items
            ExtrudedStructure.MoveAllStructuresPlan(Project3D.ExtrudedStructures, DX, DY)
            ' project nodes
            If M_nodes = True Then
                ' Every project node gets the same DX and DY.
                For i = 0 To Project3D.NODES.GetUpperBound(0)
                    Mod_Math.MoveNode(Project3D.NODES(i), DX, DY)
                Next
            End If
            s = "Would you like to move the 2D design sections as well?"
            ' The design-section prompt is only offered when the nodes were moved.
            If M_nodes = True Then
                r = MsgBox(s, MsgBoxStyle.YesNo, MyProgName & ": Move Design Sections")
                If r = MsgBoxResult.Yes Then
                    For i = 0 To Project3D.DesignSections.GetUpperBound(0)
                        ' Each section's stage-0 wall Y is shifted by DY, and the section is moved
                        ' along X by DX.
                        Project3D.DesignSections(i).Staging(0).MyWall.Y += DY
                        Project3D.DesignSections(i).MoveDX(DX)
                    Next
                End If
            End If
            ' things were moved in plan, so.. a full refresh is necessary

            Me.Refresh()
        Catch ex As Exception
            ' Failures show the full exception text, and commands are still reset afterwards.
            MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Move Coordinates")
        End Try
        ' This is not reached when the user declines the first prompt.
        DeepCommandManager.ResetAllCommand()
    End Sub

    ''' <summary>
    ''' Builds an embankment alignment from the drawn line at a user-entered top elevation. A first
    ''' embankment template is created if none exists.
    ''' </summary>
    Private Sub Handle_Embankment_Alignment_Completed(ByRef s As ModBorings.SurfaceLine, Optional AskWhatIsNext As Boolean = True)
        Dim p As New MOD_UtilityLines.UtilityNetwork(True)
        p.NAME = "Embankment " & Project3D.EmbankmentLines.Count + 1
        Dim idx As Integer = 0
        ' The default height above ground is 17, or 5 when UnitSystem is above 1. It is added to
        ' the first ground point of design section 0: 100.6 + 17 = 117.6, rounded to 118.
        Dim ElevationDefault As Double = 17
        If Project3D.GeneralInfo.UnitSystem > 1 Then ElevationDefault = 5
        ElevationDefault = Math.Round(Project3D.DesignSections(0).Staging(0).S(0).SurfaceL(0).Y + ElevationDefault, 0)
        Dim FRM As New FRM_GenericInput("Embankment elevation", "Enter top embankment elevation", ElevationDefault)
        FRM.ShowDialog()
        ' An empty entry cancels and clears the drawn points, as in the tunnel handler.
        If FRM.getValue = "" Then ClickIs = 0 : s.PT = New Dpoint(0) {} : Exit Sub
        ElevationDefault = FRM.getValue

        ' The template is only added if its dialog is confirmed. Cancelling here abandons the
        ' whole embankment.
        If Project3D.EmbankmentTemplates.Count = 0 Then
            Dim ET As New MOD_EmbankmentTemplate.EmbankmentTemplate
            ET.NAME = "Embankment section"
            ET.TOP_EL = ElevationDefault
            ET.TAG = Project3D.GetNextEmbankmentTemplateTag()
            Dim FRM_ET = New FRM_EmbankmentTemplate(ET)
            If FRM_ET.GetVals = False Then ClickIs = 0 : s.PT = New Dpoint(0) {} : Exit Sub
            Project3D.EmbankmentTemplates.Add(ET)
        End If

        ' The alignment always uses template 0.
        p.AddFromSurfaceLineForEmbankment(s, ElevationDefault, Project3D.EmbankmentTemplates(idx), Project3D.GeneralInfo)
        Dim FRM1 As New FRM_Embankment3D(p)
        ' The embankment line is kept only when its dialog is accepted.
        If FRM1.GetVals = True Then
            Project3D.EmbankmentLines.Add(p)
        End If

        ClickIs = 0
        s.PT = New Dpoint(0) {}
        Me.UpdateDrawing()

    End Sub

    ''' <summary>
    ''' Without the map background it redraws the buffered plan and repaints the control. Otherwise
    ''' DrawBasicOrGMAP does the redraw.
    ''' </summary>
    Public Sub UpdateDrawing()
        If IsGMAP = False Then
            DrawPlanBuffered()
            Me.Refresh()
            Exit Sub
        End If
        DrawBasicOrGMAP()
    End Sub

End Class
