''' <summary>The kinds of item a 3D connection or anchor refers to by its tag.</summary>
Module MOD_AnchorsInPerimeters

    ''' <summary>STRUT_TAG_TYPE of a steel connection: 0 the tag names a strut, 1 a waler.</summary>
    Public Enum ItemType
        Strut = 0
        Waler = 1
    End Enum

End Module
