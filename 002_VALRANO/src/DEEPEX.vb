' Names kept from the program's former root namespace DEEPEX, which callers still qualify with it.
Namespace Global.DEEPEX

    ''' <summary>
    ''' Slab3D.Type: a perimeter slab (0) spans a wall perimeter, PER_Index; the wizard creates
    ''' slabs of this type.
    ''' </summary>
    Public Enum SlabTYPE
        Perimeter = 0
    End Enum

End Namespace
