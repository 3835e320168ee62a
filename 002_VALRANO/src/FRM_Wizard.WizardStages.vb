' Builds a wall's excavation stage sequence from the wizard's inputs. It sizes the stage list from
' the support count and draws each stage's left and right ground surfaces at the depth reached
' before the next support goes in. It also marks which supports are active in each stage and fills
' in per-stage water settings. Stage geometry is written into the StageHolder passed in, while
' support activation, calculation methods and wall-level water options go through the
' DesignSection. Excavation depths come from whichever support-elevation, segmented-wall or
' tiered-wall option is selected on the form, and raker supports add a berm with a sloped face to
' the excavated side. Errors inside the main block are shown in a message box, and the wall-level
' water setup after it still runs.
Imports VALRANO.ModMain


Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Every input is read from form controls at call time, and all parameters are passed ByRef so
    ''' the stages are edited in place.
    ''' </summary>
    Private Sub WizardStages(ByRef FRM As FRM_Wizard, ByRef ST As StageHolder, ByRef INF As ProjectInformation, ByRef DS As DesignSection, ByRef UseConvB As Boolean, ByRef UseParatieB As Boolean, ByRef P3 As Project3D_Deep)

        Dim i, k As Integer
        Dim sup_count, NsupDeep As Integer
        Dim nDeep_CB As Integer
        Dim SL, SR, Wtopx, WBX2, Wtop, Ang, BearD As Double
        Dim DrvType As Integer
        Dim SegmentedWall As Boolean
        Dim Z1 As Double
        Dim FC1 As Double, FC2 As Double, DSup As Double, DTieSeg As Double, EmbedSeg As Double
        Dim Iacts, n1, n2, i1 As Integer
        Dim BX, WSR As Double


        ' Maps the classical method choice to the driving pressure type used by the calculation
        ' calls further down; index 4 or no selection leaves DrvType at 0.
        Select Case FRM.CBX_Classical.SelectedIndex
            Case 0
                DrvType = 6
            Case 1
                DrvType = 3
            Case 2
                DrvType = 2
            Case 3
                DrvType = 60
            Case 5, 6 ' German EAB (method 10)
                DrvType = 78
            Case 7 ' WMATA (method 11)
                DrvType = 79
        End Select

        DS.UseSprings = UseParatieB
        DS.UseConventional = UseConvB
        ' These three reads, and the angle read below, sit outside the Try, so non-numeric text
        ' throws straight to the caller even when the segmented-wall option is not chosen.
        DSup = CType(TXT_Seg_Di.Text, Double)
        DTieSeg = CType(TXT_SEG_Dtie.Text, Double)
        EmbedSeg = CType(TXT_SEG_Embed.Text, Double)

        SL = INF.Left
        SR = INF.Right

        Wtop = ST.MyWall.Top
        Wtopx = ST.MyWall.X
        ' Right face of the wall: its X plus the width of its section; right-side surfaces start
        ' here.
        WBX2 = ST.MyWall.X + P3.WallSections(ST.MyWall.MyWallIndex).GetSectionWidth
        Ang = CDbl(FRM.TXT_Angle.Text)
        ' Degrees to radians for Math.Tan; raker slopes below divide by |tan(Ang)|, so a zero
        ' angle gives an infinite toe X.
        Ang = Ang * System.Math.PI / 180.0

        ' True means each excavation stage is followed by a copy of itself, doubling the stages;
        ' it turns False only when the segmented-wall option is selected.
        SegmentedWall = True

        Try

            Try
                ' Equals the support count; if Supports is not set, the exception leaves zero.
                sup_count = DS.Supports.Count - 1 + 1
            Catch ex As Exception
                sup_count = 0
            End Try

            ' A leading unexcavated stage at the wall top is added when the zero level is
            ' included.
            If FRM.CHK_IncludeZeroLevel.Checked Then sup_count = sup_count + 1

            If FRM.RB_Cantilever.Checked Then

            Else
                If FRM.RB_SegmentedWall.Checked Then SegmentedWall = False
                If SegmentedWall Then
                    ' Example: 3 supports plus the zero level gives 4, then 7 here, so stages 0 to
                    ' 7 exist; NsupDeep moves the support loop past the copied first excavation
                    ' stage.
                    sup_count = sup_count + DS.Supports.Count - 1 + 1 'for segmented wall double the stages
                    NsupDeep = NsupDeep + 1
                    SegmentedWall = True
                End If
            End If

            ' Any existing stages are discarded and rebuilt from the form.
            ST.S.Clear()

            ' The bound is inclusive, so sup_count + 1 stages are created.
            For i = 0 To sup_count
                Dim MS As New Stage
                MS.SetDefaultStageMethods(DS, i, 0)
                MS.Name = "Stage " & CStr(i)
                MS.IsCalculated = False
                MS.SlopeStabIsCalculated = False
                MS.CostIsCalculated = False
                MS.Multi_Fixed = True
                ST.S.Add(MS)
            Next i

            nDeep_CB = 0


            ' Stage 0 becomes flat ground at Wtop on both sides; nDeep_CB counts such leading
            ' stages so later indices start after it.
            If FRM.CHK_IncludeZeroLevel.Checked Then

                ReDim ST.S(nDeep_CB).SurfaceL(1)
                ReDim ST.S(nDeep_CB).SurfaceR(1)

                ST.S(nDeep_CB).SurfaceL(0).X = INF.Left
                ST.S(nDeep_CB).SurfaceL(0).Y = Wtop
                ST.S(nDeep_CB).SurfaceL(1).X = Wtopx
                ST.S(nDeep_CB).SurfaceL(1).Y = Wtop


                ST.S(nDeep_CB).SurfaceR(0).X = WBX2
                ST.S(nDeep_CB).SurfaceR(0).Y = Wtop
                ST.S(nDeep_CB).SurfaceR(1).X = SR
                ST.S(nDeep_CB).SurfaceR(1).Y = ST.S(nDeep_CB).SurfaceR(0).Y
                nDeep_CB = nDeep_CB + 1

            End If
            'Set up Supports and digs
            Z1 = CDbl(FRM.TXT_CantD.Text)
            ' Z1 is the first excavation depth below Wtop; later checks override earlier ones, so
            ' cantilever, segmented and tiered settings take precedence over the support-elevation
            ' grid.
            If FRM.RB_SUP_EL2.Checked Then
                Z1 = CDbl(FRM.DGR(1, 0).Value)
            End If

            If FRM.RB_Cantilever.Checked Then
                Z1 = CDbl(FRM.TXT_D.Text)
            End If

            ' Segmented wall: the first dig reaches the support depth less the embedment.
            If FRM.RB_SegmentedWall.Checked Then Z1 = DSup - EmbedSeg


            If FRM.RB_TIERED.Checked Then
                If DGV_Tiers.Rows.Count > 0 Then

                    ' Tiered: tier table column 3 plus the h2c offset.
                    Z1 = CDbl(DGV_Tiers(3, 0).Value)
                    Z1 = Z1 + CDbl(TXT_h2c.Text)
                End If


            End If
            ' With no supports, the single excavation stage (0, or 1 after a zero level) is dug
            ' flat to Wtop - Z1 in one step.
            If sup_count = nDeep_CB Then 'NO STRUCTURE

                ReDim Preserve ST.S(nDeep_CB).SurfaceL(1)
                ReDim Preserve ST.S(nDeep_CB).SurfaceR(1)

                ST.S(nDeep_CB).SurfaceL(0).X = INF.Left
                ST.S(nDeep_CB).SurfaceL(0).Y = Wtop
                ST.S(nDeep_CB).SurfaceL(1).X = Wtopx
                ST.S(nDeep_CB).SurfaceL(1).Y = Wtop

                ST.S(nDeep_CB).SurfaceR(0).X = WBX2
                ST.S(nDeep_CB).SurfaceR(0).Y = Wtop - Z1
                ST.S(nDeep_CB).SurfaceR(1).X = SR
                ST.S(nDeep_CB).SurfaceR(1).Y = ST.S(nDeep_CB).SurfaceR(0).Y


            End If
            '****CANTILEVER

            If FRM.RB_Cantilever.Checked Then

            Else

                If sup_count > nDeep_CB Then

                    'dig all 
                    For i = nDeep_CB To sup_count
                        ' Raker stages need four right-side points (face, berm edge, slope toe,
                        ' boundary), others a flat two-point line; Preserve keeps points already
                        ' set.
                        If DS.Supports(0).Type = SupportType.Raker Then
                            ReDim Preserve ST.S(i).SurfaceR(3)
                        Else
                            ReDim Preserve ST.S(i).SurfaceR(1)
                        End If
                        ReDim Preserve ST.S(i).SurfaceL(1)
                    Next

                    ST.S(nDeep_CB).SurfaceL(0).X = INF.Left
                    ST.S(nDeep_CB).SurfaceL(0).Y = Wtop
                    ST.S(nDeep_CB).SurfaceL(1).X = Wtopx
                    ST.S(nDeep_CB).SurfaceL(1).Y = Wtop

                    ' SL is reused from here on as a depth below Wtop, no longer the left model
                    ' limit.
                    SL = Z1
                    If DS.Supports(0).Type <> SupportType.Raker Then
                        ST.S(nDeep_CB).SurfaceR(0).X = WBX2
                        ST.S(nDeep_CB).SurfaceR(0).Y = Wtop - SL
                        ST.S(nDeep_CB).SurfaceR(1).X = SR
                        ST.S(nDeep_CB).SurfaceR(1).Y = ST.S(nDeep_CB).SurfaceR(0).Y
                    End If


                    ' i marks the first excavation stage and moves to its copy below when stages
                    ' are doubled.
                    i = nDeep_CB
                    ' Berm for the first raker stage. Example: Wtop 0, Z1 2, Lb 3, D 8, 45°: face
                    ' at y -2, berm edge 3 to the right, toe at y -8 a further (-2 - -8)/1 = 6 to
                    ' the right, then flat to SR.
                    If DS.Supports(0).Type = SupportType.Raker Then

                        ST.S(i).SurfaceR(0).X = WBX2
                        ST.S(i).SurfaceR(0).Y = Wtop - SL
                        ST.S(i).SurfaceR(1).X = WBX2 + CDbl(FRM.TXT_Lb.Text)
                        ST.S(i).SurfaceR(1).Y = ST.S(i).SurfaceR(0).Y
                        ST.S(i).SurfaceR(2).Y = Wtop - CDbl(FRM.TXT_D.Text)
                        ST.S(i).SurfaceR(2).X = ST.S(i).SurfaceR(1).X + ((ST.S(i).SurfaceR(0).Y - ST.S(i).SurfaceR(2).Y) / Math.Abs(Math.Tan(Ang)))

                        ST.S(i).SurfaceR(3).Y = Wtop - CDbl(FRM.TXT_D.Text)
                        ST.S(i).SurfaceR(3).X = SR
                        ' BX is the berm-plus-slope width and WSR the room left to SR; if it fits,
                        ' a mirrored berm is added against SR with point 3 moved to SR - BX,
                        ' otherwise point 3 is raised to berm level at SR. Example: WBX2 0, SR 30,
                        ' BX 9, WSR 21, point 3 at x 21.
                        If FRM.CHK_UseRight.Checked Then 'Then draw Right Wall
                            BX = ST.S(i).SurfaceR(2).X - ST.S(i).SurfaceR(0).X
                            WSR = SR - ST.S(i).SurfaceR(2).X
                            If BX < WSR Then
                                ReDim Preserve ST.S(i).SurfaceR(5)
                                ST.S(i).SurfaceR(5).X = SR
                                ST.S(i).SurfaceR(5).Y = ST.S(i).SurfaceR(0).Y
                                ST.S(i).SurfaceR(4).X = ST.S(i).SurfaceR(5).X - CDbl(FRM.TXT_Lb.Text)
                                ST.S(i).SurfaceR(4).Y = ST.S(i).SurfaceR(5).Y
                                ST.S(i).SurfaceR(3).X = ST.S(i).SurfaceR(5).X - BX
                            Else
                                ST.S(i).SurfaceR(3).Y = ST.S(i).SurfaceR(0).Y
                            End If
                        End If

                    End If
                    ' Copies the stage just built into the next so the pair shares the same
                    ' ground; i is left on the copy.
                    If SegmentedWall Then
                        n1 = ST.S(i).SurfaceL.GetUpperBound(0)
                        n2 = ST.S(i).SurfaceR.GetUpperBound(0)
                        i = i + 1
                        ReDim Preserve ST.S(i).SurfaceL(n1), ST.S(i).SurfaceR(n2)
                        For i1 = 0 To n1
                            ST.S(i).SurfaceL(i1).X = ST.S(i - 1).SurfaceL(i1).X
                            ST.S(i).SurfaceL(i1).Y = ST.S(i - 1).SurfaceL(i1).Y
                        Next

                        For i1 = 0 To n2
                            ST.S(i).SurfaceR(i1).X = ST.S(i - 1).SurfaceR(i1).X
                            ST.S(i).SurfaceR(i1).Y = ST.S(i - 1).SurfaceR(i1).Y
                        Next
                    End If

                    Dim supIndex As Integer = 0


                    ' One stage per remaining support; the last stage (sup_count) is handled after
                    ' the loop.
                    For Iacts = nDeep_CB + 1 + NsupDeep To sup_count - 1

                        ST.S(Iacts).SurfaceL(0).X = INF.Left
                        ST.S(Iacts).SurfaceL(0).Y = Wtop
                        ST.S(Iacts).SurfaceL(1).X = Wtopx
                        ST.S(Iacts).SurfaceL(1).Y = Wtop

                        ' k is 1 only on the first pass.
                        If Iacts <= (nDeep_CB + 1 + NsupDeep) Then
                            k = 1
                        Else
                            k = 0
                        End If

                        ' When SegmentedWall is False, NsupDeep is 0 and supIndex is Iacts -
                        ' nDeep_CB, e.g. nDeep_CB 1 and Iacts 2 give support 1, since support 0's
                        ' depth was used at stage nDeep_CB; otherwise supIndex counts up from 1
                        ' per stage pair.
                        If Not SegmentedWall Then
                            supIndex = (Iacts - nDeep_CB) - (2 * NsupDeep) + k * NsupDeep
                        Else
                            supIndex = supIndex + 1

                        End If

                        If DS.Supports(0).Type <> SupportType.Raker Then
                            ST.S(Iacts).SurfaceR(0).X = WBX2
                            ' EL1 digs TXT_h2 below the support's Z, EL2 takes row supIndex of the
                            ' depth grid, and the segmented option offsets Z by tie depth and
                            ' embedment.
                            If FRM.RB_SUP_EL1.Checked Then
                                SL = CDbl(FRM.TXT_h2.Text) : ST.S(Iacts).SurfaceR(0).Y = DS.Supports(supIndex).Z - SL
                            ElseIf FRM.RB_SUP_EL2.Checked Then
                                ST.S(Iacts).SurfaceR(0).Y = Wtop - FRM.DGR(1, supIndex).Value
                            ElseIf FRM.RB_SegmentedWall.Checked Then
                                ST.S(Iacts).SurfaceR(0).Y = DS.Supports(supIndex).Z + DTieSeg - DSup + EmbedSeg
                            ElseIf FRM.RB_TIERED.Checked Then
                                ' Tiered: support Z less column 4, but never below the wall top
                                ' less the tier height in column 0; Y grows upward, so Max keeps
                                ' the shallower level.
                                FC1 = CDbl(DGV_Tiers(4, 0).Value)
                                FC2 = DS.Staging(0).MyWall.Top - DGV_Tiers(0, 0).Value
                                ST.S(Iacts).SurfaceR(0).Y = Math.Max((DS.Supports(supIndex).Z - FC1), FC2)
                            End If

                            ST.S(Iacts).SurfaceR(1).X = SR
                            ST.S(Iacts).SurfaceR(1).Y = ST.S(Iacts).SurfaceR(0).Y
                        End If


                        ' Same berm construction as the first raker stage, at this stage's level.
                        If DS.Supports(0).Type = SupportType.Raker Then

                            ST.S(Iacts).SurfaceR(0).X = WBX2
                            SL = CDbl(FRM.TXT_h2.Text)

                            If FRM.RB_SUP_EL1.Checked Then
                                ST.S(Iacts).SurfaceR(0).Y = DS.Supports(supIndex).Z - SL
                            ElseIf FRM.RB_SUP_EL2.Checked Then
                                ST.S(Iacts).SurfaceR(0).Y = Wtop - FRM.DGR(1, supIndex).Value
                            ElseIf FRM.RB_SegmentedWall.Checked Then
                                ST.S(Iacts).SurfaceR(0).Y = DS.Supports(supIndex).Z + DTieSeg - DSup + EmbedSeg
                            End If

                            ST.S(Iacts).SurfaceR(1).X = WBX2 + CDbl(FRM.TXT_Lb.Text)
                            ST.S(Iacts).SurfaceR(1).Y = ST.S(Iacts).SurfaceR(0).Y

                            ST.S(Iacts).SurfaceR(2).Y = Wtop - CDbl(FRM.TXT_D.Text)

                            ' With rakers to the same point, every toe reuses stage nDeep_CB's toe
                            ' X so all slopes end together.
                            If Not FRM.CHK_RakersToSamePoint.Checked Then
                                ST.S(Iacts).SurfaceR(2).X = ST.S(Iacts).SurfaceR(1).X + ((ST.S(Iacts).SurfaceR(0).Y - ST.S(Iacts).SurfaceR(2).Y) / Math.Abs(Math.Tan(Ang)))
                            Else
                                ST.S(Iacts).SurfaceR(2).X = ST.S(nDeep_CB).SurfaceR(2).X
                            End If


                            ST.S(Iacts).SurfaceR(3).Y = Wtop - CDbl(FRM.TXT_D.Text)
                            ST.S(Iacts).SurfaceR(3).X = SR

                            If FRM.CHK_UseRight.Checked Then 'Then draw Right Wall
                                BX = ST.S(Iacts).SurfaceR(2).X - ST.S(Iacts).SurfaceR(0).X
                                WSR = SR - ST.S(Iacts).SurfaceR(2).X
                                If BX < WSR Then
                                    ReDim Preserve ST.S(Iacts).SurfaceR(5)

                                    ST.S(Iacts).SurfaceR(5).X = SR
                                    ST.S(Iacts).SurfaceR(5).Y = ST.S(Iacts).SurfaceR(0).Y

                                    ST.S(Iacts).SurfaceR(4).X = ST.S(Iacts).SurfaceR(5).X - CDbl(FRM.TXT_Lb.Text)
                                    ST.S(Iacts).SurfaceR(4).Y = ST.S(Iacts).SurfaceR(5).Y

                                    ST.S(Iacts).SurfaceR(3).X = ST.S(Iacts).SurfaceR(5).X - BX
                                Else
                                    ST.S(Iacts).SurfaceR(3).Y = ST.S(Iacts).SurfaceR(0).Y
                                End If
                            End If

                        End If
                        ' Copies this stage into the next and advances Iacts, so with the For step
                        ' the loop moves two stages per support.
                        If SegmentedWall Then
                            n1 = ST.S(Iacts).SurfaceL.GetUpperBound(0)
                            n2 = ST.S(Iacts).SurfaceR.GetUpperBound(0)
                            Iacts = Iacts + 1
                            ReDim Preserve ST.S(Iacts).SurfaceL(n1), ST.S(Iacts).SurfaceR(n2)
                            For i1 = 0 To n1
                                ST.S(Iacts).SurfaceL(i1).X = ST.S(Iacts - 1).SurfaceL(i1).X
                                ST.S(Iacts).SurfaceL(i1).Y = ST.S(Iacts - 1).SurfaceL(i1).Y
                            Next


                            For i1 = 0 To n2
                                ST.S(Iacts).SurfaceR(i1).X = ST.S(Iacts - 1).SurfaceR(i1).X
                                ST.S(Iacts).SurfaceR(i1).Y = ST.S(Iacts - 1).SurfaceR(i1).Y
                            Next
                        End If

                    Next
                    ' The final stage is dug flat to full depth; ReDim without Preserve drops any
                    ' berm points, so raker walls end without a berm.
                    Iacts = sup_count
                    ST.S(Iacts).SurfaceL(0).X = INF.Left
                    ST.S(Iacts).SurfaceL(0).Y = Wtop
                    ST.S(Iacts).SurfaceL(1).X = Wtopx
                    ST.S(Iacts).SurfaceL(1).Y = Wtop

                    ReDim ST.S(Iacts).SurfaceR(1)
                    ST.S(Iacts).SurfaceR(0).X = WBX2

                    BearD = CDbl(FRM.TXT_D.Text)
                    ' Tiered problems take full depth from tier table column 0.
                    If FRM.MyProblemType = ProblemType_TieredWall Then
                        If DGV_Tiers.Rows.Count > 0 Then

                            BearD = CDbl(DGV_Tiers(0, 0).Value)
                        End If
                    End If


                    ST.S(Iacts).SurfaceR(0).Y = Wtop - BearD

                    ST.S(Iacts).SurfaceR(1).X = SR


                    ST.S(Iacts).SurfaceR(1).Y = ST.S(Iacts).SurfaceR(0).Y

                End If


                Try
                    ' Upper bound of the first support's activity array; if it is missing,
                    ' activation and calculation are skipped and the -1 later stops
                    ' excavation-side water levels being set.
                    Iacts = DS.Supports(0).IsActive.GetUpperBound(0)
                Catch ex As Exception

                    Iacts = -1
                    GoTo skip_update
                End Try

                ' All supports start active in every stage, then support k is switched off in
                ' stages 0 to nDeep_CB + 2k. Example: nDeep_CB 1 makes support 0 active from stage
                ' 2 and support 1 from stage 4, two apart to match the doubled stages.
                If SegmentedWall Then
                    For Iacts = 0 To sup_count

                        For k = 0 To DS.Supports.Count - 1
                            DS.Supports(k).IsActive(Iacts) = True
                        Next

                    Next

                    For k = 0 To DS.Supports.Count - 1
                        For Iacts = nDeep_CB + 2 * k To 0 Step -1
                            DS.Supports(k).IsActive(Iacts) = False

                        Next

                    Next
                Else


                    ' Segmented option: support k is active from stage k + 1 on, with no offset
                    ' for a zero level.
                    If FRM.RB_SegmentedWall.Checked Then
                        'First, all supports inactive
                        For k = 0 To DS.Supports.Count - 1
                            For Iacts = 0 To sup_count

                                DS.Supports(k).IsActive(Iacts) = False

                            Next
                        Next

                        For k = 0 To DS.Supports.Count - 1
                            For Iacts = k + 1 To sup_count

                                DS.Supports(k).IsActive(Iacts) = True

                            Next

                        Next

                    Else
                        ''new formulation (like slope shifting so far)
                        ''FIRST: all supports in stage 1 are active, all 0 inactive, there is +1 shift
                        ''after 1st, shift again by +1 
                        Dim deepShift As Integer = 1

                        For Iacts = deepShift + nDeep_CB To sup_count

                            For k = 0 To Iacts - deepShift - nDeep_CB
                                DS.Supports(k).IsActive(Iacts) = True
                            Next
                            For k = Iacts To sup_count - 1 - nDeep_CB
                                DS.Supports(k).IsActive(Iacts) = False
                            Next

                        Next

                    End If
                End If

                ' For each stage with any active support, the command data are updated and method
                ' 1000 + DrvType applied once; Exit For stops after the first active support. A
                ' failure in one stage is ignored and the next stage still runs.
                For Iacts = 0 To sup_count
                    Try

                        For k = 0 To DS.Supports.Count - 1
                            If DS.Supports(k).IsActive(Iacts) Then
                                MOD_DeepCommandCenter.DeepCommandCenters.Update_Calc_CommandNewDS(DS, Iacts, DrvType, True, 0, False, False, 0, 0)
                                ' the driving pressures of the choice (calculation method 1000 + DrvType); WMATA with its beam analysis
                                Call New MOD_DeepCommandCenter.DeepCommandCenters().Apply_CalculationMethod(1000 + DrvType, DS, Iacts, Iacts)
                                If DrvType = 79 Then DS.Staging(0).S(Iacts).WallBeamAnalysisType = 4

                                Exit For
                            End If
                        Next
                    Catch ex As Exception

                    End Try


                Next

            End If

