''' <summary>
''' GFRP (glass fibre reinforced polymer) bar materials: guaranteed tensile strength, modulus and
''' the environmental reduction factor.
''' </summary>
Module MOD_GFRP_Material
    Public Class GFRP_Material
        Public Name As String = ""
        ''' <summary>Modulus of elasticity and guaranteed tensile strength (ksi).</summary>
        Public E As Double
        Public Ffu As Double
        ''' <summary>Environmental reduction factor CE.</summary>
        Public CE As Double = 0.7
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public GFRP_Materials As New List(Of GFRP_Material)
End Module
