' Writes stage-dependent finite element input as lines of a keyword followed by ids and values:
' pore-pressure boundary conditions for consolidation, per-layer drainage and strength changes,
' node coordinates and material definitions. All methods read shared class state (Nodes, walls,
' boring, Mysoils, DS, Project3D). recordConsolidationboundaries and recordDrainage write to a
' stream the caller opens and closes, while recordNodes and recordMaterials each create their own
' file in the given directory. recordDrainage and recordMaterials both number soil layers by their
' boring position starting at 1, so both must read the same boring.
Imports System.IO
Partial Friend Class systematicInteractor
    ''' <summary>
    ''' For each mesh node, nodes with 3 dofs or inactive nodes get NodeDeactivateCons. Nodes on the
    ''' left or right model edge, on the stage surface, or in soil other than undrained clay get
    ''' ImposedPressure 0. Nodes inside any wall, and interior nodes in undrained clay, get no line.
    ''' Wall contact nodes are then handled face by face.
    ''' </summary>
    Public Sub recordConsolidationboundaries(ByVal stg As Integer, ByRef outputFile As StreamWriter)
        Dim I, J As Integer
        Dim Infelement, DeepWall As Boolean
        For I = 0 To Nodes.Count - 1
            ' The order of this If chain matters: deactivation is tested first, so an inactive
            ' node lying on the left edge gets only NodeDeactivateCons.
            If Nodes(I).ndofs = 3 Then
                outputFile.WriteLine("NodeDeactivateCons " & Nodes(I).id)
            ElseIf Not Nodes(I).active = True Then
                outputFile.WriteLine("NodeDeactivateCons " & Nodes(I).id)
            ElseIf Nodes(I).x = left Then
                outputFile.WriteLine("ImposedPressure " & Nodes(I).id & " " & 0)
            ElseIf Nodes(I).x = right Then
                outputFile.WriteLine("ImposedPressure " & Nodes(I).id & " " & 0)
            Else
                Infelement = False
                ' Infelement becomes True if at least one wall contains the node, and no line is
                ' then written for that node.
                For J = 0 To walls.Count - 1
                    If walls(J).InWall(Nodes(I).x, Nodes(I).y) Then Infelement = True
                Next
                If Infelement = False Then
                    If StageSurfaces(stg).isonSurface(Nodes(I).x, Nodes(I).y, 0) Then
                        outputFile.WriteLine("ImposedPressure " & Nodes(I).id & " " & 0)
                    Else
                        Dim ii As Integer
                        Dim wt As Single
                        Dim soil As Integer
                        Dim boringLay As Integer
                        soil = SoilIndexAt_XYZ(stg, Nodes(I).x, Nodes(I).y, boring, DS, DS.UseCustomLineMode, Project3D.Soils, Project3D)
                        For ii = 0 To boring.MyLayers.Count - 1
                            If boring.MyLayers(ii).LayerIndx = soil Then boringLay = ii : Exit For
                        Next
                        ' A lookup result of -1 falls back to soil 1 so that Mysoils is never
                        ' indexed at -1.
                        If soil = -1 Then soil = 1
                        ' Only undrained clay skips the line. For example, a clay with IsUndrained
                        ' False, or an undrained sand, both get pressure 0. VB Or evaluates both
                        ' operands.
                        If Mysoils(soil).IsUndrained = False Or Mysoils(soil).SoilType <> SoilType.CLAY Then  'cohesionless soils only with consolidation
                            outputFile.WriteLine("ImposedPressure " & Nodes(I).id & " " & 0)
                        End If
                    End If
                End If
            End If
        Next

        For J = 0 To walls.Count - 1
            Dim k, ii As Integer
            ' Contact nodes skip the wall and model-edge tests. Left-face nodes are checked
            ' against the surface with flag 0, and right-face nodes at 63 with flag 1. Otherwise
            ' they follow the same soil rule as mesh nodes.
            For k = 0 To walls(J).ContactLeft.Count - 1
                If StageSurfaces(stg).isonSurface(walls(J).ContactLeft(k).x, walls(J).ContactLeft(k).y, 0) Then
                    outputFile.WriteLine("ImposedPressure " & walls(J).ContactLeft(k).id & " " & 0)
                Else
                    Dim wt As Single
                    Dim soil As Integer
                    Dim boringLay As Integer
                    soil = SoilIndexAt_XYZ(stg, walls(J).ContactLeft(k).x, walls(J).ContactLeft(k).y, boring, DS, DS.UseCustomLineMode, Project3D.Soils, Project3D)

                    For ii = 0 To boring.MyLayers.Count - 1
                        If boring.MyLayers(ii).LayerIndx = soil Then boringLay = ii : Exit For
                    Next
                    If soil = -1 Then soil = 1
                    If Mysoils(soil).IsUndrained = False Or Mysoils(soil).SoilType <> SoilType.CLAY Then   'cohesionless soils only with consolidation
                        outputFile.WriteLine("ImposedPressure " & walls(J).ContactLeft(k).id & " " & 0)
                    End If
                End If
            Next
            For k = 0 To walls(J).ContactRight.Count - 1
                If StageSurfaces(stg).isonSurface(walls(J).ContactRight(k).x, walls(J).ContactRight(k).y, 1) Then
                    outputFile.WriteLine("ImposedPressure " & walls(J).ContactRight(k).id & " " & 0)
                Else
                    Dim soil As Integer
                    soil = SoilIndexAt_XYZ(stg, walls(J).ContactRight(k).x, walls(J).ContactRight(k).y, boring, DS, DS.UseCustomLineMode, Project3D.Soils, Project3D)
                    Dim boringLay As Integer
                    Dim ij As Integer
                    For ij = 0 To boring.MyLayers.Count - 1
                        If boring.MyLayers(ij).LayerIndx = soil Then boringLay = ij : Exit For
                    Next
                    If soil = -1 Then soil = 1
                    If Mysoils(soil).IsUndrained = False Or Mysoils(soil).SoilType <> SoilType.CLAY Then  'cohesionless soils only with consolidation
                        outputFile.WriteLine("ImposedPressure " & walls(J).ContactRight(k).id & " " & 0)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' stg and outputFile are untyped, so calls on outputFile are late bound. The layer number
    ''' written is the boring position I, not the soil index L.
    ''' </summary>
    Public Sub recordDrainage(ByVal stg, ByVal outputFile)
        Dim I, wt As Integer
        ' Starting at 1 means boring layer 0 never gets a line, matching the numbering in
        ' recordMaterials.
        For I = 1 To boring.MyLayers.Count - 1
            Dim L As Integer
            L = boring.MyLayers(I).LayerIndx
            ' Mode 1 marks every clay layer undrained. Modes 2 and 3 mark only clay layers flagged
            ' IsUndrained.
            If DS.Staging(0).S(stg).UndrainedAnalysis = 1 Then
                If Mysoils(L).SoilType = SoilType.CLAY Then
                    outputFile.WriteLine("undrained " & I)
                End If
            ElseIf DS.Staging(0).S(stg).UndrainedAnalysis = 2 Then
                If Mysoils(L).IsUndrained And Mysoils(L).SoilType = SoilType.CLAY Then
                    outputFile.WriteLine("undrained " & I)
                End If
            ElseIf DS.Staging(0).S(stg).UndrainedAnalysis = 3 Then
                If Mysoils(L).IsUndrained And Mysoils(L).SoilType = SoilType.CLAY Then
                    outputFile.WriteLine("undrained " & I)
                End If
            ElseIf DS.Staging(0).S(stg).UndrainedAnalysis = 0 Then
                If stg > 0 And Mysoils(L).SoilType = SoilType.CLAY Then
                    If DS.Staging(0).S(stg - 1).UndrainedAnalysis = 1 Then
                        outputFile.WriteLine("StrengthChange " & I & " " & Mysoils(L).c * DS.ProjectInfo.ConvC & " " & Mysoils(L).FR & " " & Mysoils(L).FR) 'change cu
                    ElseIf DS.Staging(0).S(stg - 1).UndrainedAnalysis = 2 And Mysoils(L).IsUndrained Then
                        outputFile.WriteLine("StrengthChange " & I & " " & Mysoils(L).c * DS.ProjectInfo.ConvC & " " & Mysoils(L).FR & " " & Mysoils(L).FR) 'change cu
                    ElseIf DS.Staging(0).S(stg - 1).UndrainedAnalysis = 3 And Mysoils(L).IsUndrained Then
                        outputFile.WriteLine("StrengthChange " & I & " " & Mysoils(L).c * DS.ProjectInfo.ConvC & " " & Mysoils(L).FR & " " & Mysoils(L).FR) 'change cu
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts stages before wid into gwid (RT walls of general type 0 or 3, which are meshed as
    ''' gravity walls) or fewid (others), and sets the counter of the other kind to -1. Counts add to the values passed in. Example: stages RT, FE, RT with wid =
    ''' 2 and zeros in gives gwid = 1 and fewid = -1. If wid is out of range, neither is set to -1.
    ''' </summary>
    Sub getGwallid(ByRef wid As Integer, ByRef gwid As Integer, ByRef fewid As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection)
        Dim I As Integer
        ' wid is compared with the staging index I. Exit For stops at that stage, so later stages
        ' never change either counter.
        For I = 0 To DS.Staging.Count - 1
            If DS.Staging(I).MyWall.UseRT_Wall = True And (DS.Staging(I).RT_Wal.GeneralType = 0 Or DS.Staging(I).RT_Wal.GeneralType = 3) Then
                If wid = I Then
                    fewid = -1
                    Exit For
                Else
                    gwid = gwid + 1
                End If
            Else
                If wid = I Then
                    gwid = -1
                    Exit For
                Else
                    fewid = fewid + 1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Creates or overwrites dir\nodes.txt with one line "id x y ndofs" per node, in Nodes order.
    ''' Using closes the file even if a write throws.
    ''' </summary>
    Sub recordNodes(ByVal dir)
        Dim fid As String
        fid = dir & "\nodes.txt"
        Using outputFile As New StreamWriter(fid)
            Dim I As Integer
            For I = 0 To Nodes.Count - 1
                outputFile.WriteLine(Nodes(I).id & " " & Nodes(I).x & " " & Nodes(I).y & " " & Nodes(I).ndofs)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes materials.txt as three consecutive id ranges: boring layers, then concrete, then
    ''' every soil in Mysoils.
    ''' </summary>
    Sub recordMaterials(ByVal dir)
        Dim myFilePath As String = dir & "\materials.txt"
        Dim I As Integer

        Using outputFile As New StreamWriter(myFilePath)
            ' Ids 1 to Count-1 follow boring order, the same numbering recordDrainage uses. The
            ' soil's userDefinedFEMmodel flag picks which writer formats the line.
            For I = 1 To boring.MyLayers.Count - 1
                Dim myLayerID As Integer = boring.MyLayers(I).LayerIndx
                If Mysoils(myLayerID).userDefinedFEMmodel Then
                    userDefinedMaterials(I, myLayerID, outputFile)
                Else
                    simplifiedAnalysisCorellatedMaterials(I, myLayerID, outputFile)
                End If
            Next
            ' Concrete ids start at boring.MyLayers.Count. With 4 boring layers (ids 1 to 3) and 2
            ' concrete entries, concrete gets ids 4 and 5. Each entry is written as a drained
            ' DruckerPragerOpt with E scaled by ConvE.
            For I = 0 To Project3D.Concrete.GetUpperBound(0)
                Dim myLayerID As Integer = boring.MyLayers.Count + I
                outputFile.WriteLine("DruckerPragerOpt " & myLayerID & " " & Project3D.Concrete(I).E * DS.ProjectInfo.ConvE & " " & Project3D.Concrete(I).v & " " & 100000 & " " & 0.1 & " " & 0.1 & " drained ") 'drained
            Next
            ' Soil ids continue directly after concrete: Count + concrete upper bound + I. In the
            ' example above, soil 1 gets 4 + 1 + 1 = 6. With an empty concrete array the upper
            ' bound is -1, so soil 1 gets id Count. Mysoils index 0 is skipped.
            For I = 1 To Mysoils.GetUpperBound(0)
                Dim myLayerID As Integer = I
                If Mysoils(myLayerID).userDefinedFEMmodel Then
                    userDefinedMaterials(boring.MyLayers.Count + Project3D.Concrete.GetUpperBound(0) + I, myLayerID, outputFile)
                Else
                    'and kane to aplo
                    simplifiedAnalysisCorellatedMaterials(boring.MyLayers.Count + Project3D.Concrete.GetUpperBound(0) + I, myLayerID, outputFile)
                End If
            Next

        End Using
    End Sub

End Class
