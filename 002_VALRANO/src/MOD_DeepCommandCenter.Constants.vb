Partial Module MOD_DeepCommandCenter

    ''' <summary>Excavation side of a new wall tier: the right of the wall (as eDR.DR_Right).</summary>
    Public Const sectorRight As Integer = 1

    ''' <summary>GroundWaterStageData.Type of a lined excavation: both water levels kept as given (no drawdown).</summary>
    Public Const WMmlined As Integer = 2

    ''' <summary>Stage.AnalysisType of a consolidation run (Stage.Analysistype_Consolidation).</summary>
    Public Const BeamOnElasticAnalysis As Integer = 1

End Module

''' <summary>
''' What a click in the section view hit, as SupportElement.ConnectionTypeStart/End store it:
''' 99 a support, 110 a slab, 112 a support element, -1 nothing.
''' </summary>
Public Enum HitItem
    None = -1
    SupportRothButton = 99
    ReinforcementSlab = 110
End Enum
