' CPT logs (cone resistance, sleeve friction and pore pressure by depth) and the soil properties estimated from them.
Module MOD_ImportCPT

    ''' <summary>One CPT reading: depth Z, cone resistance qc, sleeve friction fs, pore pressure u2, soil behaviour type SBTn.</summary>
    Public Class CPTsample
        Public Z As Double
        Public qc As Double
        Public fs As Double
        Public u2 As Double
        Public SBTn As Integer
    End Class

    Public Class CPTlog
        Public Name As String = "CPT"
        Public TopEL As Double
        Public Samples As New List(Of CPTsample)

        Public Function FindIndexAtDepth(ByVal Z As Double) As Integer
            Throw New NotImplementedException
        End Function

        Public Sub AdjustSoilAtDepth(ByRef S As Soil, ByVal Z As Double, ByRef MyI As ProjectInformation, ByVal IsRad As Boolean,
                                     ByVal EstimateE As Boolean, ByVal EstimateKoOCR As Boolean)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
