''' <summary>The cost of the 3D model per stage, shown on the plan (DrawTotalCost3D).</summary>
Module MOD_COST3D

    Public Class Cost3D
        ''' <summary>Total cost and the part of it for tunnels, in the project currency.</summary>
        Public C_Total As Double
        Public CostTunnels As Double

        ''' <summary>One entry per stage; Nothing until a 3D cost is worked out.</summary>
        Public Shared MyCost() As Cost3D
    End Class

End Module
