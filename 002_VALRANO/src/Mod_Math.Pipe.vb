Partial Module Mod_Math

    ''' <summary>Torsional constant of a pipe, 2·I = π/32·(D⁴ - (D - 2t)⁴), rounded to Decimals.</summary>
    Public Function PipeJ(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Return Math.Round(Math.PI / 32.0# * (D ^ 4 - (D - 2.0# * t) ^ 4), Decimals)
    End Function

End Module
