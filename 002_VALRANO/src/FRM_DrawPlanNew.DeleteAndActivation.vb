' Handles the delete and per-stage activation commands for items picked in a stage-based plan view
' of a 3D project, plus related optimisation and calculation-report commands. Each routine first
' calls the project's UpdateDetectedItems to fill a DetectionCollection with the picked items for
' a stage. It then acts on the first index in each category list. Deleting asks for a Yes/No
' confirmation per item and removes the item from the matching project list. Activation writes
' makeActive into per-stage IsActive arrays or passes a stage range to the item's own methods, and
' the button handlers choose the stage and the direction code. Every activation call that finds a
' pick, and every confirmed strut or anchor deletion, clears Frame3DisCalculated; the optimisation
' and calculation-report commands test it before doing any work.
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports TopoMarkMapProjections
Imports GMap.NET.MapProviders
Imports dxSectionTriangulator.TriangleNet.Rendering.GDI
Imports TriangleNet
Imports netDxf.Entities
Imports Newtonsoft.Json
Imports TriangleNet.Rendering
Imports Elegant.Ui

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Deletes what lies under MouseCur at stage MyN. The return value of UpdateDetectedItems picks
    ''' the branch: 0 leads to the structural and layout categories, a positive value leads to steel
    ''' connections, and a negative value deletes nothing. Only the first index of each category
    ''' list is used, so overlapping picks of one type need repeated presses.
    ''' </summary>
    Private Sub Handle_Delete_Pressed(ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
        Dim myD As DetectionCollection
        Dim N As Integer = -1
        Dim ItemTxt As String
        Dim selectedItemChanged As Boolean
        ' myD is filled through this call. ItemTxt also comes back from it and names the picked
        ' item in the prompts for struts, anchors, wales, wall perimeters and connections.
        N = P3.UpdateDetectedItems(MyN, Me.myG, Me.MouseCur, myD, selectedItemChanged, ItemTxt, False)

        If N = 0 Then
            Dim ItemText As String = "Are you sure you would like to delete: "
            'struts
            If myD.valDETstr3D.Count > 0 Then
                N = myD.valDETstr3D(0)
                If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                    ' Clearing Frame3DisCalculated marks the 3D frame results as stale, so the
                    ' optimisation and calculation-report commands below do nothing while it stays
                    ' False.
                    P3.Frame3DisCalculated = False
                    MOD_Struts3D.Delete_Strut3D(P3.Struts3D, N, True, P3, True)
                End If
                ' Repaints whether or not the user confirmed. The strut, anchor and wale blocks do
                ' not exit, so one press can prompt for several of these categories in turn.
                Me.Invalidate()
            End If
            'anch
            If myD.valDETanch3D.Count > 0 Then
                N = myD.valDETanch3D(0)
                If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                    P3.Frame3DisCalculated = False
                    MOD_Anchors3D.Delete_Anchor3D(P3.Anchors3D, N)

                End If
                Me.Invalidate()
            End If
            'wales
            If myD.valDETwales3D.Count > 0 Then
                N = myD.valDETwales3D(0)
                If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                    ' Anchors and struts attached to wale N are removed first, while the wale
                    ' still sits at index N and can be looked up.
                    P3.WaleSegments(N).DeleteItemsConnectedToWaleIndex(N, P3.Anchors3D, P3.Struts3D, True, P3)
                    ' This temporary segment serves only to reach Delete_WaleSegment3D, which is
                    ' given the project's list and the index N.
                    Dim mywallseg As MOD_Wales3D.WaleSegment = New MOD_Wales3D.WaleSegment(False, Nothing)
                    mywallseg.Delete_WaleSegment3D(P3.WaleSegments, N, True, P3)

                End If
                Me.Invalidate()
            End If
            If myD.valDETwallperimeter3D.Count > 0 Then
                N = myD.valDETwallperimeter3D(0)
                If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                    ' A wall perimeter is not removed whole. Only the segment it reports as
                    ' detected is removed, and a negative index leaves the perimeter untouched.
                    Dim SegmentIndex As Integer = P3.WallPerimeters(N).ReturnDetectedSegmentIndex()
                    If SegmentIndex >= 0 Then
                        P3.WallPerimeters(N).RemoveSegment3D(SegmentIndex, N, P3)
                    End If

                End If
            End If


            If myD.valNode3D.Count > 0 Then
                N = myD.valNode3D(0)

                Me.Invalidate()
            End If
            ' From here on, each category first checks its list for Nothing, and a confirmed
            ' deletion ends the method with Exit Sub, so at most one of the following items is
            ' removed per press. Each prompt is rebuilt from the item's own name instead of the
            ' ItemTxt returned by detection.
            If Not myD.valUtils Is Nothing Then
                If myD.valUtils.Count > 0 Then
                    ItemTxt = "Tunnel " & P3.UtilityNetworks(myD.valUtils(0)).NAME
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.UtilityNetworks.RemoveAt(myD.valUtils(0))
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If

            If Not myD.valEXTbuildings Is Nothing Then
                ' Extruded structures can be deleted only while they are shown. When
                ' HideExtrudedStructures is set, a pick of one is ignored here.
                If Not Project3D.HideExtrudedStructures Then

                    If myD.valEXTbuildings.Count > 0 Then
                        ItemTxt = "Extruded structure:" & Project3D.ExtrudedStructures(myD.valEXTbuildings(0)).Name
                        If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                            P3.ExtrudedStructures.RemoveAt(myD.valEXTbuildings(0))
                            Me.Invalidate()
                            Exit Sub
                        End If
                    End If
                End If
            End If

            If Not myD.valEmbank Is Nothing Then
                If myD.valEmbank.Count > 0 Then
                    ItemTxt = "Embankment " & P3.EmbankmentLines(myD.valEmbank(0)).NAME
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.EmbankmentLines.RemoveAt(myD.valEmbank(0))
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If

            If Not myD.valSubStations Is Nothing Then
                If myD.valSubStations.Count > 0 Then
                    ' Stations are addressed by a pair: Index1 selects the subway line and Index2
                    ' the station within that line's Stations list.
                    Dim ln1 As Integer = myD.valSubStations(0).Index1
                    Dim ln2 As Integer = myD.valSubStations(0).Index2
                    ItemTxt = "Station " & P3.SubwayLines(ln1).Stations(ln2).Name
                    ' The lock belongs to the subway line. A station on a locked line is refused
                    ' with an OK-only message, and the method exits before asking, which also
                    ' skips every later category.
                    If P3.SubwayLines(ln1).IsLocked Then
                        MsgBox(ItemTxt & " cannot be deleted because it is locked", MsgBoxStyle.OkOnly, MyProgName + ":  Item locked?")
                        Exit Sub
                    End If
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.SubwayLines(ln1).Stations.RemoveAt(ln2)
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If

            If Not myD.valSubwayLines Is Nothing Then
                If myD.valSubwayLines.Count > 0 Then
                    Dim ln As Integer = myD.valSubwayLines(0)
                    ItemTxt = "Line " & P3.SubwayLines(ln).Name
                    ' A locked line is refused before the prompt, and the Exit Sub means utility
                    ' lines and geosections in the same pick are not offered.
                    If P3.SubwayLines(ln).IsLocked Then
                        MsgBox(ItemTxt & " cannot be deleted because it is locked", MsgBoxStyle.OkOnly, MyProgName + ":  Item locked?")
                        Exit Sub
                    End If
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.SubwayLines.RemoveAt(ln)
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If

            If Not myD.valUtilityLines Is Nothing Then
                If myD.valUtilityLines.Count > 0 Then
                    ItemTxt = "Utility " & P3.UtilityLines(myD.valUtilityLines(0)).Name
                    If P3.UtilityLines(myD.valUtilityLines(0)).IsLocked Then
                        MsgBox(ItemTxt & " cannot be deleted because it is locked", MsgBoxStyle.OkOnly, MyProgName + ":  Item locked?")
                        Exit Sub
                    End If
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.UtilityLines.RemoveAt(myD.valUtilityLines(0))
                        Me.Invalidate()
                        Exit Sub
                    End If
                End If
            End If
            ' Unlike the categories above, answering No here exits and answering Yes falls
            ' through. Because this is the last check in the branch, both paths end the method.
            If Not myD.valCrossSec Is Nothing Then
                If myD.valCrossSec.Count > 0 Then
                    ItemTxt = "GeoSection " & P3.GeoSections(myD.valCrossSec(0)).Name
                    If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                        P3.GeoSections.RemoveAt(myD.valCrossSec(0))

                        Me.Invalidate()
                    Else
                        Exit Sub
                    End If
                End If
            End If
        ElseIf N > 0 Then
            Dim ItemText As String = "Are you sure you would like to delete: "
            ' Only steel connections are handled for a positive N, and the prompt uses ItemTxt
            ' from detection. ValConnections and valConnections name the same member because
            ' Visual Basic ignores case.
            If myD.ValConnections.Count > 0 Then
                N = myD.ValConnections(0)

                If MsgBox(ItemText & ItemTxt, MsgBoxStyle.YesNo, MyProgName + ":  Delete item?") = MsgBoxResult.Yes Then
                    P3.SteelConnections.RemoveAt(N)

                End If
                ' The connection is removed only on Yes, but the view is repainted either way.
                Me.Invalidate()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Sets the picked items active (makeActive True) or inactive over a stage range built from MyN and
    ''' DIR. DIR -1 covers stage 0 to MyN, 0 covers only MyN, 1 covers MyN to the last stage, and 2
    ''' covers every stage. Picking always uses the selected tab, so MyN can differ from the stage
    ''' the item was picked in.
    ''' </summary>
    Private Sub Handle_Activate_Deactivate(ByRef MyN As Integer, ByRef DIR As Integer, ByRef makeActive As Boolean, ByRef P3 As Project3D_Deep)

        Dim myD As DetectionCollection = New DetectionCollection
        Dim N As Integer = -1
        Dim ItemTxt As String
        Dim selectedItemChanged As Boolean
        ' Detection uses the selected tab and the stored MouseCurSelected point, not MyN and
        ' MouseCur. The pick therefore does not depend on the stage range being written.
        N = P3.UpdateDetectedItems(Me.TBC_Stages.SelectedIndex, Me.myG, Me.MouseCurSelected, myD, selectedItemChanged, ItemTxt, False)

        If N >= 0 Then
            ' Any non-negative detection marks the frame as stale before anything is changed, even
            ' when no category below matches.
            P3.Frame3DisCalculated = False
            Dim Istage As New Integer
            'struts
            Dim firstStage As Integer = MyN
            ' firstStage and lastStage start at MyN and change only in the DIR cases, so DIR 0 keeps both
            ' at MyN for every item type.
            Dim lastStage As Integer = MyN
            If Not myD.valDETstr3D Is Nothing Then
                If myD.valDETstr3D.Count > 0 Then
                    N = myD.valDETstr3D(0)
                    Select Case DIR
                        Case -1
                            firstStage = 0
                        Case 0

                        Case 1
                            ' Struts are read and written through Project3D rather than P3. The
                            ' click handlers in this file pass Project3D as P3, so both refer to
                            ' the same project in those calls.
                            lastStage = Project3D.Struts3D(myD.valDETstr3D(0)).IsActive.GetUpperBound(0)
                        Case 2
                            firstStage = 0
                            lastStage = Project3D.Struts3D(myD.valDETstr3D(0)).IsActive.GetUpperBound(0)
                    End Select


                    For i = firstStage To lastStage
                        ' Clamping to the upper bound of IsActive lets the range run past the
                        ' array. With an upper bound of 3 and MyN 5, DIR 0 writes IsActive(3), and
                        ' DIR -1 visits i from 0 to 5 and writes indexes 0, 1, 2, 3, 3, 3.
                        Istage = Math.Min(i, Project3D.Struts3D(myD.valDETstr3D(0)).IsActive.GetUpperBound(0))

                        Project3D.Struts3D(myD.valDETstr3D(0)).IsActive(Istage) = makeActive
                    Next
                    Me.Invalidate()
                End If
            End If
            'anch
            If Not myD.valDETanch3D Is Nothing Then
                If myD.valDETanch3D.Count > 0 Then
                    N = myD.valDETanch3D(0)
                    ' firstStage and lastStage are shared by all categories. Each case below sets
                    ' them again from the anchor's own array, so a strut's upper bound left from
                    ' the block above is replaced for DIR 1 and 2.
                    Select Case DIR
                        Case -1
                            firstStage = 0
                        Case 0

                        Case 1
                            lastStage = P3.Anchors3D(myD.valDETanch3D(0)).IsActive.GetUpperBound(0)
                        Case 2
                            firstStage = 0
                            lastStage = P3.Anchors3D(myD.valDETanch3D(0)).IsActive.GetUpperBound(0)
                    End Select


                    For i = firstStage To lastStage
                        Istage = Math.Min(i, P3.Anchors3D(myD.valDETanch3D(0)).IsActive.GetUpperBound(0))
                        P3.Anchors3D(myD.valDETanch3D(0)).IsActive(Istage) = makeActive
                    Next
                    Me.Invalidate()
                End If
            End If
            'wales
            If Not myD.valDETwales3D Is Nothing Then
                If myD.valDETwales3D.Count > 0 Then
                    N = myD.valDETwales3D(0)
                    Select Case DIR
                        Case -1
                            firstStage = 0
                        Case 0

                        Case 1
                            lastStage = P3.WaleSegments(myD.valDETwales3D(0)).IsActive.GetUpperBound(0)
                        Case 2
                            firstStage = 0
                            lastStage = P3.WaleSegments(myD.valDETwales3D(0)).IsActive.GetUpperBound(0)
                    End Select


                    For i = firstStage To lastStage
                        Istage = Math.Min(i, P3.WaleSegments(myD.valDETwales3D(0)).IsActive.GetUpperBound(0))
                        P3.WaleSegments(myD.valDETwales3D(0)).IsActive(Istage) = makeActive
                    Next
                    Me.Invalidate()
                End If
            End If

            If Not myD.valUtils Is Nothing Then
                If myD.valUtils.Count > 0 Then
                    Dim myUtil As Integer = myD.valUtils(0)
                    Select Case DIR
                        Case -1
                            firstStage = 0
                        Case 0

                        Case 1
                            ' Utility networks and embankments use the last stage tab as the end
                            ' of the range for DIR 1 and 2. The whole range is handed to
                            ' ActivateFromStage or DeactivateFromStage rather than written here.
                            lastStage = Me.TBC_Stages.TabCount - 1
                        Case 2
                            firstStage = 0
                            lastStage = Me.TBC_Stages.TabCount - 1
                    End Select
                    If makeActive Then
                        P3.UtilityNetworks(myUtil).ActivateFromStage(firstStage, lastStage)
                    Else
                        P3.UtilityNetworks(myUtil).DeactivateFromStage(firstStage, lastStage)
                    End If
                End If
            End If

            If Not myD.valEmbank Is Nothing Then
                If myD.valEmbank.Count > 0 Then
                    Dim myE As Integer = myD.valEmbank(0)
                    Select Case DIR
                        Case -1
                            firstStage = 0
                        Case 0

                        Case 1
                            lastStage = Me.TBC_Stages.TabCount - 1
                        Case 2
                            firstStage = 0
                            lastStage = Me.TBC_Stages.TabCount - 1
                    End Select
                    If makeActive Then
                        P3.EmbankmentLines(myE).ActivateFromStage(firstStage, lastStage)
                    Else
                        P3.EmbankmentLines(myE).DeactivateFromStage(firstStage, lastStage)
                    End If
                End If
            End If

            If Not myD.valEXTbuildings Is Nothing Then
                If Not Project3D.HideExtrudedStructures Then
                    If myD.valEXTbuildings.Count > 0 Then
                        Dim myE As Integer = myD.valEXTbuildings(0)
                        If makeActive Then
                            ' Deactivate holds a single stage index, not a per-stage array.
                            ' Activating pulls it down to firstStage - 1 but never below -1: with
                            ' Deactivate 5 and firstStage 3 it becomes 2, and with firstStage 0 it becomes
                            ' -1. Deactivating sets it to firstStage. DIR reaches this block only
                            ' through firstStage, and the end of the range is ignored.
                            Project3D.ExtrudedStructures(myE).Deactivate = Math.Min(Project3D.ExtrudedStructures(myE).Deactivate, firstStage - 1)
                            Project3D.ExtrudedStructures(myE).Deactivate = Math.Max(Project3D.ExtrudedStructures(myE).Deactivate, -1)
                        Else
                            Project3D.ExtrudedStructures(myE).Deactivate = firstStage
                        End If
                    End If
                End If
            End If


        End If

    End Sub


    ''' <summary>
    ''' Activate and deactivate handlers in each pair differ only in makeActive. All of them detect
    ''' the pick at the selected tab.
    ''' </summary>
    Private Sub ActivateSupport_Click(sender As Object, e As EventArgs) Handles ActivateSupport.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 0, True, Project3D)
    End Sub

    ''' <summary>
    ''' The previous stage is the selected index minus one, floored at 0, so on the first tab this
    ''' acts on stage 0 itself.
    ''' </summary>
    Private Sub ActivateSupportPreviousStage_Click(sender As Object, e As EventArgs) Handles MNU_ActPrevious.Click
        Handle_Activate_Deactivate(Math.Max(Me.TBC_Stages.SelectedIndex - 1, 0), 0, True, Project3D)
    End Sub
    ''' <summary>
    ''' Math.Max here only lifts a SelectedIndex of -1 to 0, so the stage passed is the selected
    ''' tab.
    ''' </summary>
    Private Sub DeactivateSupportPrevious_Click(sender As Object, e As EventArgs) Handles MNU_DeactPreviousStage.Click
        Handle_Activate_Deactivate(Math.Max(Me.TBC_Stages.SelectedIndex, 0), 0, False, Project3D)
    End Sub

    Private Sub DeactivateSupport_Click(sender As Object, e As EventArgs) Handles DeactivateSupport.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 0, False, Project3D)
    End Sub


    Private Sub ActivateFromStage_Click(sender As Object, e As EventArgs) Handles ActivateFromStage.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 1, True, Project3D)
    End Sub

    Private Sub DeactivateFromStage_Click(sender As Object, e As EventArgs) Handles DeactivateFromStage.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 1, False, Project3D)
    End Sub

    Private Sub ActivateBeforeStage_Click(sender As Object, e As EventArgs) Handles ActivateBeforeStage.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, -1, True, Project3D)
    End Sub

    Private Sub DeactivateBeforeStage_Click(sender As Object, e As EventArgs) Handles DeactivateBeforeStage.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, -1, False, Project3D)
    End Sub
    Private Sub MNU_ReplicateSupportLevel_Click(sender As Object, e As EventArgs) Handles MNU_ReplicateSupportLevel.Click

        'USE THIS TO UPDATE LEVELS OF SPECIFIC STAGE FOR SELECTED STRUT
        Dim on3D As Boolean

        ' Strut detection here uses MouseCur and the current 3D level, not the stored selection.
        ' It only tests whether any strut was hit; the strut index found is not passed on.
        Dim myresult As List(Of Integer) = Project3D.DetectStrut3D(Project3D.Struts3D, Me.MouseCur.X, Me.MouseCur.Y, on3D, False, Me.TBC_Stages.SelectedIndex, Project3D.D3_CurrentLevel)
        If myresult.Count > 0 Then
            ' tLoad receives the result of Return_3D_LowestLevel for the selected stage, given the
            ' wale segments and the current level. It seeds the replicator form together with the
            ' project's level list.
            Dim tLoad As Double = Project3D_Deep.Return_3D_LowestLevel(Me.TBC_Stages.SelectedIndex, Project3D.WaleSegments, Project3D.D3_CurrentLevel, Project3D)

            Dim FrmLvlUpdater As New FRM_3D_LevelReplicator(tLoad, Project3D.D3_Levels)
        End If

    End Sub

    Private Sub MNU_OptStrutsFromExist_Click(sender As Object, e As EventArgs) Handles MNU_OptStrutsFromExist.Click
        ' Optimisation needs a calculated 3D frame; otherwise the click does nothing.
        If Not Project3D.Frame3DisCalculated Then Exit Sub
        If Not Project3D.Frame3DisCalculated Then Exit Sub
        Dim myD As DetectionCollection = New DetectionCollection
        Dim N As Integer = -1
        Dim ItemTxt As String
        Dim selectedItemChanged As Boolean
        ' Picks come from MouseCurSelected at the selected stage, as in
        ' Handle_Activate_Deactivate.
        N = Project3D.UpdateDetectedItems(Me.TBC_Stages.SelectedIndex, Me.myG, Me.MouseCurSelected, myD, selectedItemChanged, ItemTxt, False)
        Dim CONNEMSG As String
        ' A picked steel connection takes precedence: when one is present, struts and wales in the
        ' same pick are not optimised.
        If Not myD.valConnections Is Nothing AndAlso myD.valConnections.Count > 0 Then
            Dim ConIndx As Integer = myD.valConnections(0)
            ' OptimizeConnection returns message lines. They are joined with newlines below into
            ' one message box, and a Nothing or empty list shows nothing.
            Dim resultS As List(Of String) = MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.OptimizeConnection(Project3D.SteelConnections(ConIndx), Project3D)

            If Not Project3D.Frame3DisCalculated Then
                CONNEMSG = "3D frame analysis is not completed."

                MsgBox(CONNEMSG, MsgBoxStyle.OkOnly, MyProgName + ":  Steel Connection Optimization")
                Exit Sub
            End If
            If Not resultS Is Nothing Then
                If resultS.Count > 0 Then
                    Dim s As String = ""
                    For Each Str As String In resultS
                        s = s & Str & vbNewLine
                    Next

                    MsgBox(s, MsgBoxStyle.OkOnly, MyProgName + ":  Steel Connection Optimization")
                End If
            End If
        Else


            ' For other picks, N is reduced by the counts of picked utility networks and
            ' embankments, and optimisation runs only when the result is exactly 0. For example, N
            ' 2 with one utility network and one embankment picked gives 0 and proceeds; N 1 with
            ' nothing to subtract stops.
            If Not myD.valUtils Is Nothing Then N -= myD.valUtils.Count
            If Not myD.valEmbank Is Nothing Then N -= myD.valEmbank.Count

            If N = 0 Then
                Dim MY3Dcalc As New MOD_3DCalculator.Calculator3D
                If Not myD.valDETstr3D Is Nothing AndAlso myD.valDETstr3D.Count > 0 Then
                    Dim STRindex As Integer = myD.valDETstr3D(0)

                    ' Exceptions from the strut optimisation are caught and discarded, so the wale
                    ' step below still runs and no message is shown.
                    Try
                        MY3Dcalc.OptimizeStrutFromExistingSections(Project3D.Struts3D(STRindex), Project3D.WaleSegments, Project3D.DesignSections, Project3D.WallPerimeters, STRindex, Project3D, False)
                    Catch ex As Exception

                    End Try
                End If
                ' A strut and a wale picked together are both optimised, strut first.
                If Not myD.valDETwales3D Is Nothing AndAlso myD.valDETwales3D.Count > 0 Then
                    Dim WALLindex As Integer = myD.valDETwales3D(0)
                    MY3Dcalc.OptimizeWalerFromExistingSections(Project3D.WaleSegments(WALLindex), WALLindex, False, Project3D)
                End If

            End If
        End If
    End Sub

    Private Sub ActivateAllStages_Click(sender As Object, e As EventArgs) Handles ActivateAllStages.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 2, True, Project3D)
    End Sub

    Private Sub DeactivateAllStages_Click(sender As Object, e As EventArgs) Handles DeactivateAllStages.Click
        Handle_Activate_Deactivate(Me.TBC_Stages.SelectedIndex, 2, False, Project3D)
    End Sub

    Private Sub ShowXMLcalcs_Click(sender As Object, e As EventArgs) Handles ShowXMLcalcs.Click
        Dim N As Integer
        Try


            ' The report is offered only when the 3D frame is calculated; otherwise the click does
            ' nothing.
            If Project3D.Frame3DisCalculated Then


                Dim myD As DetectionCollection = New DetectionCollection
                Dim ItemTxt As String
                Dim selectedItemChanged As Boolean
                N = Project3D.UpdateDetectedItems(Me.TBC_Stages.SelectedIndex, Me.myG, Me.MouseCurSelected, myD, selectedItemChanged, ItemTxt, False)

                ' Picked utility networks are subtracted from N, and a negative result ends the
                ' click. For example, N 0 with one utility network picked gives -1.
                If Not myD.valUtils Is Nothing Then N -= myD.valUtils.Count

                If N < 0 Then Exit Sub

                Dim myStg As Integer = Me.TBC_Stages.SelectedIndex

                Dim foldername As String = XMLcalcDirectory
                Dim FILENAME As String = "calc.html"

                ' A strut pick takes precedence. A wale's report is shown only when no strut was
                ' picked.
                If Not myD.valDETstr3D Is Nothing AndAlso myD.valDETstr3D.Count > 0 Then
                    Dim upb As Integer = Project3D.Struts3D(myD.valDETstr3D(0)).IsActive.GetUpperBound(0)
                    ' The selected stage is clamped to the strut's IsActive upper bound. With an
                    ' upper bound of 2 and tab 4 selected, the XML for stage 2 is requested.
                    myStg = Math.Min(myStg, upb)
                    Dim myXML As FRM_XMLcalcReview = New FRM_XMLcalcReview(0, Project3D.Struts3D(myD.valDETstr3D(0)).MySupport.MyXML(myStg), foldername, FILENAME)
                ElseIf Not myD.valDETwales3D Is Nothing AndAlso myD.valDETwales3D.Count > 0 Then

                    Dim upb As Integer = Project3D.WaleSegments(myD.valDETwales3D(0)).IsActive.GetUpperBound(0)
                    myStg = Math.Min(myStg, upb)

                    ' For a wale, the stage's result holds several MyXML entries. The index stored
                    ' in that result as iSTRmaxV selects which one is shown.
                    Dim maxVindex As Integer = Project3D.WaleSegments(myD.valDETwales3D(0)).MyWaler.RES(myStg).iSTRmaxV
                    Dim myXML As FRM_XMLcalcReview = New FRM_XMLcalcReview(0, Project3D.WaleSegments(myD.valDETwales3D(0)).MyWaler.RES(myStg).MyXML(maxVindex), foldername, FILENAME)


                End If
            End If
        Catch ex As Exception
            ' Any exception during detection or form creation is shown with its full text,
            ' including the stack trace, instead of propagating out of the click handler.
            MsgBox(ex.ToString, , "3D Frame calc report error")

        End Try


    End Sub


End Class
