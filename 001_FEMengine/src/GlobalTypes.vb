''' <summary>
''' Element kinds beside the Element.Type constants (0 to 9), which the outputs filter on.
''' </summary>
Public Module GlobalTypes
    Public Enum ElementTypes
        HINGE_ELEMENT = 10
        MULTILINEARSPRING_ELEMENT = 11
        PERMEABILITY_INTERFACE = 12
    End Enum
End Module
