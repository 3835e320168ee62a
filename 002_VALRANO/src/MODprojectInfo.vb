Module MODprojectInfo

    ''' <summary>
    ''' Project-wide unit settings: the unit system (1 = US, 2 = SI, 3 = metric tonnes, 4 = m/MN,
    ''' 5 = cm/kN), the unit labels shown in forms and reports, the conversion factors between the
    ''' unit kinds of the system, the rounding digits, and the drawing limits. ModMain.ResetProjectInfo
    ''' fills every field for a unit system.
    ''' </summary>
    Public Structure ProjectInformation
        Public UnitSystem As Integer

        ' unit labels
        Public UnitL As String      ' length (elevations, coordinates)
        Public UnitF As String      ' force per unit length of wall
        Public UnitD As String      ' section dimension
        Public UnitM As String      ' moment per unit length of wall
        Public UnitA As String      ' section area
        Public UnitFy As String     ' steel strength
        Public UnitE As String      ' modulus
        Public UnitS As String      ' stress
        Public UnitSxx As String    ' section modulus
        Public UnitI As String      ' moment of inertia
        Public UnitMM As String     ' millimetre label of the system
        Public UnitWL As String     ' line load of a track or strip
        Public UnitQ As String      ' bond, grout pressure (psi in US, kN/cm2 in cm_kN)
        Public UnitC As String      ' cohesion
        Public UnitWDL As String    ' weight per length of a member
        Public UnitgMat As String   ' unit weight of a material
        Public UnitDS As String     ' soil density

        ' conversion factors
        Public ConvDX As Double     ' section dimension to length (in -> ft, cm -> m ...)
        Public ConvLD As Double     ' length to section dimension (1 / ConvDX)
        Public ConvFY As Double     ' steel strength or modulus (UnitFy, UnitE) to force / UnitD^2
        Public ConvE As Double      ' modulus (UnitE) to force / UnitL^2 (ConvAE * ConvE = ConvFY)
        Public ConvG As Double      ' water unit weight to force / length^3
        Public ConvEA As Double     ' UnitD^2 in a UnitL^2 (length^2 to section dimension^2)
        Public ConvC As Double      ' cohesion and soil unit weight (UnitC, UnitDS) to force / UnitL^2 and ^3 (as ConvG)
        Public ConvAE As Double     ' area for stress checks (UnitA to UnitD^2)
        Public ConvWLtoF As Double  ' member weight (UnitWDL) to force per length
        Public ConvDC As Double     ' spacing of bars (UnitD to the detailing unit)

        ' rounding digits
        Public RoundF As Integer
        Public RoundDX As Integer
        Public RoundA As Integer
        Public RoundM As Integer
        Public RoundIX As Integer
        Public RoundSX As Integer

        ' drawing limits of the section view
        Public Left As Double
        Public Right As Double
        Public Top As Double
        Public Bottom As Double
    End Structure

End Module
