''' <summary>Member loads used by the structural checks of beams, struts, walers and piles.</summary>
Module MOD_Loads

    ''' <summary>
    ''' Design actions on a member: axial load P (compression positive), moments Mx / Myy about the
    ''' strong / weak axis, shears Vx / Vy and the dead-load moments MxDL / MyDL.
    ''' </summary>
    Public Structure BeamLoad
        Public P As Double
        Public Mx As Double
        Public Myy As Double
        Public Vx As Double
        Public Vy As Double
        Public MxDL As Double
        Public MyDL As Double
    End Structure

    ''' <summary>
    ''' Actions at one point of a concrete member: axial N, moments Mxx / Myy and shears Vxx / Vyy.
    ''' </summary>
    Public Structure PointLoading
        Public N As Double
        Public Mxx As Double
        Public Myy As Double
        Public Vxx As Double
        Public Vyy As Double
    End Structure

End Module
