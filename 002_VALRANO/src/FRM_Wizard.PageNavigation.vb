' Runs a tabbed input wizard: the Next and Previous buttons step through the tab pages, and the
' page-change handler sets the buttons for each page. On the last page, clicking Next builds the
' model for design section nSectionCur in Project3D, checks its links and closes the form with OK.
' Validating handlers keep numeric text boxes from losing focus until their text parses, and
' Me_Convert_Units fills the unit captions and default dimensions for a unit system. The DGR row
' handlers fill depth, height and elevation into new grid rows, but they do nothing while
' GridsAreUpdatingB is set.
Imports VALRANO.MODhelp
Imports DeepExLinkCsharp.DeepExLinkCs
Imports DeepExCloud
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_3D_Project.MOD_3D_Types
Imports VALRANO.MODprojectInfo
Imports VALRANO.ModGeotechnical
Imports VALRANO.MODdeclarations
Imports VALRANO.MODmessages
Imports VALRANO.MOD_SoilDataBase
Imports VALRANO.MOD_DesignSections
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_Settings

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Clears the error icon that the Validating handler set, once the box holds acceptable text.
    ''' </summary>
    Private Sub TXT_Lq_Validated(sender As Object, e As EventArgs)
        ErrorProvider1.SetError(sender, "")
        Dim senderText As String = sender.text
    End Sub
    ''' <summary>
    ''' ValidatePositiveNumber throws for empty, non-numeric or negative text. The catch shows that
    ''' message and sets e.Cancel so focus stays in the box until it is corrected.
    ''' </summary>
    Private Sub TXT_Lq_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Try
            ValidatePositiveNumber(sender)
            Dim p1 As Double = CDbl(sender.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets every unit caption from the ProjectInformation that ResetProjectInfo fills for unit
    ''' system MyU. It then writes a full set of default dimensions and loads into the input boxes,
    ''' overwriting whatever the user had typed.
    ''' </summary>
    Private Sub Me_Convert_Units(ByVal MyU As Integer)
        Dim unitLabels As MODprojectInfo.ProjectInformation
        ResetProjectInfo(unitLabels, MyU)
        LAB_L1.Text = unitLabels.UnitL
        LAB_L2.Text = unitLabels.UnitL
        LAB_L3.Text = unitLabels.UnitL
        LAB_L4.Text = unitLabels.UnitL
        LAB_L5.Text = unitLabels.UnitL
        LAB_L6.Text = unitLabels.UnitL
        LAB_L7.Text = unitLabels.UnitL
        LAB_L8.Text = unitLabels.UnitL
        LAB_L9.Text = unitLabels.UnitL
        LAB_L10.Text = unitLabels.UnitL
        LAB_L11.Text = unitLabels.UnitL
        LAB_L12.Text = unitLabels.UnitL
        LAB_L13.Text = unitLabels.UnitL
        LAB_L14.Text = unitLabels.UnitL
        LAB_L15.Text = unitLabels.UnitL
        LAB_L16.Text = unitLabels.UnitL
        LAB_L19.Text = unitLabels.UnitL
        LAB_L20.Text = unitLabels.UnitL
        LAB_L21.Text = unitLabels.UnitL
        LAB_L40.Text = unitLabels.UnitL
        LAB_L41.Text = unitLabels.UnitL
        LAB_L42.Text = unitLabels.UnitL
        LAB_L46.Text = unitLabels.UnitL
        LAB_DX40.Text = unitLabels.UnitD
        LAB_DX41.Text = unitLabels.UnitD
        ' The caption is the force unit and the length unit joined by a slash, for example UnitF
        ' "/" UnitD.
        LAB_SP1.Text = unitLabels.UnitF & "/" & unitLabels.UnitD
        LAB_Q1.Text = unitLabels.UnitS
        LAB_Q2.Text = unitLabels.UnitS
        LAB_Q3.Text = unitLabels.UnitS
        LAB_Q4.Text = unitLabels.UnitS
        Label37.Text = unitLabels.UnitL
        LAB_L60.Text = unitLabels.UnitL
        LAB_L61.Text = unitLabels.UnitL
        LAB_L62.Text = unitLabels.UnitL
        LAB_L63.Text = unitLabels.UnitL
        LAB_L64.Text = unitLabels.UnitL
        LAB_L65.Text = unitLabels.UnitL
        LAB_L66.Text = unitLabels.UnitL
        LAB_L70.Text = unitLabels.UnitL
        LAB_L71.Text = unitLabels.UnitL
        LAB_L72.Text = unitLabels.UnitL
        LAB_L73.Text = unitLabels.UnitL
        LAB_L73.Text = unitLabels.UnitL
        LAB_WL1.Text = unitLabels.UnitWL
        LAB_WL2.Text = unitLabels.UnitWL
        LAB_WL3.Text = unitLabels.UnitWL
        ' Unit system 1 gets one default set, and every other value falls to the Else set. Its
        ' lengths are roughly a third as large, in line with ExamineDeadManReasonableSettings,
        ' which treats systems above 1 as metric.
        If MyU = 1 Then
            TXT_L1.Text = CStr(25)
            TXT_L2.Text = CStr(20)
            TXT_L3.Text = CStr(20)
            TXT_L4.Text = CStr(30)
            TXT_BASE_GROUND_EL.Text = CStr(-60)
            TXT_h1.Text = CStr(10)
            TXT_Mooring_Load_Normal.Text = CStr((6))
            TXT_Mooring_Load_HighWave.Text = CStr((4))
            TXT_Mooring_Load_EQK.Text = CStr((3))
            TXT_TIDAL.Text = CStr(5)
            TXT_D.Text = CStr(45)
            TXT_Hwall.Text = CStr(50)
            TXT_BlockWidth.Text = CStr(20)
            TXT_BlockH.Text = CStr(6)
            TXT_BlockOffset.Text = CStr(0.5)
            TXT_BLOCK_TOP.Text = CStr(8)
        Else
            TXT_L1.Text = CStr(8)
            TXT_L2.Text = CStr(5)
            TXT_L3.Text = CStr(5)
            TXT_L4.Text = CStr(10)
            TXT_BASE_GROUND_EL.Text = CStr(-18)
            TXT_h1.Text = CStr(3)
            TXT_Mooring_Load_Normal.Text = CStr(80)
            TXT_Mooring_Load_HighWave.Text = CStr(60)
            TXT_Mooring_Load_EQK.Text = CStr((40))
            TXT_TIDAL.Text = CStr((1.5))
            TXT_D.Text = CStr(20)
            TXT_Hwall.Text = CStr(16.5)
            TXT_BlockWidth.Text = CStr(8)
            TXT_BlockH.Text = CStr(1.8)
            TXT_BlockOffset.Text = CStr(0.25)
            TXT_BLOCK_TOP.Text = CStr(4)

        End If
    End Sub
    ''' <summary>
    ''' CheckedChanged fires both when the button is checked and when it is unchecked, so the Else
    ''' branch disables the two-step load boxes once another option is chosen.
    ''' </summary>
    Private Sub RB_Q_twoStep_CheckedChanged(sender As Object, e As EventArgs)
        If sender.checked = True Then
            TXT_q1.Enabled = True
            TXT_q2.Enabled = True
            TXT_LQ1.Enabled = True
            TXT_LQ2.Enabled = True
        Else
            TXT_q1.Enabled = False
            TXT_q2.Enabled = False
            TXT_LQ1.Enabled = False
            TXT_LQ2.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the triangular load boxes: they are editable only while this option is
    ''' checked.
    ''' </summary>
    Private Sub RB_Q_triangular_CheckedChanged(sender As Object, e As EventArgs)
        If (sender.checked = True) Then
            TXT_Qtriang.Enabled = True
            TXT_LQ_Triang.Enabled = True
        Else
            TXT_Qtriang.Enabled = False
            TXT_LQ_Triang.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The last-page test is made first, so on the final page Next finishes the wizard instead of
    ''' advancing. Changing SelectedIndex raises TBC_Wizard_SelectedIndexChanged, which then sets
    ''' the Previous visibility and Next caption for the new page.
    ''' </summary>
    Private Sub BTN_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Next.Click
        Dim myTag As Integer = TBC_Wizard.SelectedIndex
        If myTag = TBC_Wizard.TabPages.Count - 1 Then

            BTN_Previous.Visible = True
            BTN_Next.Text = "OK"

            ' The model is built before ExamineAllLinks runs on the same section. Setting
            ' DialogResult closes a form shown modally and reports OK to its caller.
            GenerateMyWizardModel()

            ExamineAllLinks(nSectionCur, MOD_3D_Project.Project3D.DesignSections)
            Me.DialogResult = DialogResult.OK


        ElseIf myTag = 0 Then
            BTN_Previous.Visible = True
            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = 1
        ElseIf myTag = 1 Then

            ' Problem type 5 must pass the deadman check before page 1 is left. The check returns
            ' False even when the user accepts the proposed lengths, so a second Next click
            ' re-checks the new values and then moves on.
            If MyProblemType = 5 Then
                If (Not ExamineDeadManReasonableSettings()) Then
                    Exit Sub
                End If
            End If
            BTN_Previous.Visible = True
            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = 2


        ElseIf myTag = 2 Then


            BTN_Previous.Visible = True
            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = 3


        ElseIf myTag = 3 Then


            BTN_Previous.Visible = True
            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = 4

        ElseIf myTag = 4 Then
            BTN_Previous.Visible = True

            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = 5

        ElseIf myTag = TBC_Wizard.TabPages.Count - 2 Then

            BTN_Previous.Visible = True
            BTN_Next.Text = "Next"
            TBC_Wizard.SelectedIndex = TBC_Wizard.TabPages.Count - 1

        Else
            BTN_Previous.Visible = True
            If LangNumber = 1 Then
                BTN_Next.Text = "Successivo"
            Else
                BTN_Next.Text = "Next"
            End If
            TBC_Wizard.SelectedIndex = TBC_Wizard.SelectedIndex + 1
        End If


    End Sub
    ''' <summary>
    ''' Moves back exactly one page for indices 1 to 6. Index 1 hides Previous because page 0 has
    ''' nothing before it. Any other index falls through and nothing happens.
    ''' </summary>
    Private Sub BTN_Previous_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Previous.Click
        Select Case TBC_Wizard.SelectedIndex
            Case 1
                BTN_Previous.Visible = False
                If LangNumber = 1 Then
                    BTN_Next.Text = "Successivo"
                Else
                    BTN_Next.Text = "Next"
                End If
                TBC_Wizard.SelectedIndex = 0

            Case 2
                BTN_Previous.Visible = True
                If LangNumber = 1 Then
                    BTN_Next.Text = "Successivo"
                Else
                    BTN_Next.Text = "Next"
                End If
                TBC_Wizard.SelectedIndex = 1

            Case 3
                BTN_Previous.Visible = True

                If LangNumber = 1 Then
                    BTN_Next.Text = "Successivo"
                Else
                    BTN_Next.Text = "Next"
                End If
                TBC_Wizard.SelectedIndex = 2

            Case 4
                BTN_Previous.Visible = True
                If LangNumber = 1 Then
                    BTN_Next.Text = "Successivo"
                Else
                    BTN_Next.Text = "Next"
                End If
                TBC_Wizard.SelectedIndex = 3

            Case 5
                BTN_Previous.Visible = True
                If LangNumber = 1 Then
                    BTN_Next.Text = "Successivo"
                Else
                    BTN_Next.Text = "Next"
                End If
                TBC_Wizard.SelectedIndex = 4

            Case 6
                BTN_Previous.Visible = True
                BTN_Next.Text = "OK"
                TBC_Wizard.SelectedIndex = 5

        End Select

    End Sub
    ''' <summary>
    ''' Returns True unless the wall lengths are below the minimums. Unit system 1 uses a minimum of
    ''' 30 and an offset of 15, and systems above 1 use 10 and 5. The second wall must reach X1 =
    ''' max(D + DMin, hMin + DMin). For example, in system 1 with D = 45, X1 = max(60, 45) = 60, so
    ''' TXT_Hwall must be at least 30 and TXT_Hwall2 at least 60.
    ''' </summary>
    Private Function ExamineDeadManReasonableSettings() As Boolean
        ExamineDeadManReasonableSettings = True
        'this function opposed to the cost algoithm can change teh wizard data if necessary as it assumes that the cost algorithm cant yet be run.
        Dim hMin As Double = 30
        Dim DMin As Double = 15
        Dim X1 As Double = CDbl(TXT_D.Text)

        If (MOD_3D_Project.Project3D.GeneralInfo.UnitSystem > 1) Then 'i.e m or mm
            hMin = 10
            DMin = 5
        End If
        ' Adding DMin first and then taking the maximum makes X1 at least hMin + DMin even when D
        ' is small or zero.
        X1 += DMin
        X1 = Math.Max(X1, (hMin + DMin))
        Dim H2 As Double
        Dim H1 As Double = CDbl(TXT_Hwall.Text)
        H2 = CDbl(TXT_Hwall2.Text)
        ' Either shortfall triggers the prompt. A Yes overwrites both boxes with the computed
        ' minimums, but the function still returns False.
        If (H1 < hMin Or H2 < X1) Then
            ExamineDeadManReasonableSettings = False

            Dim Mystring As String = "Dimensions do not appear to be reasonable for a deadman type wall. Would you like DeepEX to select wall lengths?" & (vbCrLf)
            Mystring += "We will set deadman wall length H1= " & CStr(Math.Round(hMin, 3)) & MOD_3D_Project.Project3D.GeneralInfo.UnitL & vbCrLf
            Mystring += "and the front wall length H2= " & CStr(Math.Round(X1, 3)) & MOD_3D_Project.Project3D.GeneralInfo.UnitL

            If (MsgBox(Mystring, _
              MsgBoxStyle.YesNo, MyProgName & ":  Unreasonable dimensions") = MsgBoxResult.Yes) Then

                TXT_Hwall.Text = CStr(hMin)
                TXT_Hwall2.Text = CStr(X1)
            End If
        End If


    End Function
    ''' <summary>
    ''' Runs on every page change, whether the buttons or a click on a tab header caused it. Page 0
    ''' hides Previous and page 6 labels Next as the finishing step.
    ''' </summary>
    Private Sub TBC_Wizard_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TBC_Wizard.SelectedIndexChanged
        Select Case TBC_Wizard.SelectedIndex
            Case 0
                BTN_Previous.Visible = False
                BTN_Next.Text = "Next"

            Case 1
                BTN_Previous.Visible = True
                BTN_Next.Text = "Next"

            Case 2
                BTN_Previous.Visible = True
                BTN_Next.Text = "Next"

            Case 3
                BTN_Previous.Visible = True
                BTN_Next.Text = "Next"


            Case 4
                BTN_Previous.Visible = True

                BTN_Next.Text = "Next"

            Case 5
                BTN_Previous.Visible = True

                BTN_Next.Text = "Next"


            Case 6
                BTN_Previous.Visible = True
                BTN_Next.Text = "Ok"

        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the current design section from the wizard inputs and passes the analysis flags to
    ''' Launch_Wizard_Model.
    ''' </summary>
    Public Sub GenerateMyWizardModel()

        'The wizard works with a convenient set of dimensions and a convenient set of units.


        Dim MyUnitSystem As Integer = MOD_3D_Project.Project3D.GeneralInfo.UnitSystem

        ' UnitConvert is indexed from zero, so unit system n uses entry n - 1.
        If MyUnitSystem0 <> MyUnitSystem Then
            Dim myConverter As UnitConversion = DetermineUnitConvertor(UnitConvert(MyUnitSystem0 - 1), UnitConvert(MyUnitSystem - 1))
        End If

        ' Clearing the soil changes and prescribed loads first keeps a repeated run from stacking
        ' them on the previous wizard model.
        MOD_3D_Project.Project3D.DesignSections(nSectionCur).Soil_Changes.Clear()
        MOD_3D_Project.Project3D.DesignSections(nSectionCur).PrescribedLoads.Clear()

        Dim UsedW1 As Boolean
        Dim UsedSP1 As Boolean
        Dim UsedFE1 As Boolean

        ' The three checks run in order, and later ones overwrite UseSprings. With
        ' RB_AnalysisBoth, UseSprings is set True and then False, while both UsedSP1 and UsedW1
        ' stay True. RB_FEM alone turns on UseFE.
        If (RB_Paratie.Checked Or RB_AnalysisBoth.Checked) Then
            MOD_3D_Project.Project3D.DesignSections(nSectionCur).UseSprings = True
            UsedSP1 = True
        End If
        If (RB_Conventional.Checked Or RB_AnalysisBoth.Checked) Then
            MOD_3D_Project.Project3D.DesignSections(nSectionCur).UseSprings = False
            UsedW1 = True
        End If
        If (RB_FEM.Checked) Then
            MOD_3D_Project.Project3D.DesignSections(nSectionCur).UseSprings = False
            MOD_3D_Project.Project3D.DesignSections(nSectionCur).UseFE = True
            UsedFE1 = True
        End If
        Launch_Wizard_Model(Me, MyW1, MOD_3D_Project.Project3D.DesignSections(nSectionCur).Staging, MOD_3D_Project.Project3D.DesignSections(nSectionCur).MyInfo, MOD_3D_Project.Project3D.DesignSections(nSectionCur), nSectionCur, UsedW1, UsedSP1, UsedFE1, MOD_3D_Project.Project3D)

    End Sub
    ''' <summary>
    ''' Checks the text in three steps, and each failure throws an exception whose message the
    ''' caller shows: empty text, then non-numeric text, then a negative value.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        Dim p As String = sender.Text
        Dim canConvert As Boolean = IsNumeric(p)
        If canConvert = False Then
            Throw New Exception("Enter a numeric value")
        End If
        If canConvert = True Then
            ' CDbl keeps the fraction, so small negatives such as -0.4 fail the sign test while
            ' zero passes.
            Dim myvalue As Double = CDbl(sender.Text)
            If myvalue < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the duration error once the value has passed validation.
    ''' </summary>
    Private Sub TXT_DUR_Validated(sender As Object, e As EventArgs) Handles TXT_DUR.Validated
        ErrorProvider1.SetError(sender, "")
        Dim senderText As String = sender.text

        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' MOD_DesignSections.ValidateNumber checks the text is a number, and the extra test then
    ''' rejects negatives while still allowing zero.
    ''' </summary>
    Private Sub TXT_DUR_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DUR.Validating
        Try
            MOD_DesignSections.ValidateNumber(sender)
            Dim p1 As Double = CDbl(sender.text)
            If p1 < 0 Then
                Throw New Exception("Value must be positive or zero")

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the first support-level panel and hides the second. The handler ignores the checked
    ''' state, so it acts on each check change of this button.
    ''' </summary>
    Private Sub RB_SUP_EL1_CheckedChanged(sender As Object, e As EventArgs) Handles RB_SUP_EL1.CheckedChanged
        EFG_SUP2.Visible = False
        EFG_SUP1.Visible = True
    End Sub
    ''' <summary>
    ''' Moves the second panel onto the first one's position, so both options appear in the same
    ''' place on the form.
    ''' </summary>
    Private Sub RB_SUP_EL2_CheckedChanged(sender As Object, e As EventArgs) Handles RB_SUP_EL2.CheckedChanged
        EFG_SUP1.Visible = False
        EFG_SUP2.Visible = True
        EFG_SUP2.Location = EFG_SUP1.Location

    End Sub
    ''' <summary>
    ''' Fills the new row from the grid contents. An empty grid seeds depth TXT_CantD minus TXT_h2B
    ''' and height TXT_CantD. Otherwise the depth in column 0, two rows above the last index, is
    ''' stepped by 10 in system 1 or 3 otherwise. For example, a value of 12 in system 1 gives depth
    ''' and height 22.
    ''' </summary>
    Private Sub DGR_UserAddingRow(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs)
        If GridsAreUpdatingB Then
            Exit Sub
        End If
        Dim i As Integer
        Dim DefaultDimension As Double = 10

        i = DGR.Rows.Count - 1
        Try

            Dim ThisD1 As Double
            Dim ThisH As Double
            Dim MyD As Double
            MyD = CDbl(TXT_h2B.Text)
            If (i = -1) Then
                ThisD1 = CDbl(TXT_CantD.Text) - CDbl(TXT_h2B.Text)
                ThisH = CDbl(TXT_CantD.Text)
            Else
                If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Then
                    DefaultDimension = 10
                Else
                    DefaultDimension = 3
                End If
                ThisD1 = DGR.Item(0, Math.Max(i - 2, 0)).Value + DefaultDimension
                ThisH = ThisD1
            End If

            ' Writes to the row before the last index, which is where the row just added sits.
            i -= 1

            Update_DGR_Row(ThisD1, ThisH, i)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Seeds the added row from the row above it: depth plus 2, and height is that depth plus
    ''' TXT_h2B. For example, 8 above with h2B 3 gives depth 10 and height 13. Exceptions from empty
    ''' cells or non-numeric text are caught and the row is left as it is.
    ''' </summary>
    Private Sub DGR_AddRow(ByVal sender As Object, ByVal e As DataGridViewRowEventArgs)

        If GridsAreUpdatingB Then
            Exit Sub
        End If
        Dim i As Integer
        i = DGR.Rows.Count() - 1
        Try
            Dim ThisD1 As Double
            Dim ThisH As Double
            ' An empty grid falls back to the same defaults derived from TXT_CantD and TXT_h2B.
            If (i = -1) Then
                'This happens when one removes an entire datagridview row
                'this function is still being called, and no data can be accessed as there are no rows/columns
                'so we return the original default
                ThisD1 = CDbl(TXT_CantD.Text) - CDbl(TXT_h2B.Text)
                ThisH = CDbl(TXT_CantD.Text)
            Else
                ThisD1 = DGR.Item(0, Math.Max(e.Row.Index - 1, 0)).Value + 2
                ThisH = ThisD1 + CDbl(TXT_h2B.Text)
            End If
            i = e.Row.Index

            Update_DGR_Row(ThisD1, ThisH, i)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes depth to column 0, height to column 1, and elevation TXT_Top minus depth to column 2,
    ''' then numbers the row header from 1. For example, top 0 and depth 10 give elevation -10. If
    ''' TXT_Top is not numeric, the first two columns are already written when the catch stops the
    ''' rest.
    ''' </summary>
    Private Sub Update_DGR_Row(ByRef D1 As Double, ByVal H1 As Double, ByVal n As Integer)
        Try
            DGR.Item(0, n).Value = D1
            DGR.Item(1, n).Value = H1
            Dim MyTop As Double = CDbl(TXT_Top.Text)

            DGR.Item(2, n).Value = MyTop - D1
            DGR.Rows.Item(n).HeaderCell.Value = (n + 1).ToString

        Catch ex As Exception

        End Try


    End Sub
End Class
