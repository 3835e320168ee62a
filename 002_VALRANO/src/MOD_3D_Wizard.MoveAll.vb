Partial Module MOD_3D_Wizard

    ''' <summary>
    ''' Moves design section DS by DX along its X axis and by DY in elevation. DX moves everything
    ''' (DesignSection.MoveDX); DY moves only the groups asked for: the walls (tops), the soil layer
    ''' lines, the water levels, the stage surfaces (with the custom slope and water surfaces), the
    ''' supports, the surcharges, the line loads and the tunnels. Soils and water may stay where the
    ''' borings put them, e.g. when a section is set on a ground model.
    ''' </summary>
    Public Sub Move_All(ByVal DX As Double, ByVal DY As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal MoveWalls As Boolean, ByVal MoveSoilLayers As Boolean, ByVal MoveWater As Boolean, ByVal MoveSurfaces As Boolean, ByVal MoveSupports As Boolean, ByVal MoveSurcharges As Boolean, ByVal MoveLineLoads As Boolean, ByVal MoveTunnels As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS Is Nothing Then Exit Sub
        If DX <> 0 Then DS.MoveDX(DX)
        If DY = 0 Then Exit Sub
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            If MoveWalls Then H.MyWall.Top += DY
            For Each S As MOD_StageClass.Stage In H.S
                If MoveSurfaces Then
                    For Each PTS As Dpoint() In {S.SurfaceL, S.SurfaceR}
                        If PTS Is Nothing Then Continue For
                        For i As Integer = 0 To PTS.GetUpperBound(0)
                            PTS(i).Y += DY
                        Next
                    Next
                    If S.CustomSlopeSurface IsNot Nothing Then
                        For Each L As ModBorings.SurfaceLine In S.CustomSlopeSurface
                            L.Move(0.0#, DY)
                        Next
                    End If
                End If
                If MoveWater Then
                    S.Water.Z += DY
                    S.Water.Zexc += DY
                    If S.Water.CustomSurface IsNot Nothing Then S.Water.CustomSurface.Move(0.0#, DY)
                End If
            Next
        Next
        If MoveSoilLayers Then
            For Each L As ModBorings.SurfaceLine In DS.LayerLines
                L.Move(0.0#, DY)
            Next
        End If
        If MoveSupports Then
            For Each SP As MOD_Supports.Support In DS.Supports
                SP.Z += DY
            Next
        End If
        If MoveSurcharges Then
            For Each SU In DS.Surcharges
                If SU.Z Is Nothing Then Continue For
                For i As Integer = 0 To SU.Z.GetUpperBound(0)
                    For j As Integer = 0 To SU.Z.GetUpperBound(1)
                        SU.Z(i, j) += DY
                    Next
                Next
            Next
        End If
        If MoveLineLoads Then
            For Each LL As MOD_LineLoads.LineLoad In DS.LineLoads
                If LL.Z Is Nothing Then Continue For
                For i As Integer = 0 To LL.Z.GetUpperBound(0)
                    LL.Z(i) += DY
                Next
            Next
        End If
        If MoveTunnels Then
            For i As Integer = 0 To DS.TunnelInstances.Count - 1
                Dim TI As MOD_Tunnels.TunnelInstance = DS.TunnelInstances(i)
                TI.z += DY
                DS.TunnelInstances(i) = TI
            Next
        End If
        DS.ProjectInfo.Top += DY
        DS.ProjectInfo.Bottom += DY
        DS.MyInfo.Top += DY
        DS.MyInfo.Bottom += DY
    End Sub

End Module
