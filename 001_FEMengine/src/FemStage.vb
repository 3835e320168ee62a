''' <summary>
''' Holds what one analysis stage changes or imposes: node and element deactivations, imposed
''' displacements and stresses, loads, equal-DOF ties, strength and material changes, plus separate
''' settings for flow, consolidation and dynamic runs. Every list starts empty and is filled from
''' outside this class. AnalysisType and FlowAnalysisType take one of the integer constants declared
''' beside them. Both constructors set the stage tolerance. The one-argument form reuses it as the
''' substep tolerance and fixes substepDist at 0.05.
''' </summary>
Public Class FemStage
#Region "general"
    Public DeactivateNodes As New List(Of Integer)
    Public DeactivateElements As New List(Of Integer)
    Public imposedDisplacements As New List(Of ImposedDisplacement)
    Public PartialDeactivateElements As New List(Of StagePartialDeactivation)
    Public PrestressedEles As New List(Of Integer)
    ''' <summary>
    ''' Kept as a list separate from PrestressedEles; nothing here ties the two lengths together.
    ''' </summary>
    Public PrestressedValues As New List(Of Double)
    Public ElementTractionForces As New List(Of TriangleTraction) 'NodeLoadFromTractionStates  -triangle only-
    Public BodyForceEx As New List(Of BodyForceEX)
    Public BodyForceExIntersect As New List(Of BodyForceEXint)
    Public PointLoads As New List(Of NodeLoad)
    Public trapezoidLoads As New List(Of trapezoidload)
    Public equalDofs As New List(Of equalDof)
    Public undrainedStatus As New List(Of Integer) 'nodes in equivalent undrained status
    Public ChangedStrength As New List(Of StageStrength) 'changed values only active during the stage
    Public ChangeElementMaterial As New List(Of StageChangeMat)
    Public HSelementsAproxGF As New List(Of Integer)
    Public contractions As New List(Of Contraction)
    Public ImposedStressStates As New List(Of StressState)
    Public StageTolerance As Double
    Public substepTolerance As Double
    Public substepDist As Double
    Public AnalysisType As Integer
    ''' <summary>
    ''' Values for AnalysisType.
    ''' </summary>
    Public Const Plastic As Integer = 0
    Public Const consolidation As Integer = 1
    Public Const dynamic As Integer = 2
    Public Const strengthReduction As Integer = 3

#End Region

#Region "Flow Analysis"
    Public DeactivateNodesFlow As New List(Of Integer)
    Public DeactivateElementsFlow As New List(Of Integer)
    Public imposeHnodesFlow As New List(Of HeadRestrain)
    Public imposeQnodesFlow As New List(Of QRestrain)
    Public equalDofsFlow As New List(Of equalDof)
    Public permeabilityBoundaries As New List(Of PermeabilityBoundary)
    Public PressureToStructuralentries As New List(Of pressureToStructural)
    Public FlowAnalysisType As Integer
    ''' <summary>
    ''' Values for FlowAnalysisType.
    ''' </summary>
    Public Const DryAnalysis As Integer = 0
    Public Const SteadyStateFlow As Integer = 1
    Public Const SteadyStateFlowUnconfined As Integer = 2
    Public watertableInit As New WaterTable
    Public SeepageNodes As New List(Of Integer)
    Public ignoreSuction As Boolean = True
#End Region

#Region "consolidation"
    Public DeactivateNodesCons As New List(Of Integer)
    Public imposeDPnodesCons As New List(Of excessPressureRestrain)
    Public dt_cons As Double
    Public nsteps_cons As Integer
#End Region

#Region "dynamic"
    Public dt_dyn As Double
    Public nsteps_dyn As Integer
    Public dynamicPointLoads As New List(Of NodeLoad)
#End Region
    ''' <summary>
    ''' The parameter has no type, so it arrives as Object and is converted to Double when assigned.
    ''' </summary>
    Public Sub New(ByVal StageTolerance)
        Me.StageTolerance = StageTolerance
        Me.substepTolerance = StageTolerance
        Me.substepDist = 0.05
    End Sub
    Public Sub New(ByVal StageTolerance, ByVal substeptolerance, ByVal substepdist)
        Me.StageTolerance = StageTolerance
        Me.substepTolerance = substeptolerance
        Me.substepDist = substepdist
    End Sub
End Class
