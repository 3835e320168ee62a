' Routes a double-click on the 3D plan to the editor for the item under the cursor, then refreshes
' any project data that depends on that item. The DetectionCollection carries one index list per
' item kind, and each branch uses only the first index of its list, apart from basement walls.
' When nItems is zero, the item kinds are tried in a fixed order and several branches fall
' through, so one double-click can open more than one editor. When nItems is positive, a shorter
' list is tried, and a hit on a cross section that is also on a line or embankment asks which one
' to edit. Accepted edits end with an Invalidate so the plan redraws.
Imports MOD_3D_Project
Imports MOD_3D_Project.Project3D_Alignments3D
Imports MOD_SteeletTypes
Imports VALRANO.DEEPEXlink

Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI

Imports GMap.NET.WindowsForms.Markers

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Works as a priority dispatcher: P3 is the project whose collections the detected indices
    ''' point into. Each branch checks that its list is not Nothing and not empty, opens an editor
    ''' and may leave with Exit Sub. A negative nItems matches neither arm, so nothing happens.
    ''' </summary>
    Private Sub HandleDoubleClickItemDetected(ByRef nItems As Integer, ByRef obj As DetectionCollection, ByRef P3 As Project3D_Deep)
        If nItems = 0 Then ' no items were previously detected


            ' Borings, struts, anchors, wales and nodes do not end with Exit Sub here, so later
            ' kinds are still checked after their editors close. For example, a strut and a node
            ' hit together open both editors in turn.
            If obj.valDetBorings3D.Count > 0 Then
                Dim iBor As Integer = obj.valDetBorings3D(0)
                Dim boringForm As New LayerData(iBor, nDesignSection, True, True)
                ' Accepted boring data invalidates every design section, so all of them are reset
                ' rather than only the current one.
                If boringForm.GetVals Then
                    P3.ResetALLDesignSections()
                End If
            End If
            If obj.valDETstr3D IsNot Nothing Then
                If obj.valDETstr3D.Count > 0 Then
                    Dim iobj As Integer = obj.valDETstr3D(0)
                    ' The strut editor is only constructed. None of its results are read here; the
                    ' control just redraws.
                    Dim dummy As New FRM_3DStruts(iobj, P3.Struts3D, P3)
                    Me.Invalidate()
                End If
            End If
            If obj.valDETanch3D IsNot Nothing Then
                If obj.valDETanch3D.Count > 0 Then
                    Dim iobj As Integer = obj.valDETanch3D(0)
                    Dim dummy As New FRM_3DAnchors(iobj, P3.Anchors3D)
                    Me.Invalidate()
                End If
            End If
            If obj.ValConnections IsNot Nothing Then
                If obj.ValConnections.Count > 0 Then
                    Dim iConnection As Integer = obj.ValConnections(0)
                    ' Connections are edited at the stage selected in TBC_Stages, and this branch
                    ' stops further checks.
                    Dim dummy As New FRM_SteelConnectionInstance(P3.SteelConnections(iConnection), TBC_Stages.SelectedIndex, P3)
                    Me.Invalidate()
                    Exit Sub
                End If
            End If
            If obj.valDETwales3D IsNot Nothing Then
                If obj.valDETwales3D.Count > 0 Then
                    Dim iWale As Integer = obj.valDETwales3D(0)
                    Dim myFrm As New FRM_3DWaleSegment(iWale)
                    ' When the segment editor asks for it, all hydraulic walers are rebuilt. The
                    ' WaleSegment built on the next line only serves as the instance that runs the
                    ' rebuild over P3.WaleSegments.
                    If myFrm.RegenAllHYD Then
                        Dim dummy As New MOD_Wales3D.WaleSegment(False, Nothing)
                        dummy.AutoGenerateHYDwale(P3.WaleSegments, P3)
                    End If
                    Me.Invalidate()
                End If
            End If

            If obj.valNode3D IsNot Nothing Then
                If obj.valNode3D.Count > 0 Then
                    Dim inode As Integer = obj.valNode3D(0)
                    ' The node editor is seeded with the node's current coordinates. Only an
                    ' accepted edit (GetValues) triggers the updates below.
                    Dim myFrmnd As New FRM_Node3D(P3.NODES(inode).X, P3.NODES(inode).Y, P3.NODES(inode).Z)
                    If myFrmnd.GetValues Then
                        ' A moved node leaves the frame results stale. The bracing lines, steel
                        ' connections and walers attached to the node are rebuilt or pruned in
                        ' this order before any hydraulic regeneration is offered.
                        P3.Frame3DisCalculated = False
                        Project3D_Utilities.BracingLinesForWallPerimeters.ResetBracingLines(P3.WallPerimeters, P3)

                        MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)

                        Dim dummy As New MOD_Wales3D.WaleSegment(False, Nothing)
                        dummy.RemoveInadequateItemsWalersConnectedToNode(inode, P3.WaleSegments, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Project3D)
                        ' The waler question is asked only when the coordinates actually changed
                        ' and hydraulic walers exist. Answering No leaves the walers as they are.
                        If myFrmnd.ValsChanged Then
                            If dummy.HYDwalersExist(P3.WaleSegments) Then
                                Dim msg = "Coordinates changed and hydraulic walers exist. Should we regenerate the hydraulic walers?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Hydraulic waler segment lengths") = MsgBoxResult.Yes Then
                                    'regenerate
                                    dummy.ReadjustHYDwalersAtNodeIndex(P3.WaleSegments, inode, P3)
                                Else

                                End If
                            End If
                        End If
                        ' The strut question is not gated by ValsChanged and reads
                        ' Project3D.Struts3D. It is asked whenever hydraulic struts exist after an
                        ' accepted node edit.
                        If MOD_Struts3D.Strut3DD.HYDstrutExist(Project3D.Struts3D) Then
                            Dim msg = "Coordinates changed and hydraulic struts exist. Should we regenerate the segment lengths for the hydraulic struts?"
                            If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Hydraulic strut segment lengths") = MsgBoxResult.Yes Then
                                'regenerate
                                MOD_Struts3D.Strut3DD.AutocompleteHydStruts(Project3D.Struts3D, Project3D)
                            Else

                            End If

                        End If
                        Me.Invalidate()
                    End If
                End If
            End If


            If obj.valDETwallperimeter3D IsNot Nothing Then
                If obj.valDETwallperimeter3D.Count > 0 Then
                    Dim iWallPer As Integer = obj.valDETwallperimeter3D(0)
                    ' The wall perimeter reports which of its segments was hit. A negative index
                    ' means no segment, and then no editor opens and later kinds are tried.
                    Dim iSeg As Integer = P3.WallPerimeters(obj.valDETwallperimeter3D(0)).ReturnDetectedSegmentIndex
                    If iSeg >= 0 Then
                        ' The segment editor gets the segment plus its perimeter and segment
                        ' indices and the current stage, so it can edit the segment in place.
                        Dim myFrm As New FRM_3dWallSegment(P3.WallPerimeters(obj.valDETwallperimeter3D(0)).SEGS(iSeg), obj.valDETwallperimeter3D(0), iSeg, iStage)
                        If myFrm.GetVals Then
                            P3.Frame3DisCalculated = False
                            Me.Invalidate()
                            Exit Sub
                        End If
                    End If
                End If
            End If

            If obj.valDS IsNot Nothing Then
                If obj.valDS.Count > 0 Then
                    ' A design section hit opens no editor here. The index is stored for the
                    ' parent form and the parent is invalidated, which ends the dispatch.
                    UpdateSelectLastDesignSectionTab = obj.valDS(0)
                    Me.ParentForm.Invalidate()
                    Exit Sub
                End If
            End If
            If obj.valUtils IsNot Nothing Then
                If obj.valUtils.Count > 0 Then
                    Dim myUtilityNetwork As UtilityNetwork = P3.UtilityNetworks(obj.valUtils(0))
                    ' The line of the utility network under the cursor is looked up from MouseCur.
                    ' If none is found, item 0 is passed to the editor.
                    Dim tmpList As List(Of Integer) = myUtilityNetwork.DetectedItemLineList(MouseCur.X, MouseCur.Y)
                    Dim iUtilItem As Integer = 0
                    If tmpList IsNot Nothing Then
                        If tmpList.Count > 0 Then iUtilItem = tmpList(0)
                    End If
                    Dim myFrm As New FRM_Tunnel3D(P3.UtilityNetworks(obj.valUtils(0)), iUtilItem)
                    If myFrm.GetVals Then
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If
            ' A station is edited in its own editor; it lies on its line, so it is tried first.
            If obj.valSubStations IsNot Nothing AndAlso obj.valSubStations.Count > 0 Then
                ' Index1 selects the subway line and Index2 the station on it.
                Dim myFrm As New FRM_SubwayStationEditor(P3.SubwayLines(obj.valSubStations(0).Index1).Stations(obj.valSubStations(0).Index2))
                Me.Invalidate()
                Exit Sub
            End If
            If obj.valSubwayLines IsNot Nothing Then
                If obj.valSubwayLines.Count > 0 Then
                    Dim myFrm As New FRM_SubwayLineEditor(P3.SubwayLines(obj.valSubwayLines(0)))
                    ' The line editor reports what to regenerate. Geotechnical sections along the
                    ' line come first, then the 3D items.
                    If myFrm.RegenGeoSec Then
                        MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(P3.SubwayLines(obj.valSubwayLines(0)), 0.0, 0, P3)
                    End If

                    If myFrm.Gen3D Then
                        ' A new structure station is added first, and its ID ties the generated 3D
                        ' items to it.
                        Dim bIDstruct As Integer = P3.AddStructureStation()
                        MOD_3D_Wizard.WizardDeepEX3D.Generate3DItemsFromSubwayLine(P3.SubwayLines(obj.valSubwayLines(0)), P3, bIDstruct, False)
                        ' Stage tabs are updated only after the items exist.
                        UpdateTBCStages()
                    End If
                    Me.Invalidate()
                    Me.ParentForm.Invalidate()
                    Exit Sub
                End If
            End If
            If obj.valUtilityLines IsNot Nothing Then
                If obj.valUtilityLines.Count > 0 Then
                    ' Utility lines reuse the subway line editor and generators.
                    Dim myFrm As New FRM_SubwayLineEditor(P3.UtilityLines(obj.valUtilityLines(0)))
                    If myFrm.RegenGeoSec Then
                        MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(P3.UtilityLines(obj.valUtilityLines(0)), 0.0, 0, P3)
                    End If

                    If myFrm.Gen3D Then
                        ' No structure station is added for utility lines; False is passed where
                        ' the subway branch passes the new station ID.
                        MOD_3D_Wizard.WizardDeepEX3D.Generate3DItemsFromSubwayLine(P3.UtilityLines(obj.valUtilityLines(0)), P3, False, False)
                        UpdateTBCStages()
                    End If
                    Me.Invalidate()
                    Me.ParentForm.Invalidate()
                    Exit Sub
                End If
            End If


            If obj.valEXTbuildings IsNot Nothing Then
                ' Extruded structures are not editable while they are hidden.
                If Project3D.HideExtrudedStructures = False Then
                    If obj.valEXTbuildings.Count > 0 Then
                        Dim myFrm As New FRM_ExtrudedStructure(P3.ExtrudedStructures(obj.valEXTbuildings(0)), obj.valEXTbuildings(0))
                        If myFrm.GetVals Then
                            Me.Invalidate()
                            Me.ParentForm.Invalidate()
                            Exit Sub
                        End If
                    End If
                End If
            End If
            If obj.valEmbank IsNot Nothing Then
                If obj.valEmbank.Count > 0 Then
                    ' Embankments are the last kind tried, so this editor opens only if no branch
                    ' above ended the dispatch.
                    Dim embankmentForm As New FRM_Embankment3D(P3.EmbankmentLines(obj.valEmbank(0)))
                    If embankmentForm.GetVals Then
                        Me.Invalidate()
                    Else
                    End If
                Else
                End If
            Else
            End If
        Else 'search for non-crosssection items
            If nItems > 0 Then
                ' With items already detected, nodes take priority. Exit Sub follows even when the
                ' edit is cancelled, so no other kind is tried.
                If obj.valNode3D IsNot Nothing Then
                    If obj.valNode3D.Count > 0 Then
                        Dim inode As Integer = obj.valNode3D(0)
                        Dim myFrmnd As New FRM_Node3D(P3.NODES(inode).X, P3.NODES(inode).Y, P3.NODES(inode).Z)
                        If myFrmnd.GetValues Then
                            P3.Frame3DisCalculated = False
                            ' Unlike the other branch, steel connections are not regenerated here,
                            ' and the waler question does not depend on ValsChanged.
                            Project3D_Utilities.BracingLinesForWallPerimeters.ResetBracingLines(P3.WallPerimeters, P3)
                            Dim dummy As New MOD_Wales3D.WaleSegment(False, Nothing)
                            dummy.RemoveInadequateItemsWalersConnectedToNode(inode, P3.WaleSegments, False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Project3D)
                            If dummy.HYDwalersExist(P3.WaleSegments) Then
                                Dim msg = "Coordinates changed and hydraulic walers exist. Should we regenerate the hydraulic walers?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Hydraulic waler segment lengths") = MsgBoxResult.Yes Then
                                    'regenerate

                                    dummy.ReadjustHYDwalersAtNodeIndex(P3.WaleSegments, inode, P3)


                                Else

                                End If

                            End If
                            Me.Invalidate()
                        End If
                        Exit Sub
                    End If
                End If
                ' Connections and then struts come next. Each one ends the dispatch.
                If obj.ValConnections IsNot Nothing Then
                    If obj.ValConnections.Count > 0 Then
                        Dim iConnection As Integer = obj.ValConnections(0)
                        Dim dummy As New FRM_SteelConnectionInstance(P3.SteelConnections(iConnection), TBC_Stages.SelectedIndex, P3)
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If

                If obj.valDETstr3D IsNot Nothing Then
                    If obj.valDETstr3D.Count > 0 Then
                        Dim iobj As Integer = obj.valDETstr3D(0)
                        Dim dummy As New FRM_3DStruts(iobj, P3.Struts3D, P3)
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
                ' A cross-section hit alone opens nothing here. Only when it coincides with a
                ' subway line, an embankment or a utility line, checked in that order, is the user
                ' asked which to edit. Otherwise control goes on to basement walls.
                If obj.valCrossSec IsNot Nothing Then
                    If obj.valCrossSec.Count > 0 Then
                        If obj.valSubwayLines IsNot Nothing Then
                            If obj.valSubwayLines.Count > 0 Then
                                Dim msg = "Would you like to edit the cross section (YES), or the subway alignment (NO)?"
                                Dim result = MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Select item")
                                Select Case result
                                    ' MsgBox returns a MsgBoxResult. Its Yes and No values equal
                                    ' those of DialogResult, so these cases match.
                                    Case Windows.Forms.DialogResult.Yes
                                        ' AddCrossSectionTab is late-bound through CObj. The
                                        ' parent form must expose it, or the call fails at run
                                        ' time.
                                        CObj(Me.ParentForm).AddCrossSectionTab(obj.valCrossSec(0))
                                        Me.Invalidate()
                                    Case Windows.Forms.DialogResult.No
                                        Dim myFrm As New FRM_SubwayLineEditor(P3.SubwayLines(obj.valSubwayLines(0)))
                                        If myFrm.RegenGeoSec Then
                                            MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(P3.SubwayLines(obj.valSubwayLines(0)), 0.0, 0, P3)
                                        End If

                                        If myFrm.Gen3D Then
                                            ' Same regeneration order as the single-click subway
                                            ' branch: geotechnical sections, then a new structure
                                            ' station and its 3D items, then the stage tabs.
                                            Dim bIDstruct As Integer = P3.AddStructureStation()
                                            MOD_3D_Wizard.WizardDeepEX3D.Generate3DItemsFromSubwayLine(P3.SubwayLines(obj.valSubwayLines(0)), P3, bIDstruct, False)
                                            UpdateTBCStages()
                                        End If
                                        Me.Invalidate()
                                        Me.ParentForm.Invalidate()
                                End Select
                                Exit Sub
                            End If
                        End If
                        If obj.valEmbank IsNot Nothing Then
                            If obj.valEmbank.Count > 0 Then
                                Dim msg = "Would you like to edit the cross section (YES), or the embankment (NO)?"
                                Dim result = MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Select item")
                                Select Case result
                                    Case Windows.Forms.DialogResult.Yes
                                        CObj(Me.ParentForm).AddCrossSectionTab(obj.valCrossSec(0))
                                        Me.Invalidate()
                                    Case Windows.Forms.DialogResult.No
                                        ' The embankment editor's result is not read here. Both
                                        ' views are simply redrawn.
                                        Dim myFrm As New FRM_Embankment3D(P3.EmbankmentLines(obj.valEmbank(0)))
                                        Me.Invalidate()
                                        Me.ParentForm.Invalidate()
                                End Select
                                Exit Sub
                            End If
                        End If

                        If obj.valUtilityLines IsNot Nothing Then
                            If obj.valUtilityLines.Count > 0 Then
                                Dim msg = "Would you like to edit the cross section (YES), or the utility (NO)?"
                                Dim result = MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Select item")
                                Select Case result
                                    Case Windows.Forms.DialogResult.Yes
                                        CObj(Me.ParentForm).AddCrossSectionTab(obj.valCrossSec(0))
                                        Me.Invalidate()
                                    Case Windows.Forms.DialogResult.No
                                        ' Same flow as the subway branch, but without adding a
                                        ' structure station.
                                        Dim myFrm As New FRM_SubwayLineEditor(P3.UtilityLines(obj.valUtilityLines(0)))
                                        If myFrm.RegenGeoSec Then
                                            MOD_3D_Wizard.WizardDeepEX3D.GenerateGeotechSectionsAlongSubwayLine(P3.UtilityLines(obj.valUtilityLines(0)), 0.0, 0, P3)
                                        End If

                                        If myFrm.Gen3D Then
                                            MOD_3D_Wizard.WizardDeepEX3D.Generate3DItemsFromSubwayLine(P3.UtilityLines(obj.valUtilityLines(0)), P3, False, False)
                                            UpdateTBCStages()
                                        End If
                                        Me.Invalidate()
                                        Me.ParentForm.Invalidate()
                                End Select
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                'D: basement walls
                If obj.valBasementWalls IsNot Nothing Then
                    ' A single basement wall opens directly. Several overlapping walls go through
                    ' a picker first.
                    If obj.valBasementWalls.Count > 0 Then
                        If obj.valBasementWalls.Count = 1 Then
                            Dim myFrm As New FRM_BasementWall(P3.BasementWalls(obj.valBasementWalls(0)), P3)
                            Me.Invalidate()
                        Else
                            ' wallPicker.val indexes obj.valBasementWalls directly, so
                            ' ReturnListOfItems must list the walls in the same order. A negative
                            ' value means nothing was picked.
                            Dim lst As List(Of String) = MOD_BasementWall.BasementWall.ReturnListOfItems(P3.BasementWalls, obj.valBasementWalls)
                            ' The picker starts with entry 0 preselected.
                            Dim wallPicker As New FRM_SelectFromList(lst, 0)
                            If wallPicker.val >= 0 Then
                                ' The picker index maps back through obj.valBasementWalls to the
                                ' wall's index in P3.BasementWalls.
                                Dim iVal As Integer = obj.valBasementWalls(wallPicker.val)
                                Dim myFrm As New FRM_BasementWall(P3.BasementWalls(iVal), P3)
                                Me.Invalidate()
                            Else
                            End If
                        End If
                    Else
                    End If
                Else
                End If
            Else

            End If
        End If
    End Sub
End Class
