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
