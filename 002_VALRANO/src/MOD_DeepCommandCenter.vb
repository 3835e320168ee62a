' Turns recognised voice command results into edits of the design sections, through one
' module-wide DeepCommandCenters instance. HandleVoiceCommandResult reads each intent code on a
' result and hands it to a handler. Those handlers deepen or backfill ground surfaces, set surface
' levels, add stages, supports, surcharges or a right wall. Each surface handler changes the point
' arrays of a stage of the section (Staging(0) for the first wall, Staging(1) for the right wall)
' and then calls Recheck_StagesAndItems for that stage. A new stage is first given to every child
' section copied from the parent, then to the parent itself. Once all intents of a result are
' done, the links between sections are examined again from the parent index.
Partial Module MOD_DeepCommandCenter

    ''' <summary>
    ''' Module-wide instance; AddStageDS calls back through it to reach the single-section overload.
    ''' </summary>
    Public DeepCommandCenter As New DeepCommandCenters

    Partial Public Class DeepCommandCenters

        'A global variable to identify if the command is GO in order to do an ACTION on the app.
        Public Shared ReadyForCommand As Boolean = False

        ''' <summary>
        ''' Runs every intent code of one result in order, so a result with several intents makes
        ''' several edits to the same section.
        ''' </summary>
        Public Sub HandleVoiceCommandResult(ByRef p3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)
            If MyVC.MyIntends.Count = 0 Then Exit Sub

            ' The parent index is taken before any handler runs, so the link check at the end
            ' starts from the same parent even if a handler changes the sections.
            Dim DSbaseIndex As Integer = GetMyDSparent(DS, DSindex)

            For i = 0 To MyVC.MyIntends.Count - 1
                Select Case MyVC.MyIntends(i)

                    Case 6 'Create command
                        HandleCreateCommand(MyVC, DS, DSindex, MyN, p3)

                    Case -1
                        ' Intent -1 only constructs the help form; nothing in this method edits
                        ' the design.
                        Dim SPCIS As New FRM_SpeechWhatCanIsay

                    Case 0
                        HandleExcavations(MyVC, DS, DSindex, MyN, p3)
                    Case 2
                        HandeBackfill(MyVC, DS, DSindex, MyN, p3)

                    Case 1
                        HandleAddCommand(p3, MyVC, DS, DSindex, MyN, LaunchEditForms)

                    Case 3
                        HandleSetSlope(MyVC, DS, DSindex, MyN, LaunchEditForms)
                    Case 4
                        HandleSetWaterLevel(MyVC, DS(DSindex), MyN, True)
                    Case 5
                        HandleEditItem(MyVC, DS, DSindex, MyN)

                    Case 7
                        HandleCalculationMethods(MyVC, DS, DSindex, MyN)

                    ' Intent 8 is accepted but does nothing here.
                    Case 8

                    Case 9
                        HandleOptimize(MyVC, DS, DSindex, p3)

                End Select
            Next

            ' The link check runs only when the array holds more than one section, so a single
            ' section (upper bound 0) skips it.
            If DS.GetUpperBound(0) > 0 Then
                ExamineAllLinks(DSbaseIndex, DS)
            End If

        End Sub

        ''' <summary>
        ''' Forwards each non-Nothing result in list order to the single-result overload; Nothing
        ''' entries are skipped and an empty list does nothing.
        ''' </summary>
        Public Sub HandleVoiceCommandResult(ByRef P3 As Project3D_Deep, ByRef MyVC As List(Of MyVoiceCommandActionResult), ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)

            If MyVC.Count > 0 Then
                For i = 0 To MyVC.Count - 1
                    If Not MyVC(i) Is Nothing Then
                        HandleVoiceCommandResult(P3, MyVC(i), DS, DSindex, MyN, LaunchEditForms)
                    End If
                Next
            End If

        End Sub

#Region "Topology Commands"

        ''' <summary>
        ''' Reason act 0 digs the left side, 1 the right and 2 the centre, each followed by a
        ''' water-level update for that side (-1, 1 or 0); any other case picks the side from the
        ''' driving wall.
        ''' </summary>
        Public Sub HandleExcavations(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            ' Depth is 1 unless the command carried a number, in which case the first valid number
            ' is used.
            Dim myVal As Double = 1

            If MyVC.HasValidNumber Then
                myVal = MyVC.ReturnFirstValidNumber
            End If

            ' -100 marks "no reason act given" and always falls into Case Else.
            Dim ReasonAct As Integer = -100
            If MyVC.MyReasonActs.Count > 0 Then
                ReasonAct = MyVC.MyReasonActs(0)
            End If

            Select Case ReasonAct

                Case 0
                    ExcavateLeft(DS(DSindex), myVal, MyN, P3)
                    SetWaterLevelsIfNotDredge(DS(DSindex), MyN, -1)

                Case 2
                    ExcavateCenter(DS(DSindex), myVal, MyN, P3)
                    SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 0)

                Case 1
                    ExcavateRight(DS(DSindex), myVal, MyN, P3)
                    SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 1)

                Case Else

                    ' The larger default depth applies only when there is neither a reason act nor
                    ' a number; an unmatched reason act with no number keeps the depth of 1.
                    ' Example: "excavate" alone gives 10, or 3.5 when UnitSystem is above 1.
                    If MyVC.MyReasonActs.Count = 0 And Not MyVC.HasValidNumber Then
                        myVal = 10
                        If DS(DSindex).ProjectInfo.UnitSystem > 1 Then myVal = 3.5
                    Else
                    End If

                    If Not DS(DSindex).UseRightWall Then

                        ' A driving side of 1 digs left and -1 digs right; 0 digs right only when
                        ' no reason act was given, so an unmatched reason act with side 0 changes
                        ' nothing.
                        Select Case DrivingSideBasic(DS(DSindex), 0, MyN)
                            Case 1
                                ExcavateLeft(DS(DSindex), myVal, MyN, P3)
                            Case 0
                                If MyVC.MyReasonActs.Count = 0 Then _
                                    ExcavateRight(DS(DSindex), myVal, MyN, P3)
                            Case -1
                                ExcavateRight(DS(DSindex), myVal, MyN, P3)
                        End Select

                        ' Now set the proper water levels:
                        SetWaterLevelsIfNotDredge(DS(DSindex), MyN, -1 * DrivingSideBasic(DS(DSindex), 0, MyN))

                    Else
                        ExcavateCenter(DS(DSindex), myVal, MyN, P3)
                        SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 0)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Mirrors HandleExcavations but raises the surface, and sets no water levels.
        ''' </summary>
        Public Sub HandeBackfill(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim myVal As Double = 1

            If MyVC.HasValidNumber Then
                myVal = MyVC.ReturnFirstValidNumber
            End If
            'set to negative (backfill):
            myVal = myVal * -1

            Dim ReasonAct As Integer = -100
            If MyVC.MyReasonActs.Count > 0 Then
                ReasonAct = MyVC.MyReasonActs(0)
            End If

            Select Case ReasonAct

                Case 0
                    ExcavateLeft(DS(DSindex), myVal, MyN, P3)

                Case 2
                    ExcavateCenter(DS(DSindex), myVal, MyN, P3)

                Case 1
                    ExcavateRight(DS(DSindex), myVal, MyN, P3)

                Case Else
                    If Not DS(DSindex).UseRightWall Then

                        Dim DrivingWall As Integer = DrivingSideBasic(DS(DSindex), 0, MyN)

                        ' Unlike excavation, a driving side of 0 backfills nothing and there is no
                        ' default depth beyond 1.
                        If DrivingWall = -1 Then
                            ExcavateRight(DS(DSindex), myVal, MyN, P3)
                        ElseIf DrivingWall = 1 Then
                            ExcavateLeft(DS(DSindex), myVal, MyN, P3)
                        End If

                    Else
                        ExcavateCenter(DS(DSindex), myVal, MyN, P3)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Sets the left surface of the first wall to VAL. A level surface is rebuilt through
        ''' SetLevelSurface; otherwise only the last point gets the new elevation.
        ''' </summary>
        Public Sub SetSurfaceLevelLeft(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim n As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
            Dim IsLevel As Boolean = CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceL)

            If IsLevel Then
                DS.SetLevelSurface(VAL, -1, 0, MyN, MyN, P3)
            Else
                DS.Staging(0).S(MyN).SurfaceL(n).Y = VAL
            End If

            Recheck_StagesAndItems(DS, 0, P3)

        End Sub

        ''' <summary>
        ''' Sets the surface on the right of the first wall, between the walls when there is a right
        ''' wall. A sloped surface is shifted as a whole so that its first point lands on VAL.
        ''' </summary>
        Public Sub SetSurfaceLevelCenter(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            ' n starts at 0, so the shift and assignment below act on the first point of SurfaceR.
            Dim n As Integer
            Dim IsLevel As Boolean = CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceR)
            If IsLevel Then
                DS.SetLevelSurface(VAL, 1, 0, MyN, MyN, P3)
                If DS.UseRightWall Then DS.SetLevelSurface(VAL, -1, 1, MyN, MyN, P3)

            Else

                Dim dt As Double = DS.Staging(0).S(MyN).SurfaceR(n).Y

                ' Shifting by VAL - dt moves every point by the same amount; e.g. first point at
                ' -2 and VAL -5 shifts by -3.
                MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, VAL - dt)
                DS.Staging(0).S(MyN).SurfaceR(n).Y = VAL

                If DS.UseRightWall Then
                    ' The right wall's left surface is rebuilt as a copy of the centre surface,
                    ' then its last point is held within the wall. Example: Top 0 and L 10 keep it
                    ' between -10 and 0, so a copied -15 becomes -10.
                    MatchCenterPointsForTwoWalls(DS.Staging(0).S(MyN), DS.Staging(1).S(MyN))
                    n = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                    DS.Staging(1).S(MyN).SurfaceL(n).Y = Math.Min(DS.Staging(0).S(MyN).SurfaceR(n).Y, DS.Staging(1).MyWall.Top)
                    DS.Staging(1).S(MyN).SurfaceL(n).Y = Math.Max(DS.Staging(1).S(MyN).SurfaceL(n).Y, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)
                End If
            End If

            Recheck_StagesAndItems(DS, 0, P3)

        End Sub

        ''' <summary>
        ''' Resizes the right stage's SurfaceL to the left stage's SurfaceR length and copies X and
        ''' Y point by point; its old points are discarded.
        ''' </summary>
        Public Sub MatchCenterPointsForTwoWalls(ByRef ST_Left As Stage, ByRef ST_Right As Stage)

            Dim i As Integer
            Dim n As Integer = ST_Left.SurfaceR.GetUpperBound(0)

            ReDim ST_Right.SurfaceL(n)

            For i = 0 To n
                ST_Right.SurfaceL(i).X = ST_Left.SurfaceR(i).X
                ST_Right.SurfaceL(i).Y = ST_Left.SurfaceR(i).Y
            Next

        End Sub

        ''' <summary>
        ''' Sets the outer right surface: the first wall's when there are no walls counted, the
        ''' right wall's when there is one. Any other count edits nothing, but
        ''' Recheck_StagesAndItems still runs with that count as the stage index.
        ''' </summary>
        Public Sub SetSurfaceLevelRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim ny As Integer
            Dim ws As Integer
            Dim NofWalls As Integer = DS.GetNumberOfWalls

            Select Case NofWalls

                Case Is = 0
                    ny = 0
                    Dim IsLevel As Boolean = CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceR)
                    If IsLevel Then
                        DS.SetLevelSurface(VAL, 1, 0, MyN, MyN, P3)
                    Else
                        ' A sloped surface keeps its shape; only its first point is set to VAL.
                        Dim dt As Double = DS.Staging(0).S(MyN).SurfaceR(ny).Y
                        DS.Staging(0).S(MyN).SurfaceR(ny).Y = VAL
                    End If

                Case Is = 1
                    ny = 0
                    Dim dt As Double = DS.Staging(1).S(MyN).SurfaceR(ny).Y
                    Dim IsLevel As Boolean = CheckSurfaceIsLevel(DS.Staging(1).S(MyN).SurfaceR)
                    If IsLevel Then
                        DS.SetLevelSurface(VAL, 1, 1, MyN, MyN, P3)
                    Else
                        DS.Staging(1).S(MyN).SurfaceR(ny).Y = VAL
                    End If

            End Select

            Recheck_StagesAndItems(DS, NofWalls, P3)

        End Sub

        ''' <summary>
        ''' Lowers every point of the first wall's left surface by VAL.
        ''' </summary>
        Public Sub ExcavateLeft(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceL, -VAL)

            Recheck_StagesAndItems(DS, 0, P3)

        End Sub

        ''' <summary>
        ''' Lowers the outermost right surface: the right wall's when it exists, otherwise the first
        ''' wall's.
        ''' </summary>
        Public Sub ExcavateRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            If DS.UseRightWall Then
                MoveSurfaceEL(DS.Staging(1).S(MyN).SurfaceR, -VAL)

                Recheck_StagesAndItems(DS, 1, P3)
            Else
                MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)

                Recheck_StagesAndItems(DS, 0, P3)
            End If

        End Sub

        ''' <summary>
        ''' Lowers the surface right of the first wall. With a right wall, that wall's left surface
        ''' is overwritten with the same points and both stages are rechecked.
        ''' </summary>
        Public Sub ExcavateCenter(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim i As Integer

            If DS.UseRightWall Then

                MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)
                ' Copies by index without resizing, so stage 1's SurfaceL must already hold at
                ' least as many points as stage 0's SurfaceR.
                For i = 0 To DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                    DS.Staging(1).S(MyN).SurfaceL(i).X = DS.Staging(0).S(MyN).SurfaceR(i).X
                    DS.Staging(1).S(MyN).SurfaceL(i).Y = DS.Staging(0).S(MyN).SurfaceR(i).Y
                Next

                i = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                ' Holds the last copied point between the right wall's Top - L and Top, as in
                ' SetSurfaceLevelCenter.
                DS.Staging(1).S(MyN).SurfaceL(i).Y = Math.Min(DS.Staging(0).S(MyN).SurfaceR(i).Y, DS.Staging(1).MyWall.Top)
                DS.Staging(1).S(MyN).SurfaceL(i).Y = Math.Max(DS.Staging(1).S(MyN).SurfaceL(i).Y, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)

                Recheck_StagesAndItems(DS, 0, P3)
                Recheck_StagesAndItems(DS, 1, P3)

            Else
                MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)
                Recheck_StagesAndItems(DS, 0, P3)
            End If


        End Sub


        ''' <summary>
        ''' Sets the surface right of wall iW and, when a wall follows, the left surface of wall iW
        ''' + 1, so both sides of the gap stay at one elevation. Only wall iW is rechecked.
        ''' </summary>
        Public Sub SetSurfaceLevelRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef iW As Integer, ByRef P3 As Project3D_Deep, Optional OptSetLevel As Boolean = True)

            Dim NofWalls As Integer = DS.GetNumberOfWalls

            If OptSetLevel Then
                DS.SetLevelSurface(VAL, 1, iW, MyN, MyN, P3)
                If iW < NofWalls Then DS.SetLevelSurface(VAL, -1, iW + 1, MyN, MyN, P3)
            Else
                ' With OptSetLevel False, only the first right point of iW and the last left point
                ' of the next wall are moved.
                DS.Staging(iW).S(MyN).SurfaceR(0).Y = VAL
                If iW < NofWalls Then DS.Staging(iW + 1).S(MyN).SurfaceL(DS.Staging(iW + 1).S(MyN).SurfaceL.GetUpperBound(0)).Y = VAL
            End If

            Recheck_StagesAndItems(DS, iW, P3)

        End Sub

#End Region

#Region "ADD Operations"

        ''' <summary>
        ''' Tries the handlers in fixed priority: numbered section items first, then supports,
        ''' stages, general surcharge and finally the right wall. Only the first match runs.
        ''' </summary>
        Sub HandleAddCommand(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection,
                        ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)

            Dim myVal As Double = 1

            ' ADD or SET like 
            ' support elements, raker piles, tunnels, trains and loads placed by number
            If HandleSectionItemAdd(P3, MyVC, DS, DSindex, MyN, LaunchEditForms) Then Exit Sub

            If MyVC.HasSupportItems Then
                ' LOOK at MAKE A COMMAND:
                'VERB  Supports+ Support Item+ NUMBER + PROPERTY+

                HandleSupportAdd(P3, MyVC, DS, DSindex, MyN, LaunchEditForms, 0, -1)

            ElseIf MyVC.HasStage Then
                ' A stage is added to the parent and all its child sections, not only to the
                ' section in DSindex.
                HandleAddStage(DS, DSindex, P3)


            ElseIf MyVC.HasGeneralSurcharge Then
                ' LOOK at MAKE A COMMAND:
                'VERB  Surcharge Item + NUMBER + PROPERTY+

                'PROBABLY: ADD SURCHARGE 30
                'General Surcharge 30
                'GENERAL SURCHARGE 30 kPa
                'SURCHARGE 30
                'CREATE A SURCHARGE 30
                'CREATE SURCHARGE 30 kPa
                'MAKE A SURCHARGE 10
                HandleAddSurchargeItems(P3, MyVC, DS, DSindex, MyN, LaunchEditForms)

            Else
                ' A command with none of the recognised add targets and no right wall does
                ' nothing.
                If MyVC.HasRightWall Then
                    HandleAddRightWall(P3, DS, DSindex, LaunchEditForms)
                Else
                End If
            End If

        End Sub

#End Region

#Region "STAGE      ADDS"

        ''' <summary>
        ''' Thin entry point; the array overload of AddStageDS does the parent-and-children work.
        ''' </summary>
        Public Sub HandleAddStage(ByRef DS() As DesignSection, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep)

            AddStageDS(DS, DS_Index, P3)

        End Sub

        ''' <summary>
        ''' Appends one stage to a single section and makes it the current stage.
        ''' </summary>
        Sub AddStageDS(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            'THE Resset should not be called here because it resets the calculated values.
            ResetCalculatedDesignSection(DS, False)

            ' Nstages is refreshed from the stage list before AddStage and again after, so
            ' afterwards it counts the new stage; StageCur then points to that last stage.
            DS.Nstages = DS.GetNumberOfStages
            DS.AddStage(P3)

            'Update both the combobox (we should not have gotten here in the first place if there was another
            'calculated staeg, but just in case) and the LABELS 

            DS.Nstages = DS.GetNumberOfStages
            'THIS IS THE CURRENT STAGE:
            DS.StageCur = DS.Nstages

        End Sub


        ''' <summary>
        ''' Each child is first copied from the parent and then given its own new stage. The parent
        ''' gets its stage after the loop, so the children are copied before the parent has the
        ''' added stage.
        ''' </summary>
        Sub AddStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer, ByRef P3 As Project3D_Deep)

            Dim DSparent As Integer
            Dim SectionsToModify() As Integer

            FindAllChildrenIndexes(SectionsToModify, nSection, P3)

            DSparent = GetMyDSparent(DS, nSection)

            Dim j As Integer
            Dim k As Integer
            If Not SectionsToModify Is Nothing Then 'THIS PRACTICALLY MEANS ITS A SINGLE DESIGN SECTION
                Dim IncludeSurcharge As Boolean
                For j = 0 To SectionsToModify.GetUpperBound(0)
                    ' A failure in one child is swallowed so the remaining children and the parent
                    ' still get their stages.
                    Try
                        k = SectionsToModify(j)
                        IncludeSurcharge = True
                        ' Children flagged DoNotLinkAnalysisType keep their own analysis type and
                        ' surcharges when copied from the parent.
                        If DS(k).DoNotLinkAnalysisType Then _
                            IncludeSurcharge = False
                        DS(DSparent).Copy_DesignSection(DS(k), True, True, True, True, True, True, False, False, False, False, DS(k).DoNotLinkAnalysisType, IncludeSurcharge, True, P3)
                        DeepCommandCenter.AddStageDS(DS(k), P3)
                    Catch Ex As Exception
                    End Try
                Next
            End If


            DeepCommandCenter.AddStageDS(DS(DSparent), P3)

            ' Stage names are checked on the parent and on every child after all stages exist.
            DS(DSparent).ExamineStageNames()

            If Not SectionsToModify Is Nothing Then
                For j = 0 To SectionsToModify.GetUpperBound(0)
                    k = SectionsToModify(j)
                    DS(k).ExamineStageNames()
                Next
            End If

        End Sub

