' Vertex that also carries an integer id and a name; clone returns a shallow member-wise copy.
Namespace calnotoCad.Dtm
Public Class sDtmVertexL
    Inherits sVertexType
    Public Property id As Integer
    Public Property name As String

    Public Sub New()

    End Sub

    Public Function clone() As sDtmVertexL
        clone = CType(Me.MemberwiseClone, sDtmVertexL)
    End Function

End Class
End Namespace
