' Reads the wizard's text boxes and turns them into wall and model settings. Wizard_GetMyWall sets
' the wall's top and height, clamps both ends against rotation and translation, and sets the
' circular search tolerances. WizardModelDimensions rounds model extents from the wall height and
' top level, using coarser steps in unit system 1, and writes them to the design section's project
' info and plot bounds.
Imports Elegant.Ui

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'VARIABLES

    Private Sub Wizard_GetMyWall(ByRef FRM As FRM_Wizard, ByRef W As MOD_WallTemplate.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        W.Top = CDbl(FRM.TXT_Top.Text)
        W.L = CDbl(FRM.TXT_Hwall.Text)
        If FRM.MyProblemType = ProblemType_TieredWall Then
            If DGV_Tiers.Rows.Count > 0 Then
                Dim distance As Double = CDbl((DGV_Tiers(0, 0).Value))
                Dim elevation As Double = CDbl(DGV_Tiers(1, 0).Value)
                ' A tiered wall's height is the first tier row's distance plus elevation, e.g. 10
                ' + 5 = 15; with no rows the text box value stays.
                W.L = distance + elevation
            End If
        End If
        Dim SH As Double = MyI.ConvLD

        MOD_Walls.SetDefaultWallTolerances(W.CIRC_TOL, MyI)

        W.FIX_ROT_bot = True
        W.FIX_ROT_top = True
        W.FIX_TR_bot = True
        W.FIX_TR_top = True

        ' These overrides must follow SetDefaultWallTolerances, or the defaults would replace
        ' them.
        W.CIRC_TOL.TOL_PERCENT = 1
        ' Converts 10 units of system 1 into the project's units through the ratio of the two Dx
        ' factors, rounded to 5 decimals.
        W.CIRC_TOL.TOL_MIN = Math.Round(10 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx, 5)

        W.Nd = 200
    End Sub

    Private Sub WizardModelDimensions(ByRef FRM As FRM_Wizard, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyU As Integer)
        Dim BH, UpH, LowH As Double
        Dim W, b, TopY As Double
        TopY = CDbl(FRM.TXT_Top.Text)
        W = CDbl(FRM.TXT_Hwall.Text)

        ' A half model or circular shaft spans only half of B to the right.
        If FRM.CHK_ModelHalf.Checked Or FRM.RB_CircularShaft.Checked Then
            b = CDbl(FRM.TXT_B.Text) / 2
        Else
            b = CDbl(FRM.TXT_B.Text)
        End If
        Select Case MyProblemType
            Case 3, 4
                Dim EMB As Double = CDbl(TXT_Angle.Text)
                Dim D As Double = CDbl(TXT_D.Text)
                Dim SIDEH2 As Double = D / Math.Tan(RAD(EMB))
                ' Rounds the side extent up with a margin, e.g. 23 gives 40 in system 1 and 26
                ' otherwise.
                If MyU = 1 Then SIDEH2 = Int((SIDEH2 + 10) / 10) * 10 + 10 Else SIDEH2 = Int((SIDEH2 + 2) / 2) * 2 + 2
                b = Math.Max(b, SIDEH2)
        End Select

        If MyU = 1 Then
            ' Example W=20, TopY=0: LowH=-40, UpH=20, BH=-50.
            LowH = -Int((W * 1.5 + 10) / 10) * 10
            UpH = 10 * Int((TopY + 20) / 10)
            BH = 10 * Int((TopY - W - 30) / 10)
            DS.MyInfo.UnitSystem = 1
            DS.ProjectInfo.UnitSystem = 1
            DS.GlobalXY.Xtitle = "X (ft)"
            DS.GlobalXY.Ytitle = "Y (ft)"
        Else
            ' Example W=6, TopY=0: LowH=-10, UpH=15, BH=-20.
            LowH = -Int((W * 1.5 + 2) / 2) * 2
            UpH = 5 * Int((TopY + 10) / 5) + 5
            BH = 5 * Int((TopY - W - 5) / 5) - 5
            DS.MyInfo.UnitSystem = MyU
            DS.ProjectInfo.UnitSystem = MyU
            DS.GlobalXY.Xtitle = "X (m)"
            DS.GlobalXY.Ytitle = "Y (m)"
        End If

        ResetProjectInfo(DS.ProjectInfo, MyU)
        DS.MyInfo = DS.ProjectInfo

        ' For a circular shaft, the left extent becomes minus the full B.
        If FRM.RB_CircularShaft.Checked = True Then LowH = -CDbl(FRM.TXT_B.Text)

        DS.MyInfo.Left = LowH
        DS.MyInfo.Right = b
        DS.MyInfo.Top = UpH
        DS.MyInfo.Bottom = BH

        DS.ProjectInfo.Left = DS.MyInfo.Left
        DS.ProjectInfo.Right = DS.MyInfo.Right
        DS.ProjectInfo.Top = DS.MyInfo.Right
        DS.ProjectInfo.Bottom = DS.MyInfo.Bottom

        ' ProjectInfo finally takes MyInfo's extents.
        DS.ProjectInfo = DS.MyInfo

        DS.GlobalXY.Xmax = b
        DS.GlobalXY.Xmin = LowH
        DS.GlobalXY.Ymax = UpH
        DS.GlobalXY.Ymin = BH

    End Sub


End Class