skip_update:

            ' The bound is inclusive, so walls 0 to GetNumberOfWalls have the below-grade drive
            ' type cleared on every stage.
            For n1 = 0 To DS.GetNumberOfWalls()
                For i = 0 To sup_count
                    DS.Staging(n1).S(i).DriveType_PressuresBelowGrade = 0
                Next
            Next

            ' Sets the flags back to the values passed in, after the calculation calls above.
            DS.UseConventional = UseConvB
            DS.UseSprings = UseParatieB

            ' Each stage gets the groundwater level from TXT_GWT, a one-based mode from the
            ' water-method combo and arching turned on, creating arching settings where a stage
            ' has none.
            For i = 0 To sup_count
                ST.S(i).Water.Z = CDbl(FRM.TXT_GWT.Text)
                ST.S(i).Water.Mode = CBX_WaterMethod.SelectedIndex + 1
                ST.S(i).Water.Type = 0
                ST.S(i).Water.Dexc = 0.0
                ST.S(i).Water.UseLining = False
                ST.S(i).Water.UpdatePressures = True
                If ST.S(i).ArchingSettingsNL Is Nothing Then ST.S(i).ArchingSettingsNL = New ArchingEquationsLEM
                ST.S(i).ArchingSettingsNL.ConsiderArching = True

                If UseParatieB Then ST.S(i).Water.Mode = CBX_WaterMethod.SelectedIndex + 1
            Next
            ' Cantilever: excavation-side water is the lower of groundwater and the dig level at
            ' the wall face; the rest of the block is then skipped.
            If FRM.RB_Cantilever.Checked Then
                For i = 0 To sup_count

                    ST.S(i).Water.Zexc = Math.Min(ST.S(i).SurfaceR(0).Y, ST.S(i).Water.Z)
                Next

                Exit Try
            End If

            If Iacts < 0 Then Exit Try

            If DS.Supports(0).Type <> SupportType.Raker Then
                For i = 0 To sup_count

                    ST.S(i).Water.Zexc = Math.Min(ST.S(i).SurfaceR(0).Y, ST.S(i).Water.Z)
                Next
            Else

                ' Raker stages read point 3, the bottom beyond the slope; stages with two points,
                ' such as the final flat stage, throw on that index and fall back to point 1.
                ' Example: water at -3 and toe level -8 give Zexc -8.
                For i = 0 To sup_count

                    Try 'RAKE
                        ST.S(i).Water.Zexc = Math.Min(ST.S(i).SurfaceR(3).Y, ST.S(i).Water.Z) 'RIGHT SIDE ONLY - Set Water Level

                    Catch ex As Exception
                        ST.S(i).Water.Zexc = Math.Min(ST.S(i).SurfaceR(1).Y, ST.S(i).Water.Z) 'RIGHT SIDE ONLY - Set Water Level


                    End Try
                Next

            End If


        Catch ex As Exception
            ' Shows the full exception; execution continues with the wall-level water options
            ' below.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ":  WIZARD ERROR")

        End Try

        ST.Water.OptionDewaterOnBothSides = False


        ' Secant pile walls dewater on both sides; stages 1 to GetNumberOfStages get water type 1
        ' and their groundwater elevation set, leaving stage 0 as is.
        If P3.WallSections(ST.MyWall.MyWallIndex).WallType = E_WallType.SecantPileWall Then

            ST.Water.OptionDewaterOnBothSides = True
            If DS.GetNumberOfStages > 0 Then
                For i = 1 To DS.GetNumberOfStages
                    ST.S(i).Water.Type = 1
                    ST.S(i).Water.Dexc = 0.0
                    Set_GroundWaterEL(ST.Water, i, i, DS, 0)
                Next

            End If
        End If

        ' With a right wall, the water options are copied to the second staging and each stage's
        ' Zexc and Z are exchanged there, so it holds this wall's two levels reversed.
        If DS.UseRightWall Then
            CopyWater(ST.Water, DS.Staging(1).Water, True, False)

            For i = 0 To sup_count
                SwapValues(DS.Staging(1).S(i).Water.Zexc, DS.Staging(1).S(i).Water.Z)

            Next
        End If

    End Sub


End Class
