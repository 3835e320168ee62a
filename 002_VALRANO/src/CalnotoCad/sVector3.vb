Namespace calnotoCad

    ''' <summary>
    ''' A plain 3D point or vector.
    ''' </summary>
    Public Class sVector3
        Implements searchableByPosition
        Public x As Double
        Public y As Double
        Public z As Double

        Public Sub New()

        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub

        Public Function getPosition() As sVertexType Implements searchableByPosition.getPosition
            Return New sVertexType(x, y, z)
        End Function
    End Class

    ''' <summary>
    ''' Hands out points by index.
    ''' </summary>
    Public Interface VertexProvider
        Function GetPointByIndex(index As Integer) As searchableByPosition
        Function GetPointIndicesList() As List(Of Integer)
    End Interface

    ''' <summary>
    ''' Surveyed topographic points (x, y and elevation z) of a surface.
    ''' </summary>
    Public Class TopoPointCollection
        Public Points As New List(Of sVector3)
    End Class

End Namespace
