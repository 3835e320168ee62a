Partial Module MOD_Concrete

    ''' <summary>
    ''' The shear check of a concrete member: its shear capacity VcapX (force per unit length of
    ''' wall, already divided by the safety factor) and its unbraced lengths Lx and Ly.
    ''' </summary>
    Public Structure Concrete_Check
        Public VcapX As Double
        Public Lx As Double
        Public Ly As Double
    End Structure

End Module
