' Program-wide enums that the modules use unqualified.

''' <summary>
''' Unit system of a project (ProjectInformation.UnitSystem, 1-based; UnitConvert(UnitSystem - 1)).
''' Every spelling in the modules points here.
''' </summary>
Public Enum eUNIT_SYSTEM
    US = 1          ' ft, kip, ksf, in
    SI = 2          ' m, kN, kPa, cm
    Tonnes = 3      ' m, t, t/m2, cm
    m_MN = 4        ' m, MN, MPa, mm
    cm_kN = 5       ' m, kN, kN/cm2, cm
End Enum

''' <summary>Items of the model tree of the main window that a change asks to refresh.</summary>
Public Enum eModelTreeItem
    None = 0
    pAreaSurchargeStaging = 1
End Enum

''' <summary>Basal stability methods of a stage (BasalFSmethod.BasalFS_equation).</summary>
Public Enum BASAL_FS_equation
    VarAa = 0           ' standard (Bjerrum-Eide), the default method
    PrandtlCN = 1
    Circular = 2
    Prandtl = 3
End Enum

''' <summary>Driving side of a wall (DR_Side): ground retained on the left or on the right.</summary>
Public Enum eDR
    DR_Left = -1
    DR_Right = 1
End Enum

''' <summary>Side of the wall that a desktop command applies to (sectorAll: every setting).</summary>
Public Enum _Global
    sectorAll = 0
    sectorBoth = 3
End Enum

''' <summary>Mouse tracking mode of the plan view (TrackCommand): 0 plain clicks, the zoom buttons (1, 2), or OnClick, where a click re-centres the plan.</summary>
Public Enum TrackingType
    OnClick = 3
End Enum
