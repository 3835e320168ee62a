''' <summary>
''' GFRP (glass fibre reinforced polymer) bar materials.
''' </summary>
Module MOD_GFRP_Material
    Public Class GFRP_Material
        Public Name As String
        Public E As Double
    End Class
    Public GFRP_Materials As New List(Of GFRP_Material)
End Module
