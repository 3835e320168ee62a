' MOD_Soil_Equations.Soil_Equations.CPTequationsMode: the CPT analysis modes of CPT_AnalysisMode (None switches the CPT estimate off).
Partial Module MOD_Soil_Equations

    Partial Public Class Soil_Equations
        Public Enum CPTequationsMode
            None = -1
            UseInterpretedProfile = 0
            Exact = 1
        End Enum
    End Class

End Module
