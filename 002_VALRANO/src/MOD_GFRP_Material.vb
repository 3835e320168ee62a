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

    ''' <summary>The GFRP bar materials, in ksi: standard (ASTM D7957 minimum modulus) and high
    ''' modulus bars, both with the exterior-exposure factor 0.7.</summary>
    Public GFRP_Materials As New List(Of GFRP_Material) From {
        New GFRP_Material With {.Name = "GFRP bar, E = 6,500 ksi", .E = 6500, .Ffu = 100, .CE = 0.7},
        New GFRP_Material With {.Name = "GFRP bar high modulus, E = 8,700 ksi", .E = 8700, .Ffu = 110, .CE = 0.7}}
End Module
