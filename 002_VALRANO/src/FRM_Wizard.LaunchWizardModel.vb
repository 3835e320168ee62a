Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the design section from the wizard's fields, in this order: the boring, wall
    ''' section and wall (top, length) of the section; the model extents and units; the supports;
    ''' the stages for the problem type (the excavation and support stages, the circular shaft
    ''' with liners or the dead-man wall); the right wall of two-wall problems with its supports;
    ''' heel blocks, underpinning elements or the quay wall where the problem type has them; the
    ''' surcharges, stage durations and soil codes; the tieback prestress; and last the analysis
    ''' settings, thrust calculators and wall activations. ST and INF are DS's own staging and
    ''' plot window, which the steps fill through DS.
    ''' </summary>
    Private Sub Launch_Wizard_Model(ByRef FRM As FRM_Wizard, ByRef MyW As WallInstance, ByRef ST As List(Of StageHolder), ByRef INF As ProjectInformation,
                                    ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseConvB As Boolean, ByVal UseParatieB As Boolean,
                                    ByVal UseFEB As Boolean, ByRef P3 As Project3D_Deep)
        Dim MyU As Integer = P3.GeneralInfo.UnitSystem

        ' Boring (the list shows the borings from index 1) and wall.
        If FRM.CBX_Borings.SelectedIndex >= 0 Then DS.BoringIndex = Math.Min(FRM.CBX_Borings.SelectedIndex + 1, P3.Borings.Count - 1)
        ' The SPT list starts with "Not selected/default", so entry k is record k - 1.
        If FRM.CBX_SPTS.SelectedIndex >= 0 Then DS.SPTindex = FRM.CBX_SPTS.SelectedIndex - 1
        If FRM.CBX_WallSections.SelectedIndex >= 0 Then MyW.MyWallIndex = FRM.CBX_WallSections.SelectedIndex
        MyW.MyWallIndex = Math.Max(0, Math.Min(MyW.MyWallIndex, P3.WallSections.GetUpperBound(0)))
        If Not FRM.CHK_UseExistingWall.Checked Then GetWall(P3.WallSections(MyW.MyWallIndex))
        Wizard_GetMyWall(FRM, MyW, DS.ProjectInfo, P3)
        MyW.UseRT_Wall = FRM.RB_RT_Wall.Checked
        If MyW.UseRT_Wall Then MyW.MyRT_WallIndex = Math.Max(FRM.CBX_RT_WALL.SelectedIndex, 0)
        DS.SetNumberOfWalls(0)
        DS.UseRightWall = False
        MyW.Copy(DS.Staging(0).MyWall, True)

        ' Model extents, units and shape.
        WizardModelDimensions(FRM, DS, MyU)
        If MyProblemType = 9 Then DS.ShapeType = DesignSection.ExcShape.Axisymmetric Else DS.ShapeType = DesignSection.ExcShape.PlaneStrain

        ' Supports, then the stages that excavate to them.
        WizardSupports(DS.Supports, FRM, DS, P3)
        Select Case MyProblemType
            Case 9
                WizardStagesCircularWithLiners(FRM, DS.Staging(0), DS.MyInfo, DS, UseConvB, UseParatieB, P3)
            Case ProblemType_DeadManWall, ProblemType_BinTypeWall
                WizardStagesDeadManWall(FRM, DS.MyInfo, DS, UseConvB, UseParatieB, True, P3)
            Case Else
                WizardStages(FRM, DS.Staging(0), DS.MyInfo, DS, UseConvB, UseParatieB, P3)
        End Select

        ' Two-wall problems: the right wall mirrors the left one across the excavation. Struts
        ' span to it; tiebacks are repeated on it, pointing the other way.
        If FRM.CHK_UseRight.Checked AndAlso DS.GetNumberOfWalls() = 0 AndAlso MyProblemType <> 9 Then
            DS.AddRightWall(P3)
            Dim N As Integer = DS.Supports.Count - 1
            For i As Integer = 0 To N
                Dim SP As Support = DS.Supports(i)
                If SP.WallIndex <> 0 Then Continue For
                Select Case SP.Type
                    Case 1, 2
                        SP.WallIndexEnd = 1
                        SP.Lfree = Math.Max(DS.Staging(1).MyWall.X - SP.X, 0)
                    Case 0
                        Dim SR As New Support
                        CopySupport(SP, SR, True, True)
                        SR.WallIndex = 1
                        SR.WallIndexEnd = -1
                        SR.X = DS.Staging(1).MyWall.X
                        SR.Angle = 180 - SP.Angle
                        DS.Supports.Add(SR)
                        DS.TagManager.SetLastSupportTagAndIndex(DS)
                End Select
            Next
        End If

        ' Items of particular problem types.
        If MyProblemType = ProblemType_RakersOneWall AndAlso DS.Supports.Count > 0 Then WizardSetHeelBlocks(FRM, DS)
        If MyProblemType = ProblemType_SegmentedUnderpin Then WizardSetUnderpinElements(FRM, DS, P3)
        If MyProblemType = ProblemType_QuayWall OrElse MyProblemType = ProblemType_QuayWallSegmental OrElse MyProblemType = ProblemType_QuayWallSegmentalSlantedBase Then
            WizardSetupQuayProblem(DS, P3)
        End If

        ' Loads, stage durations and soil codes.
        WizardSurcharges(FRM, DS.GetNumberOfStages(), DS.Staging(0).MyWall, DS, P3)
        WizardTimeStages(FRM, DS.Staging(0).S)
        Dim CodeIndex As Integer = Math.Max(FRM.CBX_SoilCode.SelectedIndex, 0)
        Dim CodeCase As Integer = Math.Max(FRM.CBX_SoilCodeCase.SelectedIndex, 0)
        Wizard_GenerateSoilCodes(FRM, DS, CodeIndex, CodeCase)

        ' Tieback prestress from the apparent pressures of the last stage.
        If DS.Supports.Count > 0 AndAlso DS.Supports(0).Type = 0 AndAlso FRM.CHK_IncludePrestressTiebacks.Checked Then
            Dim ULT As Double = CDbl(FRM.TXT_TBdesign.Text)
            Dim PR As Double = CDbl(FRM.TXT_TBprestress.Text)
            Dim NS As Integer = DS.GetNumberOfStages()
            Wizard_GenerateTiebackProperties_Prestress(ULT, PR, DS, NS, P3.Borings(DS.BoringIndex), FRM.CHK_TB_EST.Checked, FRM.CHK_IncludePrestressTiebacks.Checked, DS.Staging(0).S, P3)
        End If

        ' Analysis settings.
        DS.UseConventional = UseConvB
        DS.UseSprings = UseParatieB
        DS.UseFE = UseFEB
        If FRM.CHK_NL_USE_LEM.Checked Then DS.NL_ANALYSIS_TYPE = 1 Else DS.NL_ANALYSIS_TYPE = 0
        DS.AutoTiebackMethod = FRM.CBX_TiebackFreeLength.SelectedIndex - 1
        DS.OptUseDistributionSurchargeApproachLEM = Math.Max(FRM.CBX_DistributionApproach.SelectedIndex, 0)
        DS.DEEP_RED.Use_Toe_FS = FRM.CHK_Toe_AutoDesign.Checked
        If IsNumeric(FRM.TXT_STRIP_BETA.Text) Then
            For Each H As StageHolder In DS.Staging
                For Each S As Stage In H.S
                    S.STRIP_BETA = CDbl(FRM.TXT_STRIP_BETA.Text)
                Next
            Next
        End If
        WizardStagesSetActivePassiveThurstCalculators(DS)

        ' The walls the wizard builds stand in every stage.
        For Each H As StageHolder In DS.Staging
            For Each S As Stage In H.S
                S.BaseWallIsActive = True
            Next
        Next
        DS.ExamineStageNames()
        DS.SetStageWallActivations()
        DS.Nstages = DS.GetNumberOfStages()
        DS.StageCur = 0
        ResetCalculatedDesignSection(DS, True)
    End Sub

End Class
