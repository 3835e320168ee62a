Partial Module MOD_SubwayAlignment

    Partial Public Class SubwayAlignment
        ''' <summary>Chainage of the plan node N projected on Path (see GetNodeStationAtProjectionGeneral).</summary>
        Public Function GetNodeStationAtProjection(ByRef N As MOD_Draw2DPlan.NODE, ByRef Path As List(Of Node3D)) As Double
            Return GetNodeStationAtProjectionGeneral(Node3D.FromNode(N), Path)
        End Function
    End Class

End Module
