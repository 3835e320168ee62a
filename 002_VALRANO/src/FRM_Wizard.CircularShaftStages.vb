' Generates the construction stages for a circular shaft in the wizard, including the ground
' surfaces, which supports are active at each stage, earth pressure methods and water settings. It
' then optionally adds liner wall elements, ring walers and a cap beam. The main routine calls the
' liner-section helper before building stages, so a liner wall-section index exists by the time
' liner elements are created at the end. DS.Supports decides how many stages there are and which
' stage activates each support. That activation pattern in turn sets how far down each liner
' element reaches.
Imports VALRANO.MOD_3D_Project
Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills ST.S and DS from the wizard form. With S supports, the zero level and a supported
    ''' wall, stages alternate between excavating below the next support and installing that support
    ''' at the same ground level, followed by a final stage at full depth; for S = 3 that gives
    ''' stages 0 to 7.
    ''' </summary>
    Private Sub WizardStagesCircularWithLiners(ByRef FRM As FRM_Wizard, _
                                               ByRef ST As StageHolder, _
                                               ByRef INF As ProjectInformation, _
                                               ByRef DS As DesignSection, _
                                               ByRef UseConvB As Boolean, _
                                               ByRef UseParatieB As Boolean, _
                                               ByRef P3 As Project3D_Deep)

        Dim N As Integer
        ' Code of the earth pressure method picked in CBX_Classical; selections 3 and 4 leave it
        ' at 0. It is passed to Update_Calc_CommandNewDS, and offset by 1000 for
        ' Apply_CalculationMethod.
        Dim PCODE As Integer
        Dim i, IS1, j As Integer
        ' NPWMAX1 is the index of the last stage, so ST.S holds NPWMAX1 + 1 stages; LEADZ counts
        ' which support level the current excavation stage lies below.
        Dim NPWMAX1, NPWMAX2, NPWMAX3, LEADZ As Integer
        Dim NPWACTIVE As Integer
        Dim YU, LO, AL, AR, WT, WB, HL, HR As Double
        Dim NCreated As Boolean = False
        ' Becomes 1 for a supported wall, so the support loop skips the install stage copied right
        ' after the first excavation stage.
        Dim PROV As Integer

        'Liner os the first Wall section
        Dim NumberOfLinerElements As Integer
        Dim UseConv As Boolean = UseConvB
        Dim UseParatie As Boolean = UseParatieB

        '**********************************************************************************************************************************************************************************************************************
        Select Case FRM.CBX_Classical.SelectedIndex
            Case Is = 0
                PCODE = 6
            Case Is = 1
                PCODE = 3
            Case Is = 2
                PCODE = 2
            Case 5, 6 ' German EAB (method 10)
                PCODE = 78
            Case 7 ' WMATA (method 11)
                PCODE = 79
        End Select
        '   ------------------------------------------------------------------------
        DS.UseSprings = UseParatie
        DS.UseConventional = UseConv
        YU = INF.Left
        LO = INF.Right
        WT = ST.MyWall.Top
        WB = ST.MyWall.X
        ' The right-hand ground starts at the far face of the wall (wall X plus section width);
        ' the excavated left side runs from INF.Left to the wall X held in WB.
        HR = ST.MyWall.X + P3.WallSections(ST.MyWall.MyWallIndex).GetSectionWidth
        AL = FRM.TXT_Angle.Text
        AL = AL * Math.PI / 180
        NCreated = True
        '**********************************************************************************************************************************************************************

        PROV = 0
        Dim TypeLiner As Integer = 0
        ' Runs first so TypeLiner holds a valid liner wall-section index before the liner elements
        ' are built further down.
        If FRM.CHK_ConstructLiners.Checked = True Then
            Wizard_GenerateLinerSection(FRM, _
                         P3.WallSections, _
                         TypeLiner, _
                         DS)
        End If


        Try
            Try
                ' One stage per support; if DS.Supports cannot be read, the count falls back to 0.
                NPWMAX1 = DS.Supports.Count - 1 + 1
            Catch ex As Exception
                NPWMAX1 = 0
            End Try
            If FRM.CHK_IncludeZeroLevel.Checked Then
                NPWMAX1 = NPWMAX1 + 1
            End If
            ' A supported wall adds a second stage per support, giving each support an excavation
            ' stage and an install stage. Example: 3 supports with the zero level gives 3 + 1 + 3
            ' = 7, so stages 0 to 7.
            If FRM.RB_Cantilever.Checked = False Then
                If NCreated Then
                    NPWMAX1 = NPWMAX1 + (DS.Supports.Count - 1 + 1)
                    PROV = PROV + 1
                    NCreated = True
                End If
            End If

            ' ST.S is rebuilt from scratch; each new stage takes the design section's default
            ' methods and is marked uncalculated so results are recomputed.
            ST.S.Clear()
            For i = 0 To NPWMAX1
                Dim MyStageADD As New Stage()
                MyStageADD.SetDefaultStageMethods(DS, i, 0)
                MyStageADD.Name = "Stage " & i
                With MyStageADD
                    .IsCalculated = False
                    .SlopeStabIsCalculated = False
                    .CostIsCalculated = False
                    .Multi_Fixed = True
                    ST.S.Add(MyStageADD)
                End With
            Next i
            N = 0
            ' Stage 0 is the untouched ground: both sides sit flat at the wall top WT, and N moves
            ' the first excavation stage to index 1.
            If FRM.CHK_IncludeZeroLevel.Checked = True Then
                ReDim ST.S(N).SurfaceL(1)
                ReDim ST.S(N).SurfaceR(1)
                ST.S(N).SurfaceL(0).X = INF.Left                    'Left side of surface
                ST.S(N).SurfaceL(0).Y = WT                          'Left side of surface  
                ST.S(N).SurfaceL(1).X = WB
                ST.S(N).SurfaceL(1).Y = WT
                ST.S(N).SurfaceR(0).X = HR
                ST.S(N).SurfaceR(0).Y = WT
                ST.S(N).SurfaceR(1).X = LO
                ST.S(N).SurfaceR(1).Y = ST.S(N).SurfaceR(0).Y
                N = N + 1
            End If

            '***************************************************************************************** 
            Dim TEMP As Double
            ' Depth of the first excavation below WT: the cantilever depth text, the first grid
            ' row when levels are given by depth, or the full depth TXT_D for a cantilever.
            TEMP = FRM.TXT_CantD.Text
            If FRM.RB_SUP_EL2.Checked = True Then TEMP = FRM.DGR(1, 0).Value
            If FRM.RB_Cantilever.Checked = True Then TEMP = FRM.TXT_D.Text
            ' Covers the case of only one stage after the zero level, for example a cantilever
            ' with no supports: the left side is excavated straight to TEMP while the right side
            ' stays at WT.
            If NPWMAX1 = N Then
                ReDim Preserve ST.S(N).SurfaceL(1)
                ReDim Preserve ST.S(N).SurfaceR(1)

                ST.S(N).SurfaceL(0).X = INF.Left                    'Left side of surface
                ST.S(N).SurfaceL(0).Y = WT - TEMP                   'Left side of surface  
                ST.S(N).SurfaceL(1).X = WB
                ST.S(N).SurfaceL(1).Y = ST.S(N).SurfaceL(0).Y
                ST.S(N).SurfaceR(0).X = HR
                ST.S(N).SurfaceR(0).Y = WT
                ST.S(N).SurfaceR(1).X = LO
                ST.S(N).SurfaceR(1).Y = ST.S(N).SurfaceR(0).Y

            End If

            If FRM.RB_Cantilever.Checked = False Then

                If NPWMAX1 > N Then

                    ' All remaining stages get two-point surfaces before any are written, because
                    ' the copy steps below read from the previous stage.
                    For i = N To NPWMAX1
                        ReDim Preserve ST.S(i).SurfaceR(1)
                        ReDim Preserve ST.S(i).SurfaceL(1)
                    Next i

                    'O Diaforismos meta to 'stending ginetai me mono tin Amaxa pleura, diladi diplasiase panta 
                    'o arithmos twn aristerwn kai deksiwn shmeiwn
                    YU = TEMP
                    ST.S(N).SurfaceL(0).X = INF.Left                    'Left side of surface
                    ST.S(N).SurfaceL(0).Y = WT - YU                    'Left side of surface  
                    ST.S(N).SurfaceL(1).X = WB
                    ST.S(N).SurfaceL(1).Y = ST.S(N).SurfaceL(0).Y
                    ST.S(N).SurfaceR(0).X = HR
                    ST.S(N).SurfaceR(0).Y = WT
                    ST.S(N).SurfaceR(1).X = LO
                    ST.S(N).SurfaceR(1).Y = ST.S(N).SurfaceR(0).Y

                    ' The first excavation stage N is duplicated into N + 1, which becomes the
                    ' stage where the first support is installed at the same ground level.
                    i = N
                    If NCreated Then

                        'paei sto prwto created apo ton wizard stage
                        'pou einai ekeino pou nychi othoni (dld pou yparxei dynkisi)
                        NPWMAX2 = ST.S(i).SurfaceL.GetUpperBound(0)
                        NPWMAX3 = ST.S(i).SurfaceR.GetUpperBound(0)
                        i = i + 1
                        ReDim Preserve ST.S(i).SurfaceL(NPWMAX2)
                        ReDim Preserve ST.S(i).SurfaceR(NPWMAX3)
                        For j = 0 To NPWMAX2
                            ST.S(i).SurfaceL(j).X = ST.S(i - 1).SurfaceL(j).X
                            ST.S(i).SurfaceL(j).Y = ST.S(i - 1).SurfaceL(j).Y
                        Next
                        For j = 0 To NPWMAX3
                            ST.S(i).SurfaceR(j).X = ST.S(i - 1).SurfaceR(j).X
                            ST.S(i).SurfaceR(j).Y = ST.S(i - 1).SurfaceR(j).Y
                        Next
                    End If


                    LEADZ = 0
                    ' i is also advanced inside the body, so only excavation stages start a pass.
                    ' With N = 1, PROV = 1 and NPWMAX1 = 7, it sets stages 3 and 5 and copies them
                    ' into 4 and 6, leaving stage 7 for the final depth.
                    For i = (N + 1 + PROV) To (NPWMAX1 - 1)
                        ST.S(i).SurfaceL(0).X = INF.Left                    'Left side of surface
                        ST.S(i).SurfaceL(1).X = WB
                        ST.S(i).SurfaceR(1).Y = WT
                        ST.S(i).SurfaceR(0).X = HR
                        ST.S(i).SurfaceR(0).Y = WT
                        ST.S(i).SurfaceR(1).X = INF.Right
                        ST.S(i).SurfaceR(1).Y = WT

                        If i <= (N + 1 + PROV) Then
                            IS1 = 1
                        Else
                            IS1 = 0
                        End If

                        'contonei ta NPWMAX1 stands ano kai kato ws prosimo arithmo 
                        If NCreated = False Then
                            LEADZ = (i - N - 2 * PROV) + IS1 * PROV
                        Else
                            LEADZ = LEADZ + 1
                        End If

                        'edw tha mpei to katw meros tou programmatos pou kanei to 'stending ston prwto ano kato stage
                        If FRM.RB_SUP_EL1.Checked = True Then
                            'm stands = instance yparkseis
                            YU = FRM.TXT_h2.Text
                            ' From elevations, the level is the support's Z minus h2; by depth, it
                            ' is WT minus grid row LEADZ. LEADZ is 1 on the first pass because
                            ' support 0 was handled by stage N.
                            ST.S(i).SurfaceL(0).Y = DS.Supports(LEADZ).Z - YU
                        ElseIf FRM.RB_SUP_EL2.Checked Then
                            'm stands = instance yparkseis
                            ST.S(i).SurfaceL(0).Y = WT - FRM.DGR(1, LEADZ).Value
                        End If

                        ST.S(i).SurfaceL(1).Y = ST.S(i).SurfaceL(0).Y

                        If NCreated Then
                            'paei sto prwto created apo ton wizard stage
                            'pou einai ekeino pou nychi othoni (dld pou yparxei dynkisi)
                            NPWMAX2 = ST.S(i).SurfaceL.GetUpperBound(0)
                            NPWMAX3 = ST.S(i).SurfaceR.GetUpperBound(0)
                            ' Copies this excavation stage into the next one, the install stage
                            ' for support LEADZ, and moves i onto it so the For step lands on the
                            ' next excavation stage.
                            i = i + 1
                            ReDim Preserve ST.S(i).SurfaceL(NPWMAX2)
                            ReDim Preserve ST.S(i).SurfaceR(NPWMAX3)
                            For j = 0 To NPWMAX2
                                ST.S(i).SurfaceL(j).X = ST.S(i - 1).SurfaceL(j).X
                                ST.S(i).SurfaceL(j).Y = ST.S(i - 1).SurfaceL(j).Y
                            Next
                            For j = 0 To NPWMAX3
                                ST.S(i).SurfaceR(j).X = ST.S(i - 1).SurfaceR(j).X
                                ST.S(i).SurfaceR(j).Y = ST.S(i - 1).SurfaceR(j).Y
                            Next
                        End If


                    Next i

                    ' The last stage is excavated on the left to the full depth TXT_D below WT,
                    ' with the right side left at WT.
                    i = NPWMAX1
                    ST.S(i).SurfaceL(0).X = INF.Left                    'Left side of surface
                    ST.S(i).SurfaceL(0).Y = WT - FRM.TXT_D.Text         'Left side of surface  
                    ST.S(i).SurfaceL(1).X = WB
                    ST.S(i).SurfaceL(1).Y = WT - FRM.TXT_D.Text
                    ReDim ST.S(i).SurfaceR(1)
                    ST.S(i).SurfaceR(0).X = HR
                    ST.S(i).SurfaceR(0).Y = WT
                    ST.S(i).SurfaceR(1).X = LO
                    ST.S(i).SurfaceR(1).Y = WT
                End If

                Dim SupportsFound As Boolean = True
                ' Support 0's IsActive bound shows whether the supports carry per-stage flags. If
                ' reading it fails, no activation or method is set and the later water capping is
                ' skipped.
                Try
                    NPWACTIVE = DS.Supports(0).IsActive.GetUpperBound(0)
                Catch ex As Exception
                    NPWACTIVE = -1
                    SupportsFound = False
                End Try

                If SupportsFound Then
                    '************************************************************************************************
                    '   FIRST STEP PUT ALL SUPORTS ON ALL STAGES
                    '***********************************************************************************************
                    If NCreated = True Then
                        ' Every support starts active on every stage; the next loop then switches
                        ' support j off for stages 0 to N + 2j. With N = 1, supports 0, 1 and 2
                        ' become active at stages 2, 4 and 6, which are the install stages.
                        For i = 0 To NPWMAX1
                            For j = 0 To DS.Supports.Count - 1
                                DS.Supports(j).IsActive(i) = True
                            Next
                        Next

                        '************************************************************************************************
                        '   SECOND STEP
                        '***********************************************************************************************
                        For j = 0 To DS.Supports.Count - 1

                            For i = N + j * 2 To 0 Step -1
                                DS.Supports(j).IsActive(i) = False
                            Next
                        Next

                    Else
                        '   FIRST STEP
                        For i = N + 1 To NPWMAX1
                            For j = 0 To i - 1 - N
                                DS.Supports(j).IsActive(i) = True
                            Next
                            For j = i To NPWMAX1 - 1 - N
                                DS.Supports(j).IsActive(i) = False
                            Next
                        Next
                    End If


                    ' Each stage with at least one active support gets the chosen method exactly
                    ' once because of Exit For. Stages without supports, such as 0 and 1, keep
                    ' their defaults, and a failure on one stage is swallowed so the rest still
                    ' run.
                    For i = 0 To NPWMAX1
                        Try
                            For j = 0 To DS.Supports.Count - 1
                                If DS.Supports(j).IsActive(i) Then
                                    Call MOD_DeepCommandCenter.DeepCommandCenters.Update_Calc_CommandNewDS(DS, _
                                                                i, _
                                                                PCODE, _
                                                                True, _
                                                                0, _
                                                                False, _
                                                                False, _
                                                                0, _
                                                                0)
                                    ' the driving pressures of the choice (calculation method 1000 + PCODE); WMATA with its beam analysis
                                    Call New MOD_DeepCommandCenter.DeepCommandCenters().Apply_CalculationMethod(1000 + PCODE, DS, i, i)
                                    ' Method code 79 also sets that stage's wall beam analysis
                                    ' type to 4.
                                    If PCODE = 79 Then DS.Staging(0).S(i).WallBeamAnalysisType = 4
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If

            '**********************************************************************************************
            ST.Water.OptionDewaterOnBothSides = False
            DS.UseConventional = UseConv
            DS.UseSprings = UseParatie
            ' Every stage gets the same excavation water level from TXT_GWT and the one-based
            ' water method from the combo box; Type ends as 2 because the later assignment
            ' replaces the earlier 0.
            For i = 0 To NPWMAX1
                ST.S(i).Water.Zexc = FRM.TXT_GWT.Text
                ST.S(i).Water.Mode = Me.CBX_WaterMethod.SelectedIndex + 1
                ST.S(i).Water.Type = 0
                ST.S(i).Water.Dexc = 0
                ST.S(i).Water.UseLining = False
                ST.S(i).Water.UpdatePressures = True
                If UseParatie Then
                    ST.S(i).Water.Mode = Me.CBX_WaterMethod.SelectedIndex + 1
                End If
                ST.S(i).Water.Type = 2
            Next

            ' Water level Z is capped at the left ground surface, so water never stands above that
            ' stage's excavated ground.
            If FRM.RB_Cantilever.Checked Then
                For i = 0 To NPWMAX1
                    ST.S(i).Water.Z = Math.Min(ST.S(i).SurfaceL(0).Y, ST.S(i).Water.Z)
                Next
            Else
                If Not (NPWACTIVE < 0) Then
                    For i = 0 To NPWMAX1
                        ST.S(i).Water.Z = Math.Min(ST.S(i).SurfaceL(0).Y, ST.S(i).Water.Z)
                    Next
                End If
            End If

        Catch ex As Exception
            ' Any staging failure is shown in a message box, and the wall element, waler and cap
            ' beam steps below still run.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ":  WIZARD ERROR")
        End Try

        'Initialize Wall Elements 
        DS.WallElements.Clear()

        'CHK_ConstructLiners
        Dim WallElement As MOD_WallElements.WallElement
        Dim StageMinY As Integer = 0
        ' One liner element per support, stacked down the wall. Each starts where the previous one
        ' ended, or at the wall top for the first, and ends at the left ground level of the first
        ' stage where its support is active. With the stages above, liner 0 ends at the first
        ' excavation level.
        If FRM.CHK_ConstructLiners.Checked = True AndAlso DS.Supports.Count <> 0 Then
            'add liner 
            NumberOfLinerElements = DS.Supports.Count - 1
            Dim NodeX, TopY, BottomY As Double
            ' Liners sit on the excavated side, one liner width left of the wall X.
            NodeX = ST.MyWall.X - P3.WallSections(TypeLiner).W
            For i = 0 To NumberOfLinerElements

                WallElement = New MOD_WallElements.WallElement

                DS.WallElements.Add(WallElement)
                StageMinY = 0
                ' StageMinY stays 0 if the support is never active, so that element ends at stage
                ' 0's ground, the wall top.
                For j = 0 To DS.GetNumberOfStages
                    If DS.Supports(i).IsActive(j) Then
                        StageMinY = j
                        Exit For
                    End If
                Next
                TopY = ST.MyWall.Top
                BottomY = ST.S(StageMinY).SurfaceL(0).Y
                If i > 0 Then TopY = DS.WallElements(i - 1).Bottom
                ' The placeholder added above is replaced by an element built with its name, first
                ' stage and geometry, and it uses the liner section on every stage.
                DS.WallElements(i) = New MOD_WallElements.WallElement("Liner" & i, 0, StageMinY, DS, NodeX, TopY, BottomY)
                DS.WallElements(i).WallIndex = 0
                For j = 0 To DS.GetNumberOfStages
                    DS.WallElements(i).WallProperty(j) = TypeLiner
                Next j
                'ASSUME TOP OF WALL
                DS.WallElements(i).PositionOption = -1
                ' With the tension gap option, each liner becomes a slave element and the design
                ' section is set to allow no tension.
                If FRM.CHK_LinerTensionGap.Checked Then DS.WallElements(i).IsSlave = True
            Next
        End If
        If FRM.CHK_LinerTensionGap.Checked Then DS.OptionNoTension = True

        ' Without circular walers, the supports are removed after they have already shaped the
        ' stages and liners. Otherwise each support gets the ring waler section index, clamped to
        ' at least 0, and an angle of 180.
        If FRM.CHK_CircularWalers.Checked = False Then
            DS.Supports.Clear()
        ElseIf DS.Supports.Count <> 0 Then
            Dim WallProperty As Integer = 0
            Call Wizard_GenerateRingWalerSection(FRM, _
                             MOD_WaleBeams.WaleSupports, _
                             P3.WaleSections, _
                             WallProperty, _
                             DS)
            WallProperty = Math.Max(WallProperty, 0)
            For i = 0 To DS.Supports.Count - 1
                DS.Supports(i).Index = WallProperty
                DS.Supports(i).Angle = 180
            Next
        End If
        If FRM.CHK_CreateCapBeam.Checked Then Call Wizard_GenerateRingCapBeam(FRM, DS, P3.WallSections)
    End Sub

    ''' <summary>
    ''' Returns in iLiner the index of a liner wall section (WallType 4) whose width matches
    ''' TXT_LinerThick, appending a new section when none matches. W is passed ByRef so the enlarged
    ''' array reaches the caller.
    ''' </summary>
    Private Sub Wizard_GenerateLinerSection(ByRef FRM As FRM_Wizard, _
                                            ByRef W() As MOD_Walls.Wall, _
                                            ByRef iLiner As Integer, _
                                            ByRef DS As DesignSection)
        iLiner = -1
        Dim i As Integer
        Dim LinerThick As Double = TXT_LinerThick.Text
        Dim NumberOfWallTypes As Integer
        For i = 0 To W.GetUpperBound(0)
            If W(i).WallType <> 4 Then Continue For
            ' Widths are compared after rounding to 3 decimals, so 0.3 and 0.3004 share a section
            ' and repeated wizard runs reuse it instead of adding another.
            If Math.Round(W(i).W, 3) = Math.Round(LinerThick, 3) Then
                iLiner = i
                Exit Sub
            End If
        Next

        'Add a new liner wall section
        NumberOfWallTypes = W.GetUpperBound(0) + 1
        ' Grows the array by one; the new last slot holds the liner.
        ReDim Preserve W(NumberOfWallTypes)

        ' The new section starts as a copy of section 0, then its name, type and width are
        ' overwritten.
        MOD_Walls.CopyWallSection(W(0), W(NumberOfWallTypes), False, False, False)
        W(NumberOfWallTypes).Name = "LINER " & LinerThick & Project3D.GeneralInfo.UnitL
        W(NumberOfWallTypes).WallType = 4
        W(NumberOfWallTypes).WallTypeClassIndex = 20
        W(NumberOfWallTypes).W = LinerThick
        ' Diaphragm thickness is the liner thickness converted by ConvDX. Area and inertia follow
        ' a solid rectangle of width Bf: for Bf = 1 and H = 0.3, A = 0.3 and Ixx = 1/12 x 1 x
        ' 0.027 = 0.00225.
        W(NumberOfWallTypes).Diaphragm(0).H = LinerThick / Project3D.GeneralInfo.ConvDX
        W(NumberOfWallTypes).Diaphragm(0).A = W(NumberOfWallTypes).Diaphragm(0).Bf * W(NumberOfWallTypes).Diaphragm(0).H
        W(NumberOfWallTypes).Diaphragm(0).Ixx = 1 / 12 * (W(NumberOfWallTypes).Diaphragm(0).Bf) * (W(NumberOfWallTypes).Diaphragm(0).H ^ 3)
        ' Top and bottom reinforcement counts are kept at 1 or more.
        W(NumberOfWallTypes).Diaphragm(0).RStop(0).N = Math.Max(W(NumberOfWallTypes).Diaphragm(0).RStop(0).N, 1.0)
        W(NumberOfWallTypes).Diaphragm(0).RSbot(0).N = Math.Max(W(NumberOfWallTypes).Diaphragm(0).RSbot(0).N, 1.0)
        Call MOD_DesignSections.PassMultipleDiaphragmProperties(W(NumberOfWallTypes))
        iLiner = NumberOfWallTypes
    End Sub   'GenerateLinerSection


End Class
