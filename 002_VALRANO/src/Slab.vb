''' <summary>
''' A concrete fill of a pipe strut as MOD_Concrete.Pipe_CIRCOL_Mult reads it: the concrete
''' diameter D, the concrete strength Fc and the steel yield Fy.
''' </summary>
Public Structure Slab
    Public D As Double
    Public Fc As Double
    Public Fy As Double
End Structure
