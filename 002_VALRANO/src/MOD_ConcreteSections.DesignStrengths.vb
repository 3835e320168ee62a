Partial Module MOD_ConcreteSections

    Partial Public Class ConcreteSection

        ''' <summary>
        ''' Sets the design strengths from Fc and Fy by the code's factors, as the RC solver works them
        ''' out: Fcd = kt·acc·Fc/γc and Fyd = Fy/γs (rounded to 3 decimals).
        ''' </summary>
        Public Sub Pass_Fcd_Fyd(ByRef Code As MOD_Concrete.ConcreteCode)
            If Code Is Nothing Then Exit Sub
            Fcd = Math.Round(Code.kt * Code.acc * Fc / Code.gConc, 3)
            Fyd = Math.Round(Fy / Code.gSteel, 3)
        End Sub

    End Class

End Module
