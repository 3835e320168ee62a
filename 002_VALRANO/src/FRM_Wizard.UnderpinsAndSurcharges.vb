' Turns the wizard's inputs into design-section data: raker heel blocks, underpinning wall
' segments, surcharges and mooring line loads, stage dates and soil-code settings. Each routine
' clears or overwrites its target collection and rebuilds it from the form controls, whose text is
' converted to Double implicitly, so a non-numeric entry raises an exception. The routines share
' the design section passed in, the project's wall-section array, the global user soil codes and
' the current problem type. They need the section's staging, supports and stage count to be in
' place before they are called.
Imports System.Windows.Forms
Imports Elegant.Ui
Imports VALRANO.MOD_WallTemplate
Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'wizards


#Region "Underpins"
    ''' <summary>
    ''' Rebuilds every heel block from the supports. Either one block is shared by all supports or
    ''' there is one block per support. Each block is placed below the first wall's top by the depth
    ''' entered on the form and gets default dimensions and material factors.
    ''' </summary>
    Private Sub WizardSetHeelBlocks(ByRef FRM As FRM_Wizard, ByRef DS As MOD_DesignSectionClass.DesignSection)
        ' Clearing first makes the new blocks start at index 0, so in the per-support branch block
        ' i lines up with support i.
        DS.HeelBlocks.Clear()

        ' Shared case: only block 0 exists, and it is located from support 0 alone. This needs at
        ' least one support and one staging entry.
        If FRM.CHK_RakersToSamePoint.Checked Then
            'create one common heelblock
            DS.HeelBlocks.Add(New MOD_HeelBlocks.HeelBlock(DS.GetNumberOfStages <> 0, DS.TagManager.SetLastHeelBlockTagAndIndex(DS)))

            'assume top of first wall
            Dim top As Double = DS.Staging(0).MyWall.Top
            Dim d As Double = FRM.TXT_D.Text
            ' Depth is measured down from the top of wall 0 for every block; for example, top 0
            ' and D 3 give Z = -3.
            DS.HeelBlocks(0).Z = top - d
            ' Steps back along the support's free length, with the angle in degrees; X 10, Lfree 5
            ' and Angle 60 give 10 - 5 * 0.5 = 7.5.
            DS.HeelBlocks(0).X = DS.Supports(0).X - DS.Supports(0).Lfree * Math.Cos(DS.Supports(0).Angle * Math.PI / 180)

            ' Every support points at block 0 and is flagged as connected.
            For i As Integer = 0 To DS.Supports.Count - 1
                DS.Supports(i).HeelBlockConnectionIndex = 0
                DS.Supports(i).IsConnectedToHeelBlock = True
            Next
            DS.HeelBlocks(0).ResetStages(DS.GetNumberOfStages)
        Else
            'create a heel block for each support

            ''assume top of first wall
            Dim top As Double = DS.Staging(0).MyWall.Top
            Dim d As Double = FRM.TXT_D.Text

            For i As Integer = 0 To DS.Supports.Count - 1

                ' Each new block is added at index i because the list was cleared above, so the
                ' HeelBlocks(i) writes below hit the block just created.
                DS.HeelBlocks.Add(New MOD_HeelBlocks.HeelBlock(DS.GetNumberOfStages <> 0, DS.TagManager.SetLastHeelBlockTagAndIndex(DS)))
                DS.HeelBlocks(i).Z = top - d
                DS.HeelBlocks(i).X = DS.Supports(i).X - DS.Supports(i).Lfree * Math.Cos(DS.Supports(i).Angle * Math.PI / 180)


                DS.Supports(i).HeelBlockConnectionIndex = i
                DS.Supports(i).IsConnectedToHeelBlock = True
                DS.HeelBlocks(i).ResetStages(DS.GetNumberOfStages)
            Next
        End If

        ' Default block geometry depends only on the unit system: system 1 gives 10/8/8, and any
        ' other value gives 3/2.5/2.5.
        Dim Btop As Double, Bbot As Double, H As Double
        Select Case DS.ProjectInfo.UnitSystem
            Case 1
                Btop = 10
                Bbot = 8
                H = 8
            Case Else
                Btop = 3
                Bbot = 2.5
                H = 2.5
        End Select

        ' Applies the same defaults to every block, whichever branch created them.
        For i As Integer = 0 To DS.HeelBlocks.Count - 1
            DS.HeelBlocks(i).Btop = Btop
            DS.HeelBlocks(i).Bbot = Bbot
            DS.HeelBlocks(i).Height = H
            DS.HeelBlocks(i).IsContinuous = True
            DS.HeelBlocks(i).Width = 1
            ' Names follow the list index, for example "Heelblock 0" and "Heelblock 1".
            DS.HeelBlocks(i).Name = "Heelblock " & i
            DS.HeelBlocks(i).S = 1
            DS.HeelBlocks(i).Cadh = 0.5
            DS.HeelBlocks(i).DFRP = 0.667 '(12, "Dilation of rock profile", "-", 2 / 3, 1)
            DS.HeelBlocks(i).PassiveHeffect = 1.5 '(13, "Multiplier for passive pressure", "-", 1.5, 1)
            DS.HeelBlocks(i).ResetResults(DS.GetNumberOfStages)
            ' Stages 1 to the stage count are switched on; stage 0 is not set by this loop.
            For k As Integer = 1 To DS.GetNumberOfStages
                DS.HeelBlocks(i).IsActive(k) = True
            Next
            DS.HeelBlocks(i).ResetPoints()
            DS.HeelBlocks(i).MyDetect = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the wall elements with stacked segments of the entered height on every wall. Before
    ''' that, it makes sure the section used is of wall type 4, by reusing an existing type 4
    ''' section or adding a new one, as the user chooses.
    ''' </summary>
    Private Sub WizardSetUnderpinElements(ByRef FRM As FRM_Wizard, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                          ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim wallChanged As Boolean
        Dim nW As Integer = DS.GetNumberOfWalls()  'number of walls
        ' Starts from the section's current wall index; the prompts below may replace it, and the
        ' final value is passed to every element.
        Dim MyW As Integer = DS.MyWallIndex(0)
        Dim Top As Double = DS.Staging(0).MyWall.Top

        '=====USE DIAPHRAGM WALL
        Dim di As Double = FRM.TXT_Seg_Di.Text
        Dim nST = DS.GetNumberOfStages
        'first delete elemtn 
        DS.WallElements.Clear()


        'CRM 21 Add check on Diaphragm walls format
        If Not P3.WallSections(MyW).WallType = 4 Then

            ' Finds the first type 4 section in the project; -1 means none exists.
            Dim MyWallIndex As Integer = -1
            For i As Integer = 0 To P3.WallSections.GetUpperBound(0)
                If P3.WallSections(i).WallType = 4 Then
                    MyWallIndex = i
                    Exit For
                End If
            Next
            If Not MyWallIndex < 0 Then
                Dim tmpstring As String = "It is recommended that wall section " & P3.WallSections(MyWallIndex).Name & " is used." & vbNewLine
                tmpstring &= "Would you like to use this section?"
                ' Answering Yes adopts that section and skips the offer to create a new one.
                If MsgBox(tmpstring, MsgBoxStyle.YesNo, MyProgName & ":  Wall section") = vbYes Then
                    MyW = MyWallIndex
                    GoTo UseMyWallIndex
                End If
            End If

            Dim myMessage As String = "For underpinning walls, reinforced panel concrete sections are used (diaphragm wall)." & vbNewLine
            myMessage &= "Would you like add and edit a new wall section?"
            ' Reached when no type 4 section exists or the user declined it. Answering No keeps
            ' the original, non-type-4 index.
            If MsgBox(myMessage, MsgBoxStyle.YesNo, MyProgName & ":  Warning") = vbYes Then
                Dim myWall As New MOD_Walls.Wall 'template as wall
                ' Grows the section array by one slot and uses the last existing section as the
                ' template for the new one.
                Dim ub As Integer = P3.WallSections.GetUpperBound(0)
                ReDim Preserve P3.WallSections(ub + 1)
                CopyWallSection(P3.WallSections(ub), myWall, True, False, False)
                myWall.Tag = MOD_3D_Project.Project3D.SetNextWallSectionTag
                myWall.WallType = 4 'PanelConcWall
                myWall.WallTypeClassIndex = 20
                myWall.UseMultipleSlabs = False
                myWall.Diaphragm(0).Type = 0 'concrete
                myWall.W = 3
                myWall.S = 1
                myWall.Sact = 1
                myWall.Spass = 1
                myWall.Swater = 1
                ' Width is 3 for unit systems 0 and 1 and 0.9 above that. The diaphragm depth is
                ' this width times ConvLD, with unit flange and web scaled by ConvLD, so area = H
                ' * Bf.
                If DS.ProjectInfo.UnitSystem > 1 Then myWall.W = 0.9
                myWall.Diaphragm(0).H = myWall.W * DS.ProjectInfo.ConvLD
                myWall.Diaphragm(0).Bf = DS.ProjectInfo.ConvLD
                myWall.Diaphragm(0).Tw = DS.ProjectInfo.ConvLD
                myWall.Diaphragm(0).A = myWall.Diaphragm(0).H * myWall.Diaphragm(0).Bf
                myWall.Diaphragm(0).Ixx = myWall.Diaphragm(0).Return_Ixx(True, Project3D.GeneralInfo)
                ' The new section is copied into the appended slot, and that slot becomes the
                ' index used for all elements.
                ub += 1
                CopyWallSection(myWall, P3.WallSections(ub), True, True, True)
                MyW = ub
                Dim FRMw As New FRM_Wall(False, ub, wallChanged)
            End If
        End If
UseMyWallIndex:

        'add elements
        For iW As Integer = 0 To nW
            ' Every wall loops from 0 to nW inclusive, so Staging needs nW + 1 entries. All walls
            ' use wall 0's top as the reference elevation.
            DS.Staging(iW).MyWall.L = di 'wall element have to be less than 40 cm
            For i As Integer = 2 To nST
                ' Segment i spans one di band, starting (i - 1) bands below the top. With top 0
                ' and di 1.2, stage 2 gives -1.2 to -2.4 and stage 3 gives -2.4 to -3.6. The band
                ' from the top to -di gets no element, and fewer than two stages give none at all.
                Dim Z1 As Double = Top - di * (i - 1)
                Dim Z2 As Double = Z1 - di
                ' Names combine wall and stage, for example "0_SEG_2".
                Dim WE As New MOD_WallElements.WallElement(iW & "_SEG_" & i, iW, DS, DS.Staging(iW).MyWall.X, Z1, Z2)
                WE.PassSameWallSectionIndex(MyW, P3.WallSections)
                WE.ResetStages(nST)
                ' Since i never exceeds nST, the segment made for stage i is active from stage i
                ' through the last stage.
                For j As Integer = Math.Min(i, nST) To nST
                    WE.IsActive(j) = True
                Next
                DS.WallElements.Add(WE)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the surcharges from the chosen option (triangular, two-step or strip), then adjusts
    ''' stage activity by problem type. For quay-type problems it halves the last-stage loads and
    ''' adds a mooring line load.
    ''' </summary>
    Private Sub WizardSurcharges(ByRef FRM As FRM_Wizard, ByVal nST As Integer, ByRef MyW As WallInstance, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        Dim q1, q2 As Double
        Dim s1, s2 As Double
        Dim wID As Integer
        ' Both lists are emptied even when the surcharge option is "do not use".
        DS.LineLoads.Clear()
        DS.Surcharges.Clear()

        If Not FRM.RB_Q_doNotUse.Checked Then

            wID = 0
            ' Problem types 5 and 6 attach wall surcharges to wall 1, and all other types use wall
            ' 0.
            If MyProblemType = 5 Or MyProblemType = 6 Then
                wID = 1
            End If

            If FRM.RB_Q_triangular.Checked Then
                DS.Surcharges.Add(New MOD_StripSurcharges.Surcharge)
                ' Point arrays hold two entries (top and bottom) for each stage 0..nST, so nST
                ' must match the section's stage count.
                ReDim DS.Surcharges(0).X(1)
                ReDim DS.Surcharges(0).IsActive(nST)
                ReDim DS.Surcharges(0).qX(1, nST)
                ReDim DS.Surcharges(0).qZ(1, nST)
                ReDim DS.Surcharges(0).Z(1, nST)
                s1 = FRM.TXT_LQ_Triang.Text
                q1 = FRM.TXT_Qtriang.Text
                ' For shape type 2 the load is negated and placed at the far face of the wall, its
                ' X plus the section width.
                If DS.ShapeType = 2 Then
                    q1 = q1 * -1
                    q2 = q2 * -1
                    DS.Surcharges(0).X(0) = MyW.X + P3.WallSections(MyW.MyWallIndex).GetSectionWidth
                    DS.Surcharges(0).X(1) = DS.Surcharges(0).X(0)
                Else
                    DS.Surcharges(0).X(0) = MyW.X
                    DS.Surcharges(0).X(1) = MyW.X
                End If
                DS.Surcharges(0).WallIndex = wID
                ' A nonzero wall index replaces the X set above with that wall's X.
                If wID > 0 Then
                    DS.Surcharges(0).X(0) = DS.Staging(wID).MyWall.X
                    DS.Surcharges(0).X(1) = DS.Surcharges(0).X(0)
                End If
                DS.Surcharges(0).IsOnWall = True
                DS.Surcharges(0).IsSurface = False

                For i = 0 To nST
                    DS.Surcharges(0).IsActive(i) = True
                    DS.Surcharges(0).Z(0, i) = MyW.Top
                    DS.Surcharges(0).Z(1, i) = MyW.Top - s1
                    ' When the band fits on the wall, the load falls linearly from q1 at the top
                    ' to 0 at depth s1.
                    If s1 <= MyW.L Then
                        DS.Surcharges(0).qX(0, i) = q1
                        DS.Surcharges(0).qX(1, i) = 0D
                        DS.Surcharges(0).qZ(0, i) = 0D
                        DS.Surcharges(0).qZ(1, i) = 0D
                    Else
                        Dim dif As Double
                        dif = s1 - MyW.L
                        ' When s1 exceeds the wall length the band is cut at the wall bottom, and
                        ' the bottom value is the top value scaled by the share of s1 below it. For example q1 20,
                        ' s1 10 and L 6 give q2 = 20 * 4 / 10 = 8.
                        q2 = q1 * dif / s1
                        DS.Surcharges(0).Z(1, i) = MyW.Top - MyW.L
                        DS.Surcharges(0).qX(0, i) = q1
                        DS.Surcharges(0).qX(1, i) = q2
                        DS.Surcharges(0).qZ(0, i) = 0D
                        DS.Surcharges(0).qZ(1, i) = 0D

                    End If
                Next
            End If

            ' Two-step: a uniform q1 band from the top down to s1, clipped at the wall bottom,
            ' then a uniform q2 band below it. Unlike the triangular case, X is not shifted by the
            ' section width for shape type 2.
            If FRM.RB_Q_twoStep.Checked = True Then
                DS.Surcharges.Add(New MOD_StripSurcharges.Surcharge)
                ReDim DS.Surcharges(0).X(1)
                ReDim DS.Surcharges(0).IsActive(nST)
                ReDim DS.Surcharges(0).qX(1, nST)
                ReDim DS.Surcharges(0).qZ(1, nST)
                ReDim DS.Surcharges(0).Z(1, nST)
                s1 = FRM.TXT_LQ1.Text
                q1 = FRM.TXT_q1.Text
                s2 = FRM.TXT_LQ2.Text
                q2 = FRM.TXT_q2.Text

                DS.Surcharges(0).X(0) = MyW.X
                DS.Surcharges(0).X(1) = MyW.X
                DS.Surcharges(0).WallIndex = wID

                If wID = 1 Then
                    DS.Surcharges(0).X(0) = DS.Staging(wID).MyWall.X
                    DS.Surcharges(0).X(1) = DS.Surcharges(0).X(0)
                End If

                DS.Surcharges(0).IsOnWall = True
                DS.Surcharges(0).IsSurface = False

                If DS.ShapeType = 2 Then
                    q1 = q1 * -1
                    q2 = q2 * -1
                End If

                For i = 0 To nST
                    DS.Surcharges(0).IsActive(i) = True
                    DS.Surcharges(0).Z(0, i) = MyW.Top
                    ' Math.Max keeps the band's bottom no lower than the wall bottom, Top - L.
                    DS.Surcharges(0).Z(1, i) = Math.Max(MyW.Top - s1, MyW.Top - MyW.L)
                    DS.Surcharges(0).qX(0, i) = q1
                    DS.Surcharges(0).qX(1, i) = q1
                    DS.Surcharges(0).qZ(0, i) = 0D
                    DS.Surcharges(0).qZ(1, i) = 0D
                Next

                ' The second band is added only if the first ended above the wall bottom. With top
                ' 0, L 10, s1 4 and s2 8, the first band runs 0 to -4 and the second -4 to
                ' max(-12, -10) = -10.
                If DS.Surcharges(0).Z(1, 0) > MyW.Top - MyW.L Then
                    'add second
                    DS.Surcharges.Add(New MOD_StripSurcharges.Surcharge)
                    ReDim DS.Surcharges(1).X(1)
                    ReDim DS.Surcharges(1).IsActive(nST)
                    ReDim DS.Surcharges(1).qX(1, nST)
                    ReDim DS.Surcharges(1).qZ(1, nST)
                    ReDim DS.Surcharges(1).Z(1, nST)
                    DS.Surcharges(1).X(0) = DS.Surcharges(0).X(0)
                    DS.Surcharges(1).X(1) = DS.Surcharges(0).X(1)
                    DS.Surcharges(1).WallIndex = wID
                    DS.Surcharges(1).IsOnWall = True
                    DS.Surcharges(1).IsSurface = False
                    For i = 0 To nST
                        DS.Surcharges(1).IsActive(i) = True
                        DS.Surcharges(1).Z(0, i) = MyW.Top - s1
                        DS.Surcharges(1).Z(1, i) = Math.Max(MyW.Top - s1 - s2, MyW.Top - MyW.L)
                        DS.Surcharges(1).qX(0, i) = q2
                        DS.Surcharges(1).qX(1, i) = q2
                        DS.Surcharges(1).qZ(0, i) = 0D
                        DS.Surcharges(1).qZ(1, i) = 0D
                    Next
                End If
            End If

            ' Strip: a surface load of q1 starting a set distance behind the wall, over the
            ' entered length.
            If FRM.RB_Q_Strip.Checked Then
                q1 = FRM.TXT_Q_STRIP.Text

                ''find two points for surcharge
                If MyProblemType = 6 Or MyProblemType = 5 Then
                    ' With wall X 0, behind 2 and length 5, X1 = -2 and X2 = -7, so the strip
                    ' covers -7 to -2. For shape type 2 it is mirrored to 2 to 7 on the right
                    ' surface.
                    Dim X1 As Double = DS.Staging(1).MyWall.X - TXT_Q_Behind.Text
                    Dim X2 As Double = X1 - TXT_Q_STRIP_L.Text
                    Dim elev As Double = DS.Staging(0).S(0).SurfaceL(0).Y

                    If DS.ShapeType = 2 Then
                        elev = DS.Staging(0).S(0).SurfaceR(0).Y
                        X2 = DS.Staging(0).MyWall.X + TXT_Q_Behind.Text
                        X1 = X2 + TXT_Q_STRIP_L.Text
                    End If

                    ' The smaller X is always passed first, and both ends sit at the ground
                    ' elevation read from the first surface point.
                    DeepCommandCenter.AddNewSurfaceSurcharge(DS.Surcharges, X2, elev, X1, elev, q1, 0, DS, 0)
                    ' For types 5 and 6 the strip is unbound from any wall.
                    DS.Surcharges(0).WallIndex = -1
                Else
                    Dim X1 As Double = DS.Staging(0).MyWall.X - TXT_Q_Behind.Text
                    Dim X2 As Double = X1 - TXT_Q_STRIP_L.Text
                    Dim elev As Double = DS.Staging(0).S(0).SurfaceL(0).Y
                    If DS.ShapeType = 2 Then
                        elev = DS.Staging(0).S(0).SurfaceR(0).Y
                        X2 = DS.Staging(0).MyWall.X + TXT_Q_Behind.Text
                        X1 = X2 + TXT_Q_STRIP_L.Text
                    End If
                    DeepCommandCenter.AddNewSurfaceSurcharge(DS.Surcharges, X2, elev, X1, elev, q1, 0, DS, 0)

                End If

            End If

            ' Switches off stage 0 for every surcharge and turns surcharge 0 on at the last stage.
            ' With no surcharges, Surcharges(0) throws and the empty Catch absorbs it.
            If FRM.CHK_IncludeZeroLevel.Checked Then
                Try
                    For i = 0 To DS.Surcharges.Count - 1
                        DS.Surcharges(i).IsActive(0) = False
                    Next
                    Dim NS As Integer = DS.GetNumberOfStages
                    DS.Surcharges(0).IsActive(NS) = True
                Catch ex As Exception
                End Try
            End If

            Try
                wID = 0
                ' Outside types 5 and 6 every surcharge is bound to wall 0.
                If Not (MyProblemType = 5 Or MyProblemType = 6) Then
                    For i = 0 To DS.Surcharges.Count - 1
                        DS.Surcharges(i).WallIndex = 0
                    Next
                End If

                ' For type 5, surcharge 0 is switched off in stages 0 to 2. If an exception
                ' occurs, the changes already made stay in place.
                If MyProblemType = 5 Then
                    '=====external MP
                    For i = 0 To 2
                        DS.Surcharges(wID).IsActive(i) = False
                    Next
                End If

            Catch ex As Exception
            End Try

        End If

        ' Runs regardless of the surcharge option. nST is replaced by the section's stage count,
        ' and every surcharge's last-stage loads are halved, for example qX 20 becomes 10.
        If MyProblemType = ProblemType_QuayWall Or
            MyProblemType = ProblemType_QuayWallSegmental Or
               MyProblemType = 16 Then
            nST = DS.GetNumberOfStages
            If DS.Surcharges.Count > 0 Then
                For i = 0 To DS.Surcharges.Count - 1
                    DS.Surcharges(i).qX(0, nST) *= 0.5
                    DS.Surcharges(i).qX(1, nST) *= 0.5
                    DS.Surcharges(i).qZ(0, nST) *= 0.5
                    DS.Surcharges(i).qZ(1, nST) *= 0.5
                Next
            End If

            DS.LineLoads.Clear()
            If CHK_MOORING_IGNORE.Checked = False Then
                ' The line load is placed at the right X limit of the wall profile, 0.02 below the
                ' wall top.
                Dim z1 As Double = DS.Staging(0).MyWall.Top - 0.01
                Dim x1 As Double, x2 As Double
                Find_RT_Xlimits_AtEL(DS.Staging(0).RT_Wal, z1 - 0.01, x1, x2)
                Dim MyLine As New MOD_LineLoads.LineLoad
                Dim N1 As Double = TXT_Mooring_Load_Normal.Text
                ' Sets the current stage to 1 before adding, so the normal load N1 is entered for
                ' that stage.
                DS.StageCur = 1
                DS.AddNewWallLineLoad(x2, z1 - 0.01, 0, N1, 1)
                ' Stages 2 and 3, when present, get the high-wave and earthquake values instead.
                If nST > 1 Then DS.LineLoads(0).Px(2) = TXT_Mooring_Load_HighWave.Text
                If nST > 2 Then DS.LineLoads(0).Px(3) = TXT_Mooring_Load_EQK.Text
                DS.LineLoads(0).Type = 34
            End If
        End If

    End Sub

    ''' <summary>
    ''' Chains the stages in time. Stage 0 starts on the chosen date, each later stage starts when
    ''' the one before ends, and every stage gets the same duration in days with no overlap. The
    ''' list must hold at least one stage.
    ''' </summary>
    Private Sub WizardTimeStages(ByRef FRM As FRM_Wizard, ByRef ST As List(Of MOD_StageClass.Stage))

        Dim nST As Integer = ST.Count - 1
        ST(0).Stage_StartDate = FRM.DATE_1.Value
        ST(0).Stage_Duration = FRM.TXT_DUR.Text
        ST(0).Stage_Overlap = 0
        ' For example, a duration of 7 gives stage 0 days 0 to 7 and stage 1 days 7 to 14.
        ST(0).Stage_EndDate = DateAdd(DateInterval.Day, ST(0).Stage_Duration, ST(0).Stage_StartDate)

        Dim i As Integer
        If nST > 0 Then
            For i = 1 To nST

                ST(i).Stage_StartDate = ST(i - 1).Stage_EndDate
                ST(i).Stage_Duration = FRM.TXT_DUR.Text
                ST(i).Stage_Overlap = 0
                ST(i).Stage_EndDate = DateAdd(DateInterval.Day, ST(i).Stage_Duration, ST(i).Stage_StartDate)

            Next
        End If

    End Sub


    ''' <summary>
    ''' Sets the soil-code options of every stage on every wall from the selected radio button.
    ''' CodeIndex and CodeCaseN are passed ByRef, so the caller sees any index taken from the combo
    ''' boxes. Any exception ends the method silently, keeping whatever was already written.
    ''' </summary>
    Private Sub Wizard_GenerateSoilCodes(ByRef FRM As FRM_Wizard, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CodeIndex As Integer, ByRef CodeCaseN As Integer)
        Dim iST As Integer
        Dim nST As Integer
        Dim onePerStage As Boolean = True
        Dim useAllCodes As Boolean = False
        Dim onesoilCodeAllDS As Boolean = False
        ' The section is unlinked before any code settings are applied.
        DS.LinkToDesignSection = False
        DS.LinkIndex = -1

        Try
            Dim Soil_Code_Dim = MOD_SoilCodes.UserSoilCodes.GetUpperBound(0)

            'all
            If FRM.RB_Code_No.Checked Then
                onesoilCodeAllDS = False
            End If
            ' The checks run in order, so if several buttons were checked the last one would win.
            ' This option keeps the caller's CodeIndex.
            If FRM.RB_Code_ALLinDS.Checked Then
                onesoilCodeAllDS = True
            End If
            ' "All in one" is the only option that leads to the multiple-code branch below.
            If FRM.RB_Code_AllinOne.Checked Then
                CodeIndex = FRM.CBX_SoilCode.SelectedIndex
                onesoilCodeAllDS = False
                useAllCodes = True
            End If

            If FRM.RB_Code_OneCase.Checked Then
                onesoilCodeAllDS = True
                useAllCodes = False
                CodeIndex = FRM.CBX_SoilCode.SelectedIndex
                CodeCaseN = FRM.CBX_SoilCodeCase.SelectedIndex
            End If


            ' Single-code path: each stage stores the flags, index and case, and its multiple-code
            ' arrays are resized to the user code count and cleared.
            If useAllCodes = False Then
                nST = DS.GetNumberOfStages
                Dim iw As Integer
                Dim iC As Integer
                For iw = 0 To DS.GetNumberOfWalls()
                    For iST = 0 To nST
                        DS.Staging(iw).S(iST).SoilCode_Use = onesoilCodeAllDS
                        DS.Staging(iw).S(iST).UseMultipleCodes = useAllCodes
                        DS.Staging(iw).S(iST).SoilCode_Index = CodeIndex
                        DS.Staging(iw).S(iST).SoilCode_Case = CodeCaseN

                        ReDim Preserve DS.Staging(iw).S(iST).Mult_Codes(UserSoilCodes.GetUpperBound(0))
                        ReDim Preserve DS.Staging(iw).S(iST).Mult_CodesIsIncluded(UserSoilCodes.GetUpperBound(0))
                        For iC = 0 To UserSoilCodes.GetUpperBound(0)
                            DS.Staging(iw).S(iST).Mult_Codes(iC) = False
                            DS.Staging(iw).S(iST).Mult_CodesIsIncluded(iC) = False
                        Next
                    Next
                Next
            Else
                ' Multiple-code path: the user code list is resized to the number of cases of the
                ' chosen code, and entries beyond it are dropped.
                Soil_Code_Dim = MOD_SoilCodes.SoilCodes(CodeIndex).S.GetUpperBound(0)
                onesoilCodeAllDS = False
                useAllCodes = True
                ReDim Preserve MOD_SoilCodes.UserSoilCodes(Soil_Code_Dim)
                'creates a user code equal to 'soilcodes' with only first case use
                For iST = 0 To Soil_Code_Dim
                    ' Each user code entry k takes the chosen code's name and a single case equal
                    ' to that code's case k. A code with three cases therefore becomes three
                    ' one-case user codes.
                    MOD_SoilCodes.UserSoilCodes(iST).Name = MOD_SoilCodes.SoilCodes(CodeIndex).Name
                    ReDim Preserve MOD_SoilCodes.UserSoilCodes(iST).S(0)
                    MOD_SoilCodes.UserSoilCodes(iST).S(0) = MOD_SoilCodes.SoilCodes(CodeIndex).S(iST)
                Next

                nST = DS.GetNumberOfStages
                Soil_Code_Dim = MOD_SoilCodes.UserSoilCodes.GetUpperBound(0)
                ' The case is reset to 0 because each generated user code holds only one case, and
                ' this value goes back to the caller.
                CodeCaseN = 0


                Dim iw As Integer
                Dim iC As Integer
                For iw = 0 To DS.GetNumberOfWalls()
                    For iST = 0 To nST
                        DS.Staging(iw).S(iST).SoilCode_Use = onesoilCodeAllDS
                        DS.Staging(iw).S(iST).UseMultipleCodes = useAllCodes
                        DS.Staging(iw).S(iST).SoilCode_Index = CodeIndex
                        DS.Staging(iw).S(iST).SoilCode_Case = CodeCaseN
                        ReDim Preserve DS.Staging(iw).S(iST).Mult_Codes(Soil_Code_Dim)
                        ReDim Preserve DS.Staging(iw).S(iST).Mult_CodesIsIncluded(Soil_Code_Dim)
                        ' Every generated user code is marked used and included on every stage.
                        For iC = 0 To Soil_Code_Dim
                            DS.Staging(iw).S(iST).Mult_Codes(iC) = True
                            DS.Staging(iw).S(iST).Mult_CodesIsIncluded(iC) = True
                        Next
                    Next
                Next

            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region


End Class