#End Region

#Region "RIGHTWALL"

        ''' <summary>
        ''' Does nothing when the section already has a right wall. Otherwise it adds one and, if
        ''' asked, opens the wall editor for wall index 1, marked as changed and without redirecting
        ''' to the parent.
        ''' </summary>
        Public Sub HandleAddRightWall(ByRef P3 As Project3D_Deep, ByRef DS() As DesignSection, ByRef DSindex As Integer, Optional LaunchForm As Boolean = True)

            If DS(DSindex).UseRightWall = False Then
                ADD_RIGHTWALL(DS(DSindex), P3)
                If LaunchForm Then LaunchEditWallForm(P3, DSindex, DS, 1, True, False, False)
            End If

        End Sub

        ''' <summary>
        ''' On Error Resume Next lets any failing step be skipped, so a failed recheck still lets
        ''' the reset run.
        ''' </summary>
        Public Sub LaunchEditWallForm(ByRef P3 As Project3D_Deep, DSindex As Integer, ByRef DS() As DesignSection, ByRef Windex As Integer, Optional ByRef ItemChangedB As Boolean = False, Optional GetParent As Boolean = True, Optional EditWallElement As Boolean = False)

            On Error Resume Next

            ' With GetParent the editor and rechecks act on the parent section instead of DSindex.
            If GetParent = True Then DSindex = GetMyDSparent(DS, DSindex)

            ' The flag is captured before the form is built, so a change reported either before or
            ' while constructing the form triggers the rechecks.
            Dim preItemChanged As Boolean = ItemChangedB

            Dim FB As FRM_QuickWall = New FRM_QuickWall(DSindex, Windex, ItemChangedB, EditWallElement)

            ' When editing only the wall element, stage and support rechecks are skipped, but
            ' calculated results are still reset.
            If (preItemChanged = True Or ItemChangedB = True) Then
                If Not EditWallElement Then
                    Recheck_Stages(DS(DSindex).ProjectInfo, DS(DSindex), P3)
                    'TRANSFER Coordinates to Staging:
                    Recheck_StagePoints(DS(DSindex).Staging(Windex).S, DS(DSindex).Staging(Windex).MyWall, P3.WallSections)

                    'Check Support Lengths
                    Recheck_SupportLengths(DS(DSindex).Supports, DS(DSindex).Staging(Windex).S, DS(DSindex).ProjectInfo, DS(DSindex), P3)
                End If

                'RESET EVERYTHING
                ResetCalculatedDesignSection(DS)


            End If

        End Sub

        ''' <summary>
        ''' Thin wrapper over DesignSection.AddRightWall, used by HandleAddRightWall.
        ''' </summary>
        Public Sub ADD_RIGHTWALL(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            DS.AddRightWall(P3)

        End Sub

#End Region

    End Class

End Module
