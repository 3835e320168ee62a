''' <summary>
''' One node of the flownet grid of a stage (MODwater, MOD_WaterFlowNet, Stage.Pwp): position,
''' total head H (Ho the head first placed on it), pore pressure u, conductivities and the
''' boundary flags, and the vertical stresses and uplift safety factor worked out from them.
''' </summary>
Public Structure GroundWaterPoint
    Public X As Double
    Public Y As Double
    ''' <summary>Total head (an elevation) solved at the node.</summary>
    Public H As Double
    ''' <summary>Head set on the node by the boundaries before the solution.</summary>
    Public Ho As Double
    ''' <summary>Pore water pressure (stress unit).</summary>
    Public u As Double
    ''' <summary>The head of the node is fixed at H (a boundary node).</summary>
    Public DefinedHead As Boolean
    ''' <summary>No flow passes through the node (inside a wall or impervious).</summary>
    Public ClosedFlow As Boolean
    ''' <summary>The node lies in the ground and takes part in the flownet.</summary>
    Public IsActive As Boolean
    Public IsAboveGWT As Boolean
    Public Kx As Double
    Public Ky As Double
    Public nPoisson As Double
    ''' <summary>Total and effective vertical stress at the node.</summary>
    Public SVT As Double
    Public SVE As Double
    ''' <summary>Safety factor against uplift, SVT / u.</summary>
    Public FS As Double
End Structure
