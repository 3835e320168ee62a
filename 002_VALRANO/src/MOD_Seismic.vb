''' <summary>Wall masses for the seismic and dead-weight calculations.</summary>
Module MOD_Seismic

    ''' <summary>
    ''' Weight of wall section MyW per unit wall face area (force / length², to be multiplied by a
    ''' spacing and a height): steel sheets (types 1, 8, 9) their weight per area; a soldier pile
    ''' (type 0) its beam weight over the spacing S; secant or tangent piles (2, 3) the concrete
    ''' of a pile of diameter W plus the beam, over S; diaphragm and soil-nail facings (4, 5) the
    ''' concrete of thickness W. Other walls (timber, vinyl) are taken as weightless.
    ''' </summary>
    Public Function Calculate_WallLinearWeight(ByRef MyW As MOD_Walls.Wall, ByRef MyI As ProjectInformation, ByRef MSTL() As MOD_Materials.StructuralMaterial,
                                               ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial) As Double
        If MyW Is Nothing Then Return 0.0#
        Dim gC As Double = 0.0#
        If MCONC IsNot Nothing AndAlso MyW.ConcMatIndex >= 0 AndAlso MyW.ConcMatIndex <= MCONC.GetUpperBound(0) Then gC = MCONC(MyW.ConcMatIndex).g * MyI.ConvG
        Dim S As Double = If(MyW.S > 0, MyW.S, 1.0#)
        Dim Wbeam As Double = MyW.Beam.W * MyI.ConvWLtoF
        Dim D As Double = MyW.W * MyI.ConvDX
        Select Case MyW.WallType
            Case 1, 8, 9
                Return MyW.Sheet.W * MyI.ConvWLtoF
            Case 0
                Return Wbeam / S
            Case 2, 3
                Return (0.25 * Math.PI * D ^ 2 * gC + Wbeam) / S
            Case 4, 5
                Return gC * D
            Case Else
                Return 0.0#
        End Select
    End Function

End Module
