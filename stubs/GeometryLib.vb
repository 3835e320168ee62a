' Stand-in for GeometryLib, the maker's mesh library: the serialisable mesh and reading it back from a file.
Imports System.IO
Imports System.Xml.Serialization

Namespace GeometryLib

    ''' <summary>A triangle mesh: vertex coordinates x, y, z in turn, and three vertex indices per triangle.</summary>
    Public Class SerializableMeshInfo
        Public Property Vertices As New List(Of Single)
        Public Property Triangles As New List(Of Integer)
    End Class

    Public Class _3DOBj

        ''' <summary>Reads a mesh written as SerializableMeshInfo XML.</summary>
        Public Shared Function MeshUndump(fileName As String) As SerializableMeshInfo
            Using rd As New StreamReader(fileName)
                Return CType(New XmlSerializer(GetType(SerializableMeshInfo)).Deserialize(rd), SerializableMeshInfo)
            End Using
        End Function

    End Class

End Namespace
