''' <summary>
''' Export of the 3D project into the linked project model (DeepExLink): nodes, buildings, supports,
''' wales, footings and bearing-plate types. The model's lists are cleared by the callers first.
''' </summary>
Module MOD_DeepLinkProjectGenerator

    Public Class DeepExToHololensConverter

        ''' <summary>Adds every fixed node (X, Y, Z) and every variable node (X, Y, first-stage Z) to the project's node list.</summary>
        Public Shared Sub ExportNodesToProject(ByRef P As DeepExLink.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P Is Nothing OrElse P3 Is Nothing Then Exit Sub
            If P3.NODES IsNot Nothing Then
                For Each N In P3.NODES
                    P.GlobalProjectDB.Nodes.Add(New DeepExLink.Vertex(N.X, N.Y, N.Z))
                Next
            End If
            If P3.NODES_VAR IsNot Nothing Then
                For Each N In P3.NODES_VAR
                    Dim Z As Double = 0
                    If N.Z IsNot Nothing AndAlso N.Z.Length > 0 Then Z = N.Z(0)
                    P.GlobalProjectDB.Nodes.Add(New DeepExLink.Vertex(N.X, N.Y, Z))
                Next
            End If
        End Sub

        Public Shared Sub ExportBuildingsToModel(ByRef M As DeepExLink.DeepExModel, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If M Is Nothing OrElse P3 Is Nothing Then Exit Sub
            For Each B In P3.Buildings
                M.Buildings.Add(B)
            Next
        End Sub

        ''' <summary>Adds the 3D struts and the ground anchors.</summary>
        Public Shared Sub ExportSupportsToModel(ByRef M As DeepExLink.DeepExModel, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If M Is Nothing OrElse P3 Is Nothing Then Exit Sub
            For Each S In P3.Struts3D
                M.Supports.Add(S)
            Next
            For Each A In P3.Anchors3D
                M.Supports.Add(A)
            Next
        End Sub

        Public Shared Sub ExportWalesToModel(ByRef P As DeepExLink.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P Is Nothing OrElse P3 Is Nothing Then Exit Sub
            For Each W In P3.WaleSegments
                P.CurrentModel().Wales.Add(W)
            Next
        End Sub

        ''' <summary>The linked model keeps no surfaces: it only checks that a model is there.</summary>
        Public Shared Sub ExportSimple3dSurfacesToModel(ByRef P As DeepExLink.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P Is Nothing OrElse P3 Is Nothing Then Exit Sub
            P.CurrentModel()
        End Sub

        Public Shared Sub ExportFootingsToModel(ByRef M As DeepExLink.DeepExModel, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If M Is Nothing OrElse P3 Is Nothing Then Exit Sub
            For Each F In P3.Footings
                M.Footings.Add(F)
            Next
        End Sub

        Public Shared Sub ExportBearingPlateTypesToModel(ByRef M As DeepExLink.DeepExModel, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If M Is Nothing OrElse P3 Is Nothing Then Exit Sub
            For Each B In P3.BearingPlates
                M.BearingPlateTypes.Add(B)
            Next
        End Sub
    End Class

End Module
