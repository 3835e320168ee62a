''' <summary>
''' Naming rules shared by the project and its link model (DeepExLink): the tags of wall
''' perimeters and of their segments, built from running indexes.
''' </summary>
Public Class cl_HololensExporterDeep

    Public Class DeepExLinkUtils

        ''' <summary>The tag of wall perimeter Index: "WP_" and the index (3 gives "WP_3").</summary>
        Public Shared Function GetWallPerimeterTagByIndex(ByVal Index As Integer) As String
            Return "WP_" & Index
        End Function

        ''' <summary>The tag of segment Index of perimeter PerimeterTag: "WP_3" and 2 give "WP_3_SEG_2".</summary>
        Public Shared Function GetWallSegmentTagByIndex(ByVal PerimeterTag As String, ByVal Index As Integer) As String
            Return PerimeterTag & "_SEG_" & Index
        End Function

    End Class

End Class
