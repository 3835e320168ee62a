''' <summary>
''' Modal dialog for editing a design section's finite-element stage settings: arc-length control,
''' substep increment and tolerance, analysis type, and dynamic and consolidation parameters. The
''' staging constructor fills the stage combo boxes from the parent section's first staging and
''' loads the chosen stage into the controls. It then blocks in ShowDialog until OK or Cancel hides
''' the form. Only when OK sets GetVals are the values written back, through the GetForm overloads
''' in the order section, staging list, stage. The stage range comes from the radio buttons.
''' </summary>
Public Class FRM_FEM_ARC_LENGTH
    Public GetVals As Boolean
    Public MyStageIndex As Integer
    ''' <summary>
    ''' Builds the form only to register its controls under the given XML node for localization; it
    ''' shows no dialog and touches no project data.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()

        Call MOD_Localization.AddControlFormToXml(CType(Me, Form), xDoc, node)
    End Sub
    Sub New(ByRef DS_index As Integer, ByRef MyN As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call InitFormLocale()
        With Project3D
            ' Stage lists and values come from the parent section, so a child section index edits
            ' its parent's stages.
            Dim myParent As Integer = GetMyDSparent(.DesignSections, DS_index)
            MyStageIndex = MyN
            Call UpdateStageListComboBox(.DesignSections(myParent).Staging(0).S, CBX_ApplyStage)
            Call UpdateStageListComboBox(.DesignSections(myParent).Staging(0).S, CBX_Stage1)
            Call UpdateStageListComboBox(.DesignSections(myParent).Staging(0).S, CBX_Stage2)
            Call UpdateMyFRM(.DesignSections(myParent), MyN)
            CBX_ApplyStage.SelectedIndex = MyStageIndex
            CBX_Stage1.SelectedIndex = 0
            ' The end-of-range box starts at GetNumberOfStages, the value that method returns for
            ' the section.
            CBX_Stage2.SelectedIndex = .DesignSections(myParent).GetNumberOfStages()

            ' ShowDialog returns once a button handler hides the form; GetVals stays False after
            ' Cancel, so nothing is saved.
            Call ShowDialog()

            If Me.GetVals Then
                Call GetForm(.DesignSections(myParent))

            End If
        End With
    End Sub


    Private Sub InitFormLocale()
        Try
            ' Localization errors are swallowed so the dialog still opens with its designer text.
            Call MOD_Localization.InitFormLocale(CType(Me, Form))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateMyFRM(ByRef DS As DesignSection, ByRef MyN As Integer)
        Call UpdateMyFRM(DS.Staging(0).S(MyN))
    End Sub
    Private Sub UpdateMyFRM(ByRef ST As Stage)
        ' arc length control
        CHK_ArcLength.Checked = ST.UseArcLengthControl
        ' substep increment tol
        Me.TXT_InitialSubstepIncrement.Text = ST.FE_InitialSubStepIncrement
        Me.TXT_SubstepRelativeTol.Text = ST.FE_SubStepRelativeTolerance
        ' analysis type
        Me.CBX_AnalysisType.SelectedIndex = ST.AnalysisType
        Me.TXT_dynaDt.Text = ST.dynaDt
        Me.TXT_dynaN.Text = ST.dynaN
        Me.TXT_consolidationDT.Text = ST.Stage_Duration

    End Sub
    ''' <summary>
    ''' The text boxes are checked as Double in BTNOk_Click before this runs, so the implicit
    ''' string-to-number assignments get parseable text.
    ''' </summary>
    Private Sub GetForm(ByRef ST As Stage)
        ' arc length control
        ST.UseArcLengthControl = CHK_ArcLength.Checked
        ' substep increment tol
        ST.FE_SubStepRelativeTolerance = Me.TXT_SubstepRelativeTol.Text
        ST.FE_InitialSubStepIncrement = Me.TXT_InitialSubstepIncrement.Text
        ' analysis type
        ST.AnalysisType = Me.CBX_AnalysisType.SelectedIndex
        ST.dynaDt = Me.TXT_dynaDt.Text
        ST.dynaN = Me.TXT_dynaN.Text
        ST.Stage_Duration = Me.TXT_consolidationDT.Text
        ' Only these two analysis types set the strength-reduction and consolidation flags; other
        ' types leave both flags as they were.
        If ST.AnalysisType = DesignSection.StageAnalysisTypes.CphiReductionAnalysis Then
            ST.PerformStrengthReductionAnalysis = True
            ST.PerformConsolidation = False
        ElseIf ST.AnalysisType = DesignSection.StageAnalysisTypes.CoupledConsolidationAnalysis Then
            ST.PerformStrengthReductionAnalysis = False
            ST.PerformConsolidation = True
        End If
    End Sub
    Private Sub GetForm(ByRef ST As List(Of Stage))
        Dim startIndex As Integer = 0
        Dim endIndex As Integer = ST.Count - 1
        ' With neither radio button checked, all stages from 0 to Count - 1 are written.
        If Me.RB_Apply_ToStage.Checked Then
            startIndex = Me.CBX_ApplyStage.SelectedIndex
            endIndex = startIndex
        End If
        If Me.RB_Apply_FromStageToStage.Checked Then
            ' Example: Stage1 = 1 and Stage2 = 3 write stages 1, 2 and 3; if Stage1 is above
            ' Stage2, the For loop runs zero times.
            startIndex = Me.CBX_Stage1.SelectedIndex
            endIndex = Me.CBX_Stage2.SelectedIndex
        End If

        For i = startIndex To endIndex
            Call Me.GetForm(ST(i))
        Next

    End Sub
    Private Sub GetForm(ByRef DS As DesignSection)
        ' The same settings and stage range are applied to every staging from 0 to
        ' GetNumberOfWalls inclusive.
        For i = 0 To DS.GetNumberOfWalls
            Call Me.GetForm(DS.Staging(i).S)
        Next
    End Sub



    Private Sub RB_Apply_ToStage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Apply_ToStage.CheckedChanged
        CBX_ApplyStage.Enabled = RB_Apply_ToStage.Checked
    End Sub
    Private Sub RB_Apply_FromStageToStage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Apply_FromStageToStage.CheckedChanged
        PAN_ApplyToStages.Enabled = RB_Apply_FromStageToStage.Checked
    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        For Each tb As TextBox In New TextBox() {TXT_SubstepRelativeTol, TXT_InitialSubstepIncrement, TXT_dynaDt, TXT_dynaN, TXT_consolidationDT}
            Dim v As Double
            ' The first field that does not parse is focused and selected, and the dialog stays
            ' open with GetVals unchanged.
            If Not Double.TryParse(tb.Text, v) Then
                tb.Focus()
                tb.SelectAll()
                Return
            End If
        Next
        GetVals = True
        Me.Hide()

    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click

        Me.Hide()

    End Sub

    Public Sub Form_loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Global flag is True while this form is shown and reset once it is hidden.
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If


    End Sub

    Private Sub CBX_AnalysisType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_AnalysisType.SelectedIndexChanged
        ' Only coupled consolidation shows the duration panel and only dynamic analysis shows the
        ' time-step panel; plastic and strength-reduction show neither.
        If CBX_AnalysisType.SelectedIndex = DesignSection.StageAnalysisTypes.PlasticAnalysis Then
            Pnl_consolidation.Visible = False
            Pnl_dynamic.Visible = False
        ElseIf CBX_AnalysisType.SelectedIndex = DesignSection.StageAnalysisTypes.CoupledConsolidationAnalysis Then
            Pnl_consolidation.Visible = True
            Pnl_dynamic.Visible = False
        ElseIf CBX_AnalysisType.SelectedIndex = DesignSection.StageAnalysisTypes.CphiReductionAnalysis Then
            Pnl_consolidation.Visible = False
            Pnl_dynamic.Visible = False
        ElseIf CBX_AnalysisType.SelectedIndex = DesignSection.StageAnalysisTypes.DynamicAnalysis Then
            Pnl_consolidation.Visible = False
            Pnl_dynamic.Visible = True
        End If

    End Sub
End Class
