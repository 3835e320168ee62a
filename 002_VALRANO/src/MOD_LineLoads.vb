''' <summary>Line loads of a design section (on the ground surface, in the soil or on a wall).</summary>
Module MOD_LineLoads

    ''' <summary>
    ''' A line load (per unit length out of plane) at X, with per-stage elevation Z, vertical load Pz
    ''' (down positive), horizontal load Px and activity IsActive (all indexed by stage, sized by
    ''' RedimLineLoad). IsSurface keeps it on the ground surface; IsOnWall applies it to wall
    ''' WallIndex. ElasticityEquation selects the elastic solution for the lateral pressure it gives
    ''' (see SH_LineLoad); CutOffAboveElevation drops the pressure above the load. Type is the load
    ''' case type used for the load factors.
    ''' </summary>
    Public Class LineLoad
        Public Name As String = ""
        Public X As Double
        Public Y As Double
        Public Z() As Double = {0.0}
        Public Pz() As Double = {0.0}
        Public Px() As Double = {0.0}
        Public IsActive() As Boolean = {False}
        Public WallIndex As Integer
        Public IsSurface As Boolean = True
        Public IsOnWall As Boolean
        Public ElasticityEquation As Integer
        Public Type As Integer
        Public CutOffAboveElevation As Boolean
        Public MyColor As Color = Color.Black
    End Class

End Module
