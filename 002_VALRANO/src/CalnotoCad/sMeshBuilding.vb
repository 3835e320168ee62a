Namespace calnotoCad.Dtm

    ''' <summary>
    ''' Triangle of a building mesh: vertex indices, with per-node heights, surcharges and colour
    ''' values, the element type and the normal.
    ''' </summary>
    Public Class sBuildingMeshTriangleL
        Inherits sDtmTriangleL
        Public H1 As Double
        Public H2 As Double
        Public H3 As Double
        Public Q1 As Double
        Public Q2 As Double
        Public Q3 As Double
        Public Color1 As Double
        Public Color2 As Double
        Public Color3 As Double
        Public Type As Integer
        Public Normal As sVector3
    End Class

    ''' <summary>
    ''' A building mesh as it is saved: the vertices in geographic and in project coordinates (same
    ''' order) and the triangles, whose v0, v1 and v2 index both vertex lists.
    ''' </summary>
    Public Class sMeshBuilding
        Public vertexGeoCoordList As New List(Of sDtmVertexL)
        Public vertexList As New List(Of sDtmVertexL)
        Public triangleList As New List(Of sBuildingMeshTriangleL)
    End Class

End Namespace
