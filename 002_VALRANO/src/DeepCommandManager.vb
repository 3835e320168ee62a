''' <summary>
''' Active command of the plan/section editor. A command is named after its button ("PushAddStrut3D",
''' "PushMovePlan" ...); the window switches one on with Activate, the mouse handlers ask IsActive,
''' and ResetAllCommand ends every command.
''' </summary>
Module DeepCommandManager

    ''' <summary>
    ''' Ordinal, case-insensitive matching, so "pushmoveplan" and "PushMovePlan" name the same
    ''' command; because Activate clears first, the set holds at most one name.
    ''' </summary>
    Private ReadOnly ActiveCommands As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Clearing first ends any other command, so after Activate("PushMovePlan"),
    ''' IsActive("PushAddStrut3D") is False; activating the same name twice leaves the same single
    ''' entry.
    ''' </summary>
    Public Sub Activate(ByVal CommandName As String)
        ActiveCommands.Clear()
        ActiveCommands.Add(CommandName)
    End Sub

    ''' <summary>
    ''' False before any Activate and after ResetAllCommand.
    ''' </summary>
    Public Function IsActive(ByVal CommandName As String) As Boolean
        Return ActiveCommands.Contains(CommandName)
    End Function

    ''' <summary>
    ''' Leaves no command active, so every IsActive call returns False until the next Activate.
    ''' </summary>
    Public Sub ResetAllCommand()
        ActiveCommands.Clear()
    End Sub

End Module

''' <summary>Options of the desktop command centre (menu/voice commands on a design section).</summary>
Public Enum _DesktopCommands
    ''' <summary>
    ''' Members without a value count up from the one before, so apply2right is 2.
    ''' </summary>
    Result_WallDisplacement_apply2Left = 1
    Result_WallDisplacement_apply2right
    ' active-side pressure methods: METHOD .. PRONTO is one contiguous range
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD = 100
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_MINIMUM_ACTIVE
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_STRENGTH_REDUCTION
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CUT_SLOPE_INTERSECTION
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CAQUOT
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CULMANN
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_PRONTO
    CHECK_ACTIVE_SIDE_PRESSURE_METHOD_TRITER_AEP
    CHECK_ACTIVE_SIDE_PRESSURE_DFR_APPENDIX_B
    Drive_CalculateUsingAashto97Pressures
    Drive_CalculateUsingCaquot
    Drive_cantileverAnchored
    Drive_PassiveVerticalFullHeightIfEmbedmentPresent
    Drive_Include3Dpressure
    Drive_UseUtaPmin
    Drive_UseKahM3FRAdiabatic
    ''' <summary>
    ''' Counting up from 200, SHERMAN is 201 and Res_UseRankinePassive is 211.
    ''' </summary>
    CHECK_GROUND_RESISTANCE_PRESSURE = 200
    CHECK_GROUND_RESISTANCE_PRESSURE_SHERMAN
    CHECK_GROUND_RESISTANCE_PRESSURE_VERTICAL
    CHECK_GROUND_RESISTANCE_PRESSURE_CATBIRD
    CHECK_GROUND_RESISTANCE_PRESSURE_BOWLES
    CHECK_GROUND_RESISTANCE_PRESSURE_TERZAGHI_PECK
    CHECK_GROUND_RESISTANCE_PRESSURE_EBA
    CHECK_GROUND_RESISTANCE_PRESSURE_EBA_USER_DEFINED_FR_KR
    CHECK_PASSIVE_VERTICAL_PRESSURE
    Res_Include3Dpressure
    Res_USE_APP_B
    Res_UseRankinePassive
    CHECK_ARCHING_ACTIVE_SIDE = 300
    CHECK_APPLY_ROWES_REDUCTION_PER_WW4S_GUIDELINE_WESPINESKI_1125
    ''' <summary>
    ''' BERM_DROP_ZERO is 400, so Water_Useliner is 406.
    ''' </summary>
    CHECK_GROUNDWATER_BERM_DROP_ZERO = 400
    CHECK_GROUNDWATER_FREQUENCY_DROP
    CHECK_GROUNDWATER_DROP_NAVAL_FC_11_01
    CHECK_GROUNDWATER_NO_DROP
    CHECK_GROUNDWATER_STRIP_DROP_ZERO
    CHECK_GROUNDWATER_DROP_NET_FORCE
    Water_Useliner
    ConsiderDifferentReductions = 500
    CHECK_ALLOW_TIEBACK_FORCE_DREDUCTION
    CHECK_TIEBACK_STIFFNESS_DIRECTRODUCTION
    DS_Redesign_Tie_Rod_Supports
    ''' <summary>
    ''' The group runs from 600 to Stab_OptimizeFOSbyChangingWedge at 603.
    ''' </summary>
    EQ_Loading = 600
    Stab_Use_HTD_Piers
    Stab_UseToe
    Stab_OptimizeFOSbyChangingWedge
    Display_flexuralDeformation_MomentLoadsByStage = 700
    Display_flexuralDeformation_MomentLoadsByStageAndWall
    Display_flexuralDeformation_totalMomentLoads
    Display_flexuralDeformation_MomentLoadsByConsolidatedStage
    Display_flexuralDeformation_ComputeForEntireExcavationPlan
    Cost_Apply2AllInstallationStages = 800
    Cost_Apply2EachStage
    ''' <summary>
    ''' Numbering continues to EnterSlopeCharacterization at 904.
    ''' </summary>
    UndrainedDesignCalculation = 900
    UndrainedDesignCalculationAnalysisVerification
    UndrainedDesignCalculationSensitivityAnalysis
    IncludeWallFrictionForClays
    EnterSlopeCharacterization
End Enum
