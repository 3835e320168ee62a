' Sets up a quay wall design section from the wizard form: it picks or creates a retaining wall
' section in the 3D project, optionally resizes it for the current problem type, and ties it to
' stage 0's wall. WizardSetupQuayProblem must run first because Wiz_Quay_CustomLines reads the
' wall index and height it stores. That method then builds the soil layer lines, four analysis
' stages, water unit weights, tidal and seismic settings and an optional mooring load.
' UpdateSoilList fills the soil combo boxes whose selected indexes Wiz_Quay_CustomLines shifts by
' one. Most inputs are form text converted implicitly to Double.
Imports System.Math
Imports VALRANO.MOD_Files
Imports VALRANO.MOD_Functions
Imports VALRANO.MOD_Settlement
Imports VALRANO.MOD_Undrtk
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_Staged_Analysis
Imports VALRANO.MOD_Tables
Imports VALRANO.MOD_Mes_Forms
Imports VALRANO.MOD_Strings
Imports VALRANO.MOD_Strings_GR
Partial Public Class FRM_Wizard
    Inherits Form

    ''' <summary>
    ''' Chooses the retaining wall section for this design section, offers to resize it when its
    ''' height differs from the form, then writes the wall settings into stage 0 and builds the
    ''' custom layer lines and stages.
    ''' </summary>
    Private Sub WizardSetupQuayProblem(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' A project without retaining wall sections gets the default one, on this section's wall.
        If P3.RT_WallSections.Count = 0 Then
            Dim RT0 As New RT_Wall With {.Name = "Quaywall 1"}
            Set_Default_RTwall(RT0, DS.Staging(0).MyWall, DS.ProjectInfo, P3)
            P3.RT_WallSections.Add(RT0)
        End If
        ' SelectedIndex is -1 when nothing is chosen, so the first wall section is used in that
        ' case.
        Dim IRT As Integer = Max(CBX_RT_WALL.SelectedIndex, 0)  'The index of the rt wall to be used with our problem
        Dim iParent As Integer = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
        Dim NN As Integer = MOD_DesignSectionClass.DesignSection.NumberOfParentDSusingSameRTwall(P3.DesignSections, iParent, IRT)
        ' When other parent design sections already use wall IRT, a copy is appended and used
        ' instead, so resizing below does not change their wall; IRT then points at the new last
        ' entry.
        If NN > 0 Then
            Dim RT As New RT_Wall
            Copy_RT_Wall(P3.RT_WallSections(IRT), RT)
            RT.Name = "Quaywall & " & P3.RT_WallSections.Count + 1
            P3.RT_WallSections.Add(RT)
            IRT = P3.RT_WallSections.Count - 1
        End If

        ' The comparison is exact, so any difference in the entered height triggers the question;
        ' non-numeric text fails the conversion.
        Dim RT_H_check As Double = TXT_Hwall.Text 'get from form
        Dim RT_H As Double = P3.RT_WallSections(IRT).H  'Gravity wall height from existing rt_wall
        If RT_H_check <> RT_H Then
            Dim sMsg As String = "Gravity wall height different than form value. Would you like to automatically have us size the gravity wall?"
            If MsgBox(sMsg, vbYesNo, MyProgName & ":  Gravity wall size") = vbYes Then

                Select Case MyProblemType

                    ' Worked case: H = 10 gives B = Round(8) = 8; with UnitSystem other than 1, Tt
                    ' = Th = 1.5, Xs = 1.5, Ys = 8.5 and Ts = Round(8 - 2 * 1.5, 3) = 5.
                    Case 14
                        P3.RT_WallSections(IRT).H = RT_H_check
                        P3.RT_WallSections(IRT).Type = 0
                        P3.RT_WallSections(IRT).B = Math.Round(0.8 * RT_H_check, 0)
                        If DS.ProjectInfo.UnitSystem = 1 Then
                            P3.RT_WallSections(IRT).Tt = 5
                            P3.RT_WallSections(IRT).Th = 5
                        Else
                            P3.RT_WallSections(IRT).Tt = 1.5
                            P3.RT_WallSections(IRT).Th = 1.5
                        End If
                        P3.RT_WallSections(IRT).Xs = P3.RT_WallSections(IRT).Tt
                        P3.RT_WallSections(IRT).Ys = P3.RT_WallSections(IRT).H - P3.RT_WallSections(IRT).Tt
                        P3.RT_WallSections(IRT).UseStem = True
                        P3.RT_WallSections(IRT).UseToe = True
                        P3.RT_WallSections(IRT).UseHeel = True
                        P3.RT_WallSections(IRT).UseKey = False
                        P3.RT_WallSections(IRT).UseBackSlope = False
                        P3.RT_WallSections(IRT).UseFrontSlope = False
                        P3.RT_WallSections(IRT).Ts = Math.Round(P3.RT_WallSections(IRT).B - 2 * P3.RT_WallSections(IRT).Xs, 3)

                    Case 15
                        Dim BL As New SegmentalBlock
                        BL.gamma = P3.Concrete(0).g
                        BL.h = TXT_BlockH.Text
                        BL.b = TXT_BlockWidth.Text
                        BL.Btop = BL.b
                        ' Only the offset is scaled by ConvLD; block height and width are taken as
                        ' entered.
                        BL.Offset = TXT_BlockOffset.Text : BL.Offset *= Project3D.GeneralInfo.ConvLD

                        Dim xD As Double = TXT_D.Text
                        P3.RT_WallSections(IRT).H = TXT_Hwall.Text
                        ' The wall is never shorter than the dredge depth: H = 8 with D = 10 gives
                        ' H = 10.
                        P3.RT_WallSections(IRT).H = Max(P3.RT_WallSections(IRT).H, xD)

                        P3.RT_WallSections(IRT).AutoGenBlockList(BL, True)
                        P3.RT_WallSections(IRT).GeneralType = 0
                        P3.RT_WallSections(IRT).Type = ProblemType_QuayWall
                    Case 16
                        Dim BL As New SegmentalBlock
                        BL.gamma = P3.Concrete(0).g
                        BL.h = TXT_BlockH.Text
                        BL.b = TXT_BlockWidth.Text
                        BL.Btop = BL.b
                        BL.Offset = TXT_BlockOffset.Text : BL.Offset *= Project3D.GeneralInfo.ConvLD

                        Dim xD As Double = TXT_D.Text

                        P3.RT_WallSections(IRT).H = TXT_Hwall.Text
                        P3.RT_WallSections(IRT).H = Max(P3.RT_WallSections(IRT).H, xD)


                        Dim xBlockTop As Double = TXT_BLOCK_TOP.Text
                        ' The block top value is capped at half the block width: b = 2 and an
                        ' entry of 1.5 give 1.0.
                        If xBlockTop > 0.5 * BL.b Then xBlockTop = 0.5 * BL.b


                        P3.RT_WallSections(IRT).AutoGenBlockListRenvovio(BL, DS.ProjectInfo, xBlockTop)
                        P3.RT_WallSections(IRT).GeneralType = 0
                        P3.RT_WallSections(IRT).Type = ProblemType_QuayWall
                End Select

                ' The path and reinforcement are rebuilt only when the wall was resized; answering
                ' No leaves the existing wall untouched.
                Set_RT_WallPath(P3.RT_WallSections(IRT), DS.Staging(0).MyWall, DS.ProjectInfo, P3)
                P3.RT_WallSections(IRT).SetAllReinforcementAndSelectBar(DS.ProjectInfo)    'set reinforcement and select appropriate reinforcement bar
            End If
        End If

        'Populate project structure with what we know
        DS.Staging(0).MyWall.Top = TXT_Top.Text
        ' The wall length comes from the wall section's height, not the form, so after a No it
        ' keeps the existing height.
        DS.Staging(0).MyWall.L = P3.RT_WallSections(IRT).H
        DS.Staging(0).MyWall.BaseDeltaPercent = 66
        DS.Staging(0).MyWall.adhesionPer = 50
        DS.Staging(0).MyWall.UseRT_Wall = True
        ' Wiz_Quay_CustomLines looks up the wall section through this index, so it must be set
        ' before that call.
        DS.Staging(0).MyWall.MyRT_WallIndex = IRT

        DS.Staging(0).MyWall.DFrictionType = 1

        ' Stage 0 gets its own copy of the wall, and its path is set against the stage's wall.
        Copy_RT_Wall(P3.RT_WallSections(IRT), DS.Staging(0).RT_Wal)
        Call Set_RT_WallPath(DS.Staging(0).RT_Wal, DS.Staging(0).MyWall, DS.ProjectInfo, P3)

        'wall B
        Dim WB As Double = P3.RT_WallSections(IRT).B

        DS.UseCustomLineMode = True
        ' Custom line mode is switched on before the lines are built; wall friction use is applied
        ' afterwards.
        Wiz_Quay_CustomLines(DS, P3)
        DS.Staging(0).ApplyWallFrictionUse(True, True)
    End Sub
    ''' <summary>
    ''' Builds the five soil layer lines, the stages, water, seismic and mooring settings from the
    ''' form, using the wall section at MyRT_WallIndex for height H and base width WB.
    ''' </summary>
    Private Sub Wiz_Quay_CustomLines(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef p3 As MOD_3D_Project.Project3D_Deep)

        Dim WTL As Double = CDbl(TXT_Top.Text)
        Dim WL As Double = p3.RT_WallSections(DS.Staging(0).MyWall.MyRT_WallIndex).H

        With DS
            ' UpdateSoilList skips soil 0, so combo index i refers to soil i + 1; the +1 keeps the
            ' layer indexes matching.
            Dim CD As Integer = CBX_FILL.SelectedIndex + 1
            Dim IPRESS As Integer = CBX_RELIEF_SOIL.SelectedIndex + 1
            Dim IBASE As Integer = CBX_BASE_SOIL.SelectedIndex + 1
            Dim INATURAL As Integer = CBX_NATURAL_SOIL.SelectedIndex + 1

            Dim RTWall = .RT_Wal(0)
            Dim WB As Double = p3.RT_WallSections(DS.Staging(0).MyWall.MyRT_WallIndex).B
            Dim Wall_UpperLeftX As Double = 0

            Dim Wall_UpperRightX As Double = 0

            Wall_UpperLeftX = .ProjectInfo.Left
            Wall_UpperRightX = .ProjectInfo.Right

            .LayerLines.Clear()

            .LayerLines.Add(New SurfaceLine())
            .Staging(0).MyWall.X = 0

            'Retain Wall
            Dim WallBase_El As Double = CDbl(TXT_BASE_GROUND_EL.Text)
            Dim DockDredge = CDbl(TXT_D.Text)
            ' The dredge depth is capped at the wall height, so the dredge level PTD never lies
            ' below the wall base.
            DockDredge = Min(DockDredge, WL)

            DS.Supports.Clear()
            DS.SupportElements.Clear()
            DS.Surcharges.Clear()
            Dim XL1SU As Double = TXT_L1.Text
            Dim XL2SU As Double = TXT_L2.Text
            Dim XL3SU As Double = TXT_L3.Text
            Dim XL4SU As Double = TXT_L4.Text
            Dim M1 As Double = TXT_m1.Text
            Dim M2 As Double = TXT_m2.Text
            Dim M3 As Double = TXT_m3.Text
            Dim M4 As Double = TXT_m4.Text
            ' Each m entry is inverted into a slope, with signs alternating between lines: m1 = 2
            ' gives M1 = 0.5 and m2 = 2 gives M2 = -0.5. A zero entry makes the slope infinite.
            M1 = 1 / M1
            M2 = -1 / M2
            M3 = 1 / M3
            M4 = -1 / M4
            Dim xzD As Double = TXT_h1.Text
            Dim XD As Double = -XL1SU
            Dim ZD As Double = WTL - xzD
            Dim Z2 As Double = WTL - WL
            Dim X3 As Double = -XL2SU
            Dim xa As Double
            Dim Za As Double
            ' xa, Za come back from LinesInfiniteIntersect for the line through (XD, ZD) with
            ' slope M1 and the line through (X3, Z2) with slope M2.
            Call LinesInfiniteIntersect(XD, ZD, M1, False, X3, Z2, M2, xa, Za)
            Dim x2 As Double = -XL3SU
            ' xck is where the line from (x2, Z2) with slope M3 reaches the base elevation: x2 =
            ' -5, Z2 = -10, base -12, M3 = 0.5 gives xck = -9.
            Dim xck As Double = x2 + (WallBase_El - Z2) / M3
            Dim PTD As Double = WTL - DockDredge
            Dim WallBaseCenterX = WB + XL4SU
            ' M4 is negative, so a base below the dredge level moves right: WB = 8, L4 = 2, base
            ' -15, PTD = -10, M4 = -0.5 gives 10 + (-5)/(-0.5) = 20.
            Dim WallBaseRightX = WallBaseCenterX + (WallBase_El - PTD) / M4
            ' The extents only grow, with a margin of three wall widths past the outermost points.
            Wall_UpperLeftX = Min(Wall_UpperLeftX, Math.Round(xa - 3 * WB, 0))
            Wall_UpperRightX = Max(Wall_UpperRightX, Math.Round(WallBaseRightX + 3 * WB, 0))

            .ProjectInfo.Left = Wall_UpperLeftX
            .ProjectInfo.Right = Wall_UpperRightX
            .ProjectInfo.Bottom = Min(Math.Round(WallBase_El - WB / 2, 0), .ProjectInfo.Bottom)
            ' Unlike Left, Right and Bottom, Top is replaced outright rather than compared with
            ' the old value.
            .ProjectInfo.Top = Math.Round(WTL + WB / 2, 0)
            .MyInfo = .ProjectInfo

            .LayerLines(0).PT = New Dpoint(1) {}
            .LayerLines(0).Index = CD
            .LayerLines(0).PT(0) = New Dpoint With {.X = Wall_UpperLeftX, .Y = WTL}
            .LayerLines(0).PT(1) = New Dpoint With {.X = Wall_UpperRightX, .Y = WTL}

            Dim UserX As Double
            .LayerLines.Add(New SurfaceLine())
            ' The relief soil line runs from the left edge at Za, down the slope to (XD, ZD),
            ' across to the wall face, then under the wall to the base elevation on the right.
            .LayerLines(1).PT = New Dpoint(6) {}
            .LayerLines(1).Index = IPRESS
            UserX = 0.0
            ' For segmental walls the point moves to the leftmost wall face at ZD plus the first
            ' block's offset (a wall kept by No to the sizing has no blocks and keeps the face).
            If (MyProblemType = ProblemType_QuayWallSegmental Or MyProblemType = 16) AndAlso RTWall.Blocks.Count > 0 Then
                'FIND WALL OFFSET
                Dim XS() As Double
                If Inter_ClosedPath_MultiYatX(RTWall.y, RTWall.x, XS, ZD, False) Then UserX = Array_FindMin(XS) + RTWall.Blocks(0).Offset * (.ProjectInfo.ConvDX)
            End If
            .LayerLines(1).PT(0) = New Dpoint With {.X = Wall_UpperLeftX, .Y = Za}
            .LayerLines(1).PT(1) = New Dpoint With {.X = xa, .Y = Za}
            .LayerLines(1).PT(2) = New Dpoint With {.X = XD, .Y = ZD}
            .LayerLines(1).PT(3) = New Dpoint With {.X = UserX, .Y = ZD}
            .LayerLines(1).PT(4) = New Dpoint With {.X = WB / 2, .Y = WallBase_El}
            .LayerLines(1).PT(5) = New Dpoint With {.X = WB, .Y = WallBase_El}
            .LayerLines(1).PT(6) = New Dpoint With {.X = Wall_UpperRightX, .Y = WallBase_El}

            .LayerLines.Add(New SurfaceLine())
            .LayerLines(2).PT = New Dpoint(6) {}
            .LayerLines(2).Index = CD
            .LayerLines(2).PT(0) = New Dpoint With {.X = Wall_UpperLeftX, .Y = Za}
            .LayerLines(2).PT(1) = New Dpoint With {.X = xa, .Y = Za}
            .LayerLines(2).PT(2) = New Dpoint With {.X = XD, .Y = Z2}
            UserX = 0.0
            If (MyProblemType = ProblemType_QuayWallSegmental Or MyProblemType = 16) AndAlso RTWall.Blocks.Count > 0 Then
                'FIND WALL OFFSET
                Dim XS() As Double
                If Inter_ClosedPath_MultiYatX(RTWall.y, RTWall.x, XS, Z2, False) Then UserX = Array_FindMin(XS) + RTWall.Blocks(0).Offset * (.ProjectInfo.ConvDX)
            End If
            .LayerLines(2).PT(3) = New Dpoint With {.X = UserX, .Y = Z2}
            .LayerLines(2).PT(4) = New Dpoint With {.X = WB / 2, .Y = Z2}
            .LayerLines(2).PT(5) = New Dpoint With {.X = WB, .Y = WallBase_El}
            .LayerLines(2).PT(6) = New Dpoint With {.X = Wall_UpperRightX, .Y = WallBase_El}

            .LayerLines.Add(New SurfaceLine())
            .LayerLines(3).PT = New Dpoint(7) {}
            .LayerLines(3).Index = IBASE
            .LayerLines(3).PT(0) = New Dpoint With {.X = Wall_UpperLeftX, .Y = WallBase_El}
            .LayerLines(3).PT(1) = New Dpoint With {.X = xck, .Y = WallBase_El}
            .LayerLines(3).PT(2) = New Dpoint With {.X = x2, .Y = Z2}
            UserX = 0.0
            ' UserZ holds an x coordinate, half the wall width, not an elevation.
            Dim UserZ As Double = WB / 2
            ' For segmental walls with blocks the step point moves to the first block's first
            ' point.
            If (MyProblemType = ProblemType_QuayWallSegmental Or MyProblemType = 16) AndAlso RTWall.Blocks.Count > 0 Then
                'FIND WALL OFFSET
                UserX = .RT_Wal(0).Blocks(0).pt(0).X
            End If


            .LayerLines(3).PT(3) = New Dpoint With {.X = UserX, .Y = Z2}
            .LayerLines(3).PT(4) = New Dpoint With {.X = UserZ, .Y = PTD}
            .LayerLines(3).PT(5) = New Dpoint With {.X = WallBaseCenterX, .Y = PTD}
            .LayerLines(3).PT(6) = New Dpoint With {.X = WallBaseRightX, .Y = WallBase_El}

            .LayerLines(3).PT(7) = New Dpoint With {.X = Wall_UpperRightX, .Y = WallBase_El}

            .LayerLines.Add(New SurfaceLine())
            ' The natural soil line is flat at the base elevation across the whole section.
            .LayerLines(4).PT = New Dpoint(6) {}
            .LayerLines(4).Index = INATURAL
            .LayerLines(4).PT(0) = New Dpoint With {.X = Wall_UpperLeftX, .Y = WallBase_El}
            .LayerLines(4).PT(1) = New Dpoint With {.X = xck, .Y = WallBase_El}
            .LayerLines(4).PT(2) = New Dpoint With {.X = x2, .Y = WallBase_El}
            .LayerLines(4).PT(3) = New Dpoint With {.X = 0, .Y = WallBase_El}
            .LayerLines(4).PT(4) = New Dpoint With {.X = WB, .Y = WallBase_El}
            .LayerLines(4).PT(5) = New Dpoint With {.X = WallBaseRightX, .Y = WallBase_El}
            .LayerLines(4).PT(6) = New Dpoint With {.X = Wall_UpperRightX, .Y = WallBase_El}

            'The lines below act upon the configuration of our project set from the upper part of the function
            For IL As Integer = 0 To .LayerLines.Count - 1
                .LayerLines(IL).GeneralType = 1
            Next
            Dim NSTAGES As Integer = 3
            .Staging(0).S.Clear()
            ' The loop runs 0 To NSTAGES inclusive, so four stages are created: Initial,
            ' Operating, Low wave and Seismic.
            For IStage As Integer = 0 To NSTAGES
                Dim S As New Stage
                S.SetDefaultStageMethods(DS, IStage, 0)
                S.Name = "Stage " & IStage
                S.IsCalculated = False
                S.SlopeStabIsCalculated = False
                S.CostIsCalculated = False
                S.Multi_Fixed = True
                ' Every stage starts with ground at the base elevation on both sides of the wall,
                ' from 0 to WB being the wall itself; stages 1 to 3 are reshaped below.
                S.SurfaceL = New Dpoint(1) {}
                S.SurfaceL(0).X = Wall_UpperLeftX
                S.SurfaceL(0).Y = WallBase_El

                S.SurfaceL(1).X = 0
                S.SurfaceL(1).Y = WallBase_El

                S.SurfaceR = New Dpoint(1) {}
                S.SurfaceR(0).X = WB
                S.SurfaceR(0).Y = WallBase_El

                S.SurfaceR(1).X = Wall_UpperRightX
                S.SurfaceR(1).Y = WallBase_El

                S.Water.Z = 0
                S.Water.Zexc = 0
                S.Water.Mode = 0
                S.Water.Type = 2
                .Staging(0).S.Add(S)

                ' Water mode is set to 0 when built and then to 1 once the stage is in the list,
                ' so 1 is what remains.
                .Staging(0).S(IStage).Water.Mode = 1
                .Staging(0).S(IStage).Water.IsTidal = False

            Next


            .Staging(0).MyWall.DFrictionType = 1
            .Staging(0).MyWall.DFRP = 0
            .Staging(0).MyWall.DFR_AP = 50
            .Staging(0).MyWall.OptUseDifferentActiveDelta = True

            .Staging(0).S(0).Name = "Initial"


            For IStage As Integer = 1 To NSTAGES
                .SetLevelSurface(WTL, -1, 0, IStage, IStage, p3)
                ' Stages 1 to 3 get a right side that stays at the dredge level PTD up to
                ' WallBaseCenterX and then slopes down to the base at WallBaseRightX, matching the
                ' base soil line.
                .Staging(0).S(IStage).SurfaceR = New Dpoint(3) {}
                .Staging(0).S(IStage).SurfaceR(0) = New Dpoint With {.X = WB, .Y = PTD}
                .Staging(0).S(IStage).SurfaceR(1) = New Dpoint With {.X = WallBaseCenterX, .Y = PTD}
                .Staging(0).S(IStage).SurfaceR(2) = New Dpoint With {.X = WallBaseRightX, .Y = WallBase_El}
                .Staging(0).S(IStage).SurfaceR(3) = New Dpoint With {.X = Wall_UpperRightX, .Y = WallBase_El}
                .Staging(0).S(IStage).EQ_Method = 5
                .Staging(0).S(IStage).EQ_kFlag = 1

            Next

            .Staging(0).S(1).Name = "Operating"
            .Staging(0).S(2).Name = "Low wave"
            .Staging(0).S(3).Name = "Seismic"
            ' In the Initial stage the base wall is inactive.
            .Staging(0).S(0).BaseWallIsActive = False

            If .ProjectInfo.UnitSystem > 1 Then
                ' GetNumberOfWalls is used as an inclusive upper bound, so staging entries 0
                ' through that count are set.
                For i As Integer = 0 To .GetNumberOfWalls
                    ' The water weight is scaled from the first unit system to the project's one
                    ' through the g ratio of the UnitConvert table.
                    .Staging(i).Water.g = 10.4 * UnitConvert(1).g / UnitConvert(.ProjectInfo.UnitSystem - 1).g
                Next
            Else
                For i As Integer = 0 To .GetNumberOfWalls
                    .Staging(i).Water.g = 64
                Next
            End If
            'Tidal - lower the excavation side water by TXT_TIDAL
            Dim TIDAL As Double = TXT_TIDAL.Text
            If TIDAL <> 0 Then
                ' Only the Operating stage receives the tidal drop.
                .Staging(0).S(1).Water.Zexc += -TIDAL
                .Staging(0).S(1).Water.IsTidal = True
            End If

            Dim S1 As String
            S1 = "When the waves are low, seaward pressures reduce hydrostatic and increase destabilizing moments." & vbCrLf & "Would you like to edit the wave analysis pressures for seaward pressures?"
            If MsgBox(S1, vbYesNo, MyProgName & ":  Wave analysis options") = MsgBoxResult.Yes Then
                ' The wave options form is given stage 2's wave settings.
                Dim FRMW As New FRM_WaveOptions(.Staging(0).S(2).WaveSettings)
            End If

            S1 = "Seismic pressures should be considered for permanent seawalls and quay walls." & vbCrLf
            S1 = S1 & "Would you like to edit the seismic analysis settings for the last stage?"
            If MsgBox(S1, vbYesNo, MyProgName & ":  Seismic") = MsgBoxResult.Yes Then
                .StageCur = 3
                ' The same seismic values are written to DS and to P3's design section at
                ' nDesignSection, so both hold them before the seismic form opens.
                .Staging(0).S(NSTAGES).EQ_Use = True
                .Staging(0).S(NSTAGES).EQ_ax = 0.1
                'Update P3
                p3.DesignSections(nDesignSection).Staging(0).S(NSTAGES).EQ_Use = True
                p3.DesignSections(nDesignSection).Staging(0).S(NSTAGES).EQ_ax = 0.1
                Dim FRMN As New FRM_SeismicNew(.ProjectInfo.UnitSystem, False, True, nDesignSection)
            End If
            ' Stage 2 has seismic turned off whatever the answers above.
            .Staging(0).S(2).EQ_Use = False

            Recheck_Stages(.ProjectInfo, DS, p3)

            .LineLoads.Clear()

            If Not CHK_MOORING_IGNORE.Checked Then
                'add a mooring load
                Dim Z As Double = WTL - 0.01
                ' Wall_UpperLeftX and Wall_UpperRightX are passed to Find_RT_Xlimits_AtEL at just
                ' below the top; Wall_UpperRightX then places the load. The project extents were
                ' already stored, so they are not affected.
                Call Find_RT_Xlimits_AtEL(.Staging(0).RT_Wal, Z, Wall_UpperLeftX, Wall_UpperRightX)
                Dim NL As New LineLoad
                Dim DX As Double = TXT_Mooring_Load_Normal.Text
                ' The load is added while stage 1 is current; LineLoads was cleared above, so it
                ' is entry 0, and Px(2) and Px(3) set its values for the Low wave and Seismic
                ' stages.
                .StageCur = 1
                .AddNewWallLineLoad(Wall_UpperRightX, WTL - 0.01, 0, DX, 1)
                .LineLoads(0).Px(2) = TXT_Mooring_Load_HighWave.Text
                .LineLoads(0).Px(3) = TXT_Mooring_Load_EQK.Text
                .LineLoads(0).Type = 34
            End If

            'It is better to apply FRA and FRP from the wall form.
            For Each s As Stage In .Staging(0).S
                ' Every stage takes FRA and FRP from the wall settings.
                s.UseWallFRA = True
                s.UseWallFRP = True
            Next


        End With

    End Sub

    ''' <summary>
    ''' Lists soil names from index 1 upward, skipping entry 0, and selects the first. SL needs at
    ''' least one soil past index 0, or the list stays empty and selecting index 0 fails.
    ''' </summary>
    Private Sub UpdateSoilList(ByRef c As ComboBox, ByRef SL() As Soil)
        c.Items.Clear()
        For i As Integer = 1 To SL.GetUpperBound(0)
            c.Items.Add(SL(i).Name)
        Next
        c.SelectedIndex = 0

    End Sub
End Class
