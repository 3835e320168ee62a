''' <summary>
''' Slab3D: a slab of the 3D project (perimeter slab or surface slab) placed at an elevation.
''' </summary>
Module MOD_Slabs3D
    Public Class Slab3D
    End Class
End Module
