' Builds the construction stages for a wizard-generated tied wall with a second wall behind it,
' and draws a preview of the selected wall section. WizardStagesDeadManWall reads the wizard's
' text boxes and combos, rebuilds DS.Staging(0) as five stages, adds the second wall through
' DeepCommandCenter.ADD_RIGHTWALL, mirrors the ground surfaces and dredge level onto
' DS.Staging(1), then links both walls with one tieback at the tierod elevation. The preview path
' runs from combo selection or resize events through DrawWallSec and DrawWallSectionTemp.
' DrawWallSectionTemp renders either a plan view of an embedded wall or a retaining-wall section
' into a fresh bitmap that replaces the picture box image.
Imports VALRANO.MODDeclarations
Imports VALRANO.ModMain
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_SlopeActivePassive
Imports System.Math
Imports VALRANO.ModDeepHelper

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form


#Region "WIZARD STAGE GENERATION"

    ''' <summary>
    ''' Stage layout with Ns = 4 and stage index j: 0 is the initial ground, 1 is backfill just
    ''' below the tierod, 2 is at the same level and named after the tierod elevation, 3 is backfill
    ''' to the wall top, and 4 is the dredge stage. Any exception stops the build and shows a
    ''' message box, and stages already changed keep their new values.
    ''' </summary>
    Private Sub WizardStagesDeadManWall(ByRef FRM As FRM_Wizard,
                                       ByRef INF As ProjectInformation,
                                       ByRef DS As DesignSection,
                                       ByRef UseConvB As Boolean,
                                       ByRef UseParatieB As Boolean,
                                       ByVal OptAdjustImpactStresses As Boolean,
                                       ByRef P3 As Project3D_Deep)

        Dim i, j, k As Integer
        Dim xl, xr, hwt As Double
        Dim Dtierod As Double
        Dim TierodEl As Double
        Dim xwl, xwr As Double
        Dim Hw2, Eplevel As Double
        Dim angle As Double
        Dim Dredge As Double

        Dim UseClassic As Boolean = False

        Dim UseConvV As Boolean
        Dim UseParatie As Boolean

        ' The ByRef flags are copied into locals and then written into DS here and again after the
        ' stages are rebuilt.
        UseConvV = UseConvB
        UseParatie = UseParatieB

        'UPDATE CLASSICAL ANALYSIS METHOD

        Dim nSclass As Integer

        ' Maps the classical-method combo to a method code: 0→6, 1→3, 2→2, 5 or 6→78, and 7→79.
        ' The code is used at the Apply_DrivingPressureMethods call as 1000 + nSclass, so WMATA
        ' gives 1079.
        Select Case FRM.CBX_Classical.SelectedIndex

            Case 0  'AUTO
                nSclass = 6
            Case 1  'COLES CA4
                nSclass = 3
            Case 2  'MLR
                nSclass = 2
            Case 5, 6 ' German EAB (method 10)
                nSclass = 78
            Case 7 ' WMATA (method 11)
                nSclass = 79

        End Select


        'UPDATE 
        DS.UseSprings = UseParatie
        DS.UseConventional = UseConvV

        'MUST PROPERLY SET THE WATER MODE BASED ON THE ANALYSIS TYPE

        'SCENARIOS
        '1.  DWT -> WT
        '2.  WT (DEWATER)
        '3.  EFPA in ALL CASES
        '    A.  Spring
        '    B.  Deadman


        xl = INF.Left
        xr = INF.Right
        ' xwl is the wall top elevation and xwr is the wall's X. Hw2 is X plus the section width,
        ' so the left ground ends at the wall's left face and the right ground starts at its right
        ' face. For example, X = 0 and width 0.6 leave a 0.6 gap for the wall.
        xwl = DS.Staging(0).MyWall.Top
        Eplevel = CDbl(Me.TXT_InitialGroundEL.Text)
        xwr = DS.Staging(0).MyWall.X
        Hw2 = DS.Staging(0).MyWall.X + P3.WallSections(DS.Staging(0).MyWall.MyWallIndex).GetSectionWidth()
        angle = CDbl(FRM.TXT_Angle.Text) 'ANGLE OF SLOPE
        angle = angle * pi / 180

        Try 'GO THROUGH AND FIRST UPDATE ALL MAIN STAGES


            'A.  CV 2.4.13    :   -> 3 ELEVATIONS ( NO ADD STAGES )
            '    CV 2.4.12    :   -> 5 ELEVATIONS ( MUST ADD TO ENSURE CONSTRUCTABILITY )
            '    CV 2.4.01    :   -> 5 ELEVATIONS ( MUST ADD TO ENSURE CONSTRUCTABILITY )
            '    CV 2.4.17    :   -> 5 ELEVATIONS ( MUST ADD TO ENSURE CONSTRUCTABILITY )
            'B.  CA 4         :   -> 3 ELEVATIONS ( NO ADD STAGES )

            Dim Ns As Integer = 4   'NUMBER OF STAGES TO ADD FOR THE 5 CLASSICAL ANALYSIS TYPES

            'A. GENERATE STAGES
            Dim STinf As New Stage

            'FIRST REMOVE ALL EXTRA STAGES 
            If DS.Staging(0).S.Count > 1 Then

                ' Trims the staging to stage 0 alone, so rerunning the wizard does not pile extra
                ' stages onto old ones.
                DS.Staging(0).S.RemoveRange(1, DS.Staging(0).S.Count - 1)
                DS.Staging(0).S(0).Copy_Methods(STinf, False, True, False, False)

            ElseIf DS.Staging(0).S.Count = 0 Then

                ' An empty staging gets a single stage with default methods, so S(0) exists for
                ' the lines below.
                DS.Staging(0).S.Add(New Stage)
                DS.Staging(0).S(0).SetDefaultStageMethods(DS, 0, 0)

            End If

            ' From here STinf is taken from stage 0 and serves as the template whose methods are
            ' copied into every stage.
            STinf = DS.Staging(0).S(0)

            STinf.SetDefaultStageMethods(DS, 0, 0)
            ' the driving pressures of the choice (calculation method 1000 + nSclass); WMATA with its beam analysis
            Call New MOD_DeepCommandCenter.DeepCommandCenters().Apply_DrivingPressureMethods(STinf, 1000 + nSclass)
            ' WMATA (code 79) also switches the stage to wall beam analysis type 4.
            If nSclass = 79 Then STinf.WallBeamAnalysisType = 4

            ' A VarAa basal factor-of-safety method is added only when stage 0 has none, so an
            ' existing choice is kept.
            If DS.Staging(0).S(0).BasalFS_Methods.Count = 0 Then
                Dim bfsM As New BasalFSmethod(0)
                bfsM.BasalFS_equation = BASAL_FS_equation.VarAa
                DS.Staging(0).S(0).BasalFS_Methods.Add(bfsM)
            End If
            'GENERATE DEFAULT STAGE-PROB TYPE SPECIFICS FROM STAGE 0
            For i = 1 To Ns

                ' Adds Ns = 4 stages, giving 5 in total at indices 0 to Ns.
                DS.Staging(0).S.Add(New Stage)

            Next

            'NOW SET EACH STAGE T STAGE[0]
            For i = 0 To Ns

                ' Copies the template methods into each stage, including stage 0 itself. The flags
                ' below clear calculated results so that every stage is solved again.
                STinf.Copy_Methods(DS.Staging(0).S(i), False, True, False, False)

                DS.Staging(0).S(i).IsCalculated = False
                DS.Staging(0).S(i).SlopeStabIsCalculated = False
                DS.Staging(0).S(i).CostIsCalculated = False
                DS.Staging(0).S(i).Multi_Fixed = True
                GenerateCustomPressures(DS.Staging(0).S(i), DS.Staging(0).MyWall)
                DS.Staging(0).S(i).IncludeInReport = True
                ' Each stage gets two-point left and right ground surfaces, which the blocks below
                ' fill in.
                ReDim DS.Staging(0).S(i).SurfaceL(1)
                ReDim DS.Staging(0).S(i).SurfaceR(1)

            Next


            DS.Staging(0).Water.OptionDewaterOnBothSides = False

            DS.UseConventional = UseConvV
            DS.UseSprings = UseParatie

            'B.  SET SPECIFIC WATER AND ACTIVE PROPERTIES
            '    IN GENERAL CASE, ACTIVE BOUNDARY ANGLE IS EQUAL TO REPOSE ANGLE
            For i = 0 To Ns

                ' All stages share one water level read from TXT_GWT, with Zexc equal to Z. The
                ' mode is the water-method combo index plus one, so index 0 gives mode 1.
                DS.Staging(0).S(i).Water.Z = CDbl(FRM.TXT_GWT.Text)     'DWT
                DS.Staging(0).S(i).Water.Zexc = DS.Staging(0).S(i).Water.Z

                DS.Staging(0).S(i).Water.Mode = CBX_WaterMethod.SelectedIndex + 1

                DS.Staging(0).S(i).Water.Type = Water_Type.Constant_Projection_Line
                DS.Staging(0).S(i).Water.Dexc = 0#
                DS.Staging(0).S(i).Water.UseLining = False
                DS.Staging(0).S(i).Water.UpdatePressures = True

                If UseParatie Then DS.Staging(0).S(i).Water.Mode = CBX_WaterMethod.SelectedIndex + 1
            Next

            j = 0   'FIRST STAGE

            'SUPPORTS
            ReDim DS.Staging(0).S(j).SurfaceL(1)
            ReDim DS.Staging(0).S(j).SurfaceR(1)


            ' Stage 0 puts both sides at the initial ground elevation. The left surface runs from
            ' the project's left edge to the wall, and the right surface runs from the wall's
            ' right face to the project's right edge. Each right end copies its start Y, so the
            ' surface stays horizontal.
            DS.Staging(0).S(j).SurfaceL(0).X = INF.Left
            DS.Staging(0).S(j).SurfaceL(0).Y = Eplevel
            DS.Staging(0).S(j).SurfaceL(1).X = xwr
            DS.Staging(0).S(j).SurfaceL(1).Y = Eplevel
            DS.Staging(0).S(j).SurfaceR(0).X = Hw2
            DS.Staging(0).S(j).SurfaceR(0).Y = Eplevel
            DS.Staging(0).S(j).SurfaceR(1).X = xr
            DS.Staging(0).S(j).SurfaceR(1).Y = DS.Staging(0).S(j).SurfaceR(0).Y
            DS.Staging(0).S(j).Name = "El. " & Math.Round(Eplevel, 3)

            j += 1

            'SET TIEBACK DEPTH AT 1 (META) OR 0.5 (ENGLISH) Below Top of Wall
            Dtierod = CDbl(TXT_D_TIEROD.Text)
            ' Dtierod is the tierod depth plus 1 in unit system 1 and plus 0.5 otherwise. With
            ' wall top 10 and depth 2 in unit system 1, TierodEl is 8 and stage 1 fills to 7, one
            ' unit under the tierod.
            If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Then
                Dtierod += 1
            Else
                Dtierod += 0.5
            End If

            DS.Staging(0).S(j).SurfaceL(0).X = INF.Left
            DS.Staging(0).S(j).SurfaceL(0).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceL(1).X = xwr
            DS.Staging(0).S(j).SurfaceL(1).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceR(0).X = Hw2
            DS.Staging(0).S(j).SurfaceR(0).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceR(1).X = xr
            DS.Staging(0).S(j).SurfaceR(1).Y = DS.Staging(0).S(j).SurfaceR(0).Y
            DS.Staging(0).S(j).Name = "Backfill " & Math.Round(DS.Staging(0).S(j).SurfaceR(0).Y, 3)

            j += 1

            ' TierodEl is measured from the wall top without the extra 1 or 0.5, so stage 2 keeps
            ' the stage 1 surface but is named by the tierod elevation.
            TierodEl = CDbl(TXT_D_TIEROD.Text)

            TierodEl = xwl - TierodEl
            DS.Staging(0).S(j).SurfaceL(0).X = INF.Left
            DS.Staging(0).S(j).SurfaceL(0).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceL(1).X = xwr
            DS.Staging(0).S(j).SurfaceL(1).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceR(0).X = Hw2
            DS.Staging(0).S(j).SurfaceR(0).Y = xwl - Dtierod
            DS.Staging(0).S(j).SurfaceR(1).X = xr
            DS.Staging(0).S(j).SurfaceR(1).Y = DS.Staging(0).S(j).SurfaceR(0).Y
            DS.Staging(0).S(j).Name = "Tierod El. " & Math.Round(TierodEl, 3)

            j += 1

            ' Stage 3 fills both sides up to the wall top.
            DS.Staging(0).S(j).SurfaceL(0).X = INF.Left
            DS.Staging(0).S(j).SurfaceL(0).Y = xwl
            DS.Staging(0).S(j).SurfaceL(1).X = xwr
            DS.Staging(0).S(j).SurfaceL(1).Y = xwl
            DS.Staging(0).S(j).SurfaceR(0).X = Hw2
            DS.Staging(0).S(j).SurfaceR(0).Y = xwl
            DS.Staging(0).S(j).SurfaceR(1).X = xr
            DS.Staging(0).S(j).SurfaceR(1).Y = DS.Staging(0).S(j).SurfaceR(0).Y
            DS.Staging(0).S(j).Name = "Backfill " & Math.Round(DS.Staging(0).S(j).SurfaceR(0).Y, 3)

            j += 1

            ' Stage 4 also sits at the wall top and gets its name later, in the dredge step.
            DS.Staging(0).S(j).SurfaceL(0).X = INF.Left
            DS.Staging(0).S(j).SurfaceL(0).Y = xwl
            DS.Staging(0).S(j).SurfaceL(1).X = xwr
            DS.Staging(0).S(j).SurfaceL(1).Y = xwl
            DS.Staging(0).S(j).SurfaceR(0).X = Hw2
            DS.Staging(0).S(j).SurfaceR(0).Y = xwl
            DS.Staging(0).S(j).SurfaceR(1).X = xr
            DS.Staging(0).S(j).SurfaceR(1).Y = DS.Staging(0).S(j).SurfaceR(0).Y

            'SECTION 2 OR GREATER IS DEADMAN WALL OR GRAVITY WALL -------------------------------------------------------------------------------------------

            DS.UseRightWall = True
            ' The lines below index DS.Staging(1) for stages 0 to Ns, so they rely on this call
            ' having set up staging for the second wall.
            DeepCommandCenter.ADD_RIGHTWALL(DS, P3)

            'EXTEND BACKFILL TO RIGHT
            For i = 0 To Ns - 1

                ' ReDim Preserve keeps the existing points of the second wall's right surface.
                ' Stages 0 to Ns-1 then run it level at the initial ground, from stage 0's start X
                ' to the project's right edge.
                ReDim Preserve DS.Staging(1).S(i).SurfaceR(1)

                DS.Staging(1).S(i).SurfaceR(0).Y = Eplevel
                DS.Staging(1).S(i).SurfaceR(1).Y = DS.Staging(1).S(i).SurfaceR(0).Y
                DS.Staging(1).S(i).SurfaceR(0).X = DS.Staging(1).S(0).SurfaceR(0).X
                DS.Staging(1).S(i).SurfaceR(1).X = DS.ProjectInfo.Right

            Next

            'WALL
            DS.Staging(1).MyWall.Top = xwl
            ' The second wall's top is aligned with the first wall's top, and its length comes
            ' from TXT_Hwall2.
            DS.Staging(1).MyWall.L = CDbl(TXT_Hwall2.Text)

            'DREDGE STAGE
            j = Ns
            Dredge = CDbl(FRM.TXT_D.Text)

            ' Only the second wall's right side is lowered for the dredge: with top 10 and TXT_D
            ' of 4 it sits at 6. Both walls' dredge stages share the resulting name.
            DS.Staging(1).S(j).SurfaceR(0).Y = xwl - Dredge
            DS.Staging(1).S(j).SurfaceR(1).Y = DS.Staging(1).S(j).SurfaceR(0).Y

            DS.Staging(0).S(j).Name = "Dredge " & Math.Round(DS.Staging(1).S(j).SurfaceR(0).Y, 3)
            DS.Staging(1).S(j).Name = DS.Staging(0).S(j).Name

            'TIEBACKS
            DS.Supports.Clear()
            ' Adds one tieback running from the first wall's X to the second wall's X, with both
            ' ends at TierodEl. The support list is cleared first, so it becomes Supports(0).
            DeepCommandCenter.AddNewTieback(DS.Supports, DS.Staging(0).MyWall.X, TierodEl, DS.Staging(1).MyWall.X, TierodEl, DS.Staging(1).MyWall.X, nSectionCur, 0, 1, 1, -1, DS, P3)   'ADD NEW

            'SET FIRST TIEBACK INACTIVE FOR FIRST (MAIN TIEBACK)
            DS.Supports(0).IsActive(0) = False
            ' Clears the tieback's IsActive entries at indices 0 and 1. The other entries keep the
            ' values set by AddNewTieback.
            DS.Supports(0).IsActive(1) = False

            'SET EMBEDMENT DEPTH OF WALL IN DESIGN SECTION
            DS.Staging(0).MyWall.L = CDbl(TXT_Hwall.Text)
            ' The project bottom can only move down, to the rounded level of the second wall's tip
            ' minus twice Dtierod. For example, top 10, L 15 and Dtierod 3 give -11.
            DS.ProjectInfo.Bottom = Min(DS.ProjectInfo.Bottom, Math.Round(DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L - Dtierod * 2, 0))


            'SET PASSIVE AND ACTIVE BOUNDARY ANGLES
            If OptAdjustImpactStresses Then

                ' With impact adjustment, stages 0 to Ns-2 (0–2) use the passive factor 0, and
                ' stages Ns-1 and Ns (3–4) use 0.667. The second wall copies the first wall's
                ' value for each stage.
                For i = 0 To Ns - 2

                    'ASSIGN FIRST FEW STAGES TO BE PASSIVE
                    DS.Staging(0).S(i).UsePassiveInteractionFactor = True
                    DS.Staging(0).S(i).DeadManInteractionFactor = 0#
                    DS.Staging(1).S(i).UsePassiveInteractionFactor = True
                    DS.Staging(1).S(i).DeadManInteractionFactor = 0#

                Next


                For i = Ns - 1 To Ns

                    DS.Staging(0).S(i).UsePassiveInteractionFactor = True
                    DS.Staging(0).S(i).DeadManInteractionFactor = Round(2 / 3, 3)
                    DS.Staging(1).S(i).UsePassiveInteractionFactor = True
                    DS.Staging(1).S(i).DeadManInteractionFactor = DS.Staging(0).S(i).DeadManInteractionFactor

                Next

            Else    'USE ACTIVE

                ' Without the adjustment, every stage on both walls uses the active factor 1.0.
                For i = 0 To Ns

                    DS.Staging(0).S(i).UsePassiveInteractionFactor = False
                    DS.Staging(0).S(i).DeadManInteractionFactor = 1.0
                    DS.Staging(1).S(i).UsePassiveInteractionFactor = False
                    DS.Staging(1).S(i).DeadManInteractionFactor = DS.Staging(0).S(i).DeadManInteractionFactor

                Next

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": WIZARD ERROR")
        End Try

    End Sub

    ''' <summary>
    ''' Gives each stage of each wall new active and passive calculators built from the section's
    ''' project information. The passive one is created with the extra True argument, and any
    ''' earlier calculators are replaced.
    ''' </summary>
    Private Sub WizardStagesSetActivePassiveThurstCalculators(ByRef DS As DesignSection)

        'ASSIGN PASSIVE AND ACTIVE THRUST CLASSES TO EACH STAGE

        For Nw As Integer = 0 To DS.GetNumberOfWalls()

            For i As Integer = 0 To DS.GetNumberOfStages()

                'CREATE NEW CLASSES
                DS.Staging(Nw).S(i).ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                DS.Staging(Nw).S(i).PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo, True)

            Next

        Next

    End Sub


#End Region

    Private Sub RB_Q_twoStep_CheckedChanged_1(sender As System.Object, e As System.EventArgs) Handles RB_Q_twoStep.CheckedChanged

        ' Each surcharge radio button shows its own panel and image: two-step uses image 0,
        ' triangular uses 1, and strip uses 2.
        Me.PAN_SUR_TWOSTEP.Visible = Me.RB_Q_twoStep.Checked

        If Me.RB_Q_twoStep.Checked Then Me.PBX_Surcharge.Image = IMGL_Surcharges.Images(0)

    End Sub

    Private Sub RB_Q_triangular_CheckedChanged_1(sender As System.Object, e As System.EventArgs) Handles RB_Q_triangular.CheckedChanged

        On Error Resume Next

        Me.PAN_SUR_TRIANGULAR.Visible = Me.RB_Q_triangular.Checked
        If Me.RB_Q_triangular.Checked Then
            Me.PBX_Surcharge.Image = IMGL_Surcharges.Images(1)
        End If

    End Sub

    Private Sub RB_Q_Strip_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RB_Q_Strip.CheckedChanged

        Me.PAN_Q_STRIP.Visible = Me.RB_Q_Strip.Checked

        If Me.RB_Q_Strip.Checked Then Me.PBX_Surcharge.Image = IMGL_Surcharges.Images(2)


    End Sub

    'LOAD BUTTON
    Private Sub BTN_SectionData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SectionData.Click

        ' When the wall section combo is visible, the wall dialog opens on the selected index,
        ' with -1 clamped to 0. Otherwise the retaining-wall dialog is used. The preview is
        ' redrawn afterwards in both cases.
        Dim i As Integer
        Dim Getval As Boolean = False

        Dim nsec As Integer = Me.CBX_WallSections.SelectedIndex 'STORE VALUES FROM TEXTBOXES IN SECTION SELECTOR

        If Me.CBX_WallSections.Visible Then 'FOR DEEPEX 2014 AND HIGHER

            Try
                i = Max(0, Me.CBX_WallSections.SelectedIndex)

                With New FRM_Wall(False, i, Getval)

                    GetValues = Getval
                    ' The dialog's section index is taken only when GetValues reports that values
                    ' came back; otherwise the previous combo index is kept.
                    If GetValues = True Then nsec = .WallSectionIndex1 'REFRESH THE LIST

                    .Dispose()
                End With

            Catch ex As Exception
            End Try

            'CLEAR THE SEC IMAGE
            Dim g As Graphics = PIC_Draw1.CreateGraphics
            ' Clears the on-screen picture before the list is rebuilt.
            g.Clear(PIC_Draw1.BackColor)
            g.Dispose()

            Try

                UpdateWallList()

                'SELECT FIRST WALL AND DISPLAY IN BOX
                nsec = Max(nsec, 0)
                ' Clamps the index into 0 to the last wall section, so it stays valid after
                ' sections are removed.
                nsec = System.Math.Min(nsec, Project3D.WallSections.GetUpperBound(0))
                Me.CBX_WallSections.SelectedIndex = nsec

            Catch ex As Exception
                'NOTHING
            End Try

        Else

            nsec = Me.CBX_RT_WALL.SelectedIndex
            With New FRM_RT_Wall(True, Nothing, nsec, Nothing, nSectionCur)

                Me.CBX_RT_WALL.SelectedIndex = nsec

                .Dispose()
            End With

        End If

        DrawWallSec() 'UPDATE IMAGE

    End Sub

    'UPDATE BOX WITH WALL SECTION NAMES
    Private Sub UpdateWallList()

        ' Refills the combo in WallSections order, so a combo index equals a WallSections index,
        ' which DrawWallSec relies on. Errors are ignored and can leave the list partly filled.
        Dim nsec As Integer
        Dim WallName As String
        'UPDATE LIST OF WALL NAMES
        Try
            CBX_WallSections.Items.Clear()
        Catch ex As Exception

        End Try
        Try
            For nsec = 0 To Project3D.WallSections.GetUpperBound(0)
                WallName = Project3D.WallSections(nsec).Name
                CBX_WallSections.Items.Add(WallName)
            Next
        Catch ex As Exception

        End Try

    End Sub

    'INVALIDATE FORM IMAGE
    Private Sub MyForm_Invalidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles PIC_Draw1.Invalidated, Me.Invalidated

        Dim nsec As Integer


        Try

            nsec = CBX_WallSections.SelectedIndex
            Dim W As New WallInstance

        Catch ex As Exception

        End Try


    End Sub

    Private Sub MyForm_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles PIC_Draw1.Paint, Me.Paint

    End Sub

    Private Sub DrawWallSec()

        Dim nsec As Integer

        Try

            ' A fresh WallInstance is used for the drawing. With no selection the index is -1, the
            ' lookup fails, and the exception is swallowed, so nothing is drawn.
            nsec = CBX_WallSections.SelectedIndex
            Dim W As New WallInstance

            'DRAW WALL SECTION CODE HERE
            DrawWallSectionTemp(W, Project3D.WallSections(nsec))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Redraws on resize, move and load, so the bitmap always matches the current picture box size.
    ''' </summary>
    Private Sub Form_Rezise(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move, MyBase.Load
        DrawWallSec()
    End Sub


    Private Sub DrawWallSectionTemp(ByRef MyW As WallInstance, ByRef Wsec As Wall)

        Dim oldImg As Image = Me.PIC_Draw1.Image
        ' Draws into a new bitmap the size of the picture box instead of drawing on screen, so the
        ' image survives repaints.
        bmpGEN = New Bitmap(Me.PIC_Draw1.Width, Me.PIC_Draw1.Height)
        Dim g As Graphics = Graphics.FromImage(bmpGEN)
        g.Clear(Me.PIC_Draw1.BackColor)


        'CHECK PROBLEM TYPE IF IS DEEPEX OR RT WALL

        If MyProblemType <= ProblemType_TieredWall Then
            'IS DEEPEX WALL

            DrawWallSectionTempEmbeddedWall(g, MyW, Wsec)

        Else

            'DRAW RT WALL
            DrawRT_Wall(g, (Me.PIC_Draw1.Height), (Me.PIC_Draw1.Width))

        End If




        g.Dispose()
        Me.PIC_Draw1.Image = bmpGEN
        ' The old image is disposed only after the new one is assigned, and only when it is a
        ' different object.
        If oldImg IsNot Nothing AndAlso oldImg IsNot bmpGEN Then oldImg.Dispose()
        Me.PIC_Draw1.Refresh()

    End Sub

    Private Sub DrawWallSectionTempEmbeddedWall(ByRef g As Graphics, ByRef MyW As WallInstance, ByRef Wsec As Wall)

        'DRAW WALL FUNCTION

        Dim Scale, hcalc, Hbox As Double
        Dim MyPen As New Pen(Color.Black, 1)
        Dim g1 As New GraphSetting
        Dim ProjInf1 As New ProjectInformation


        Try

            ' Wall type 7 is skipped and leaves the cleared background.
            If Wsec.WallType <> 7 Then

                ProjInf1.UnitSystem = Project3D.GeneralInfo.UnitSystem
                ' The view spans one width to the left and 2.5 widths to the right of the wall's
                ' X, and 1.25 × S above and below its Y. Scale takes the smaller pixels-per-unit
                ' ratio, so both directions fit. For example, W = 2, S = 4 on a 350×200 box gives
                ' min(350/7, 200/10) = 20.
                ProjInf1.Left = -Wsec.W * 1 + MyW.X
                ProjInf1.Right = Wsec.W * 2.5 + MyW.X
                ProjInf1.Top = (Wsec.S * 1.25) + MyW.Y
                ProjInf1.Bottom = -Wsec.S * 1.25 + MyW.Y
                Scale = Me.PIC_Draw1.Width / (ProjInf1.Right - ProjInf1.Left)
                Hbox = Me.PIC_Draw1.Height / (ProjInf1.Top - ProjInf1.Bottom)
                If Hbox < Scale Then Scale = Hbox

                Plan_Scales(g1, MyW.X, MyW.Y, Scale, Me.PIC_Draw1.Width, Me.PIC_Draw1.Height)
                hcalc = Scale * Project3D.GeneralInfo.ConvDX

                Hbox = Abs(g1.Xmin + 0.5 * Wsec.W)

                DrawTopViewDeepEX.DrawPlan_WallALL(g, MyW, Wsec, g1, Scale, hcalc, 0, 0, Me.PIC_Draw1.BackColor, ProjInf1, 0.0, -Wsec.W, MyW.X, MyW.Y, False, 0, 0, MyFontSmall, False, Nothing, False, Project3D)

            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub DrawRT_Wall(ByRef g As Graphics, ByRef MyHeight As Integer, ByRef MyWidth As Integer)

        Dim g1 As New GraphSetting
        Dim i As Integer
        Dim Wscale As Double = 60
        Dim Hscale As Double = 40


        Try

            Dim MyRT_Wall As RT_Wall = Project3D.RT_WallSections(Max(Me.CBX_RT_WALL.SelectedIndex, 0))
            Set_RT_WallPath(MyRT_Wall, Project3D.DesignSections(ModMain.nDesignSection).MyWall(0), Project3D.DesignSections(ModMain.nDesignSection).ProjectInfo, Project3D)

            'SELECT RT WALL FROM CBOX_RT_WALL, THEN ADD DESIGN SECTION WALL TOP / RETAIN HEIGHT
            g.Clear(Me.PIC_Draw1.BackColor)

            'SET SCALE SUCH THAT EVERY THING FITS ON CANVAS
            Dim n As Integer = MyRT_Wall.x.GetUpperBound(0)

            ' Finds the bounding box of the retaining-wall outline, starting from its first point.
            g1.Xmin = MyRT_Wall.x(0)
            g1.Xmax = MyRT_Wall.x(0)
            g1.Ymin = MyRT_Wall.y(0)
            g1.Ymax = MyRT_Wall.y(0)

            For i = 1 To n
                g1.Xmin = Min(MyRT_Wall.x(i), g1.Xmin)
                g1.Xmax = Max(MyRT_Wall.x(i), g1.Xmax)
                g1.Ymin = Min(MyRT_Wall.y(i), g1.Ymin)
                g1.Ymax = Max(MyRT_Wall.y(i), g1.Ymax)
            Next
            ' Pads 2 units on each side in X, and extends the bottom by 10% of the height.
            g1.Xmin += -2
            g1.Xmax += 2
            g1.Ymin = g1.Ymin - 0.1 * (g1.Ymax - g1.Ymin)

            g1.UseAutoScale = True
            g1.ReverseY = True
            SetDrawingScales(g1, MyWidth, MyHeight, Wscale, Hscale)

            ' Uses the smaller of the two scales for both axes, so the wall is drawn without
            ' distortion.
            Dim MyScale As Double = Min(g1.ScaleX, g1.ScaleY)
            g1.ScaleX = MyScale
            g1.ScaleY = MyScale

            'SELECT TOP AND BOTTOM OF TIEROD LAYER
            '    SLCO ARE LOCATED IN MIDDLE OF TIEROD LAYER
            Dim de As Double = 5
            ' Sets the half-thickness of the tierod layer: 5 in unit system 1, 2 otherwise. With
            ' wall Y 20 and de 5, Xt is 15 and Xb is 25.
            If Project3D.GeneralInfo.UnitSystem > 1 Then de = 2
            Dim Xt As Double = Project3D.DesignSections(nSectionCur).MyWall(0).Y
            Xt += -de
            Dim Xb As Double = Xt + 2 * de

            Draw_RetainingWall(g, g1, Wscale, Hscale, MyRT_Wall, Show_Reinforcement, Project3D.GeneralInfo.UnitSystem, Project3D.GeneralInfo, True, True, Xt, Xb, Project3D.Soils, Project3D.HelicalAnchors, Project3D.NonHelicalSections, 0, Nothing, 0)

            i = i

        Catch ex As Exception

        End Try

    End Sub

    Private Sub CBX_WallSections_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_WallSections.SelectedIndexChanged

        ' Redraws only for a real selection, so clearing the list does not trigger a draw.
        If Me.CBX_WallSections.SelectedIndex >= 0 Then DrawWallSec() 'UPDATE IMAGE

    End Sub

    Private Sub Gallery1_SelectedItemChanged(sender As System.Object, e As Elegant.Ui.GallerySelectedItemChangedEventArgs) Handles GAL_PROB_TYPE.SelectedItemChanged

        'CHANGE NEW
        Dim index As Integer = -1

        ' The gallery item is found by matching tooltip text. The first match wins, and index
        ' stays -1 when nothing matches.
        Dim NewTooltip As String = sender.SelectedItem.TooltipText.ToString
        Dim NewCategory As String = sender.SelectedItem.CategoryName.ToString

        Dim n As Integer = GAL_PROB_TYPE.Items.Count - 1

        For Nx As Integer = 0 To n

            If NewTooltip = GAL_PROB_TYPE.Items(Nx).TooltipText.ToString Then

                index = Nx
                Exit For
            End If

        Next

        Dim MainCategory As Integer

        ' The quay-wall-only setup offsets the index by ProblemType_QuayWall before the problem
        ' type is applied.
        If VersionIsQuayWallOnly Then index = index + ProblemType_QuayWall
        ChangeProblemTypeParameters(index)

    End Sub




End Class
