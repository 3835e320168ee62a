''' <summary>
''' Two small stage records. StageStrength holds replacement c, phi and psi values for a material
''' id. StageChangeMat assigns an element to another material id.
''' </summary>
Public Class StageStrength
    Public c As Double
    Public phi As Double
    Public psi As Double
    Public MatId As Integer
    Public Sub New(ByVal matid, ByVal c, ByVal phi, ByVal psi)
        Me.MatId = matid
        Me.c = c
        Me.phi = phi
        Me.psi = psi
    End Sub
End Class

Public Class StageChangeMat
    Public EleId As Integer
    Public MatId As Integer
    Public Sub New(ByVal eleid As Integer, ByVal matid As Integer)
        Me.EleId = eleid
        Me.MatId = matid
    End Sub

End Class
