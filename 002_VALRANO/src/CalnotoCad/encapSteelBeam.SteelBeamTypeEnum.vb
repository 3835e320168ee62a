Namespace CalnotoCad
Partial Friend Class encapSteelBeam
    ''' <summary>SteelBeam.Type: 0 I/H section, 1 pipe, 2 hollow rectangular section, 3 channel.</summary>
    Friend Enum ENUM_STEELBEAM
        IPE = 0
        CHS = 1
        SHS = 2
        PIP = 3
    End Enum
End Class
End Namespace
