''' <summary>
''' Applies a stage-dependent surcharge along a wall at the fixed horizontal position wallxcoord,
''' with the two end heights for each stage held in surc.Z(0, stage) and surc.Z(1, stage).
''' CheckForNodesAboveSoil runs before AddinMesh: it flags endpoints above the soil surface and
''' hands them to the owning wall, so AddinMesh adds mesh geometry only for endpoints still in soil.
''' recordStage checks the active flag and the stage's activity, and then activateLoad writes load
''' commands. It writes trapezoidal beam loads for a finite-element wall or edge tractions for a
''' gravity wall. Both interpolate linearly between the endpoint intensities.
''' </summary>
Friend Class DistributedLoadWall
    ''' <summary>
    ''' Supplies the per-stage geometry (Z), the intensities (qZ, qX), the wall index and the stage
    ''' activity test used throughout.
    ''' </summary>
    Public surc As Surcharge
    Public PointLoad As Boolean = False
    Public Onwall As Boolean = True
    ''' <summary>
    ''' Horizontal coordinate used both for mesh points and for complementary nodes added to the
    ''' wall.
    ''' </summary>
    Public wallxcoord As Double
    ''' <summary>
    ''' Must be True, together with surc.IsActive for the stage, before recordStage writes anything.
    ''' </summary>
    Public active As Boolean = False
    ''' <summary>
    ''' Size value passed with every point that AddinMesh creates.
    ''' </summary>
    Public meshDensityWall As Double
    ''' <summary>
    ''' One flag per stage for the first endpoint Z(0, i). True means the point lies above the soil
    ''' surface and was given to the wall instead of the mesh.
    ''' </summary>
    Public pointabovewall1() As Boolean
    ''' <summary>
    ''' Same as pointabovewall1, but for the second endpoint Z(1, i).
    ''' </summary>
    Public pointabovewall2() As Boolean
    Public Sub New(ByRef surc, wallxcoord)
        Me.surc = surc
        Me.wallxcoord = wallxcoord
        ' The upper bound of Z's second dimension is the last stage index, so each array gets one
        ' entry per stage.
        ReDim pointabovewall1(surc.Z.GetUpperBound(1))
        ReDim pointabovewall2(surc.Z.GetUpperBound(1))
        ' Every stage starts with both endpoints treated as inside the soil until
        ' CheckForNodesAboveSoil says otherwise.
        For i As Integer = 0 To surc.Z.GetUpperBound(1)
            pointabovewall1(i) = False
            pointabovewall2(i) = False
        Next
    End Sub
    ''' <summary>
    ''' Returns the index into the walls collection that CheckForNodesAboveSoil also uses.
    ''' </summary>
    Public Function getwallindex()
        Return surc.WallIndex
    End Function
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))

        For i = 0 To surc.Z.GetUpperBound(1)
            ' Both endpoints are in soil: create or reuse both points and join them with a segment
            ' so the mesh follows the load line. When both endpoints are above the soil, the stage
            ' adds nothing.
            If Not pointabovewall1(i) And Not pointabovewall2(i) Then
                Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, surc.Z(0, i), meshDensityWall, True)
                Dim n2 As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, surc.Z(1, i), meshDensityWall, True)
                mesh.addsegment(New MeshSegment(mesh.points(n1), mesh.points(n2)))
            ElseIf Not pointabovewall1(i) Then
                Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, surc.Z(0, i), meshDensityWall, True)
                mesh.AdjustSegmentsDuetoSoleNode(n1)
            ElseIf Not pointabovewall2(i) Then
                Dim n2 As Integer = mesh.CheckIfExistingElseNewPoint(wallxcoord, surc.Z(1, i), meshDensityWall, True)
                mesh.AdjustSegmentsDuetoSoleNode(n2)
            End If
        Next
    End Sub
    ''' <summary>
    ''' surface.isabove decides each endpoint, and walls(surc.WallIndex) receives each above-soil
    ''' endpoint as a complementary node. Flags are only ever set to True here and are never
    ''' cleared, so repeated calls accumulate.
    ''' </summary>
    Public Sub CheckForNodesAboveSoil(ByVal walls As Object, ByVal surface As Object)
        For i = 0 To surc.Z.GetUpperBound(1)
            If surface.isabove(wallxcoord, surc.Z(0, i), 0) Then
                pointabovewall1(i) = True
                walls(surc.WallIndex).AddComplementaryNodes(wallxcoord, surc.Z(0, i))
            End If
            If surface.isabove(wallxcoord, surc.Z(1, i), 0) Then
                pointabovewall2(i) = True
                walls(surc.WallIndex).AddComplementaryNodes(wallxcoord, surc.Z(1, i))
            End If
        Next
    End Sub
    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
    End Sub
    Public Sub recordStage(factor As Object, walls As Object, gravitywalls As Object, gwid As Object, fewid As Object, outputFile As Object, stg As Object)
        If active = True And surc.IsActive(stg) = True Then
            activateLoad(factor, walls, gravitywalls, gwid, fewid, outputFile, stg)
        End If
    End Sub
    ''' <summary>
    ''' A non-negative gwid selects the gravity wall path and takes precedence over fewid. Otherwise
    ''' a non-negative fewid selects the finite-element wall. If both are negative, nothing is
    ''' written.
    ''' </summary>
    Public Sub activateLoad(factor As Object, walls As Object, gravitywalls As Object, gwid As Object, fewid As Object, outputFile As Object, stg As Object)
        If gwid >= 0 Then
            activateLoadGravitywall(factor, gravitywalls(gwid), outputFile, stg)
        ElseIf fewid >= 0 Then
            Dim ymin As Double
            Dim ymax As Double
            Dim traction As Double
            Dim tractionA As Double
            Dim tractionB As Double
            Dim lA As Double
            Dim lB As Double

            ' The loaded height range spans the stage's two endpoints, whichever one is higher.
            ymin = Math.Min(surc.Z(0, stg), surc.Z(1, stg))
            ymax = Math.Max(surc.Z(0, stg), surc.Z(1, stg))
            If walls(fewid).HasWallElements = False Then
                ' The segment from node i-1 to node i is paired with element i-1. It is loaded
                ' only when both its nodes lie inside [ymin, ymax], so a segment that crosses an
                ' endpoint gets no load.
                For i As Integer = 1 To (walls(fewid).wallNodes.Count - 1)
                    If walls(fewid).wallNodes(i - 1).y >= ymin And walls(fewid).wallNodes(i - 1).y <= ymax Then
                        If walls(fewid).wallNodes(i).y >= ymin And walls(fewid).wallNodes(i).y <= ymax Then
                            ' The square root of a square is the absolute value, so traction is
                            ' the distance between endpoints and tractionA/tractionB are each
                            ' node's distance from the first endpoint. The endpoints must differ
                            ' for the ratio to be finite. Example: Z = 0 and -4, qZ = 10 and 30,
                            ' factor 1, and a node at y = -1 give 1/4*(30-10)+10 = 15.
                            traction = Math.Sqrt((surc.Z(1, stg) - surc.Z(0, stg)) ^ 2)
                            tractionA = Math.Sqrt((walls(fewid).wallNodes(i - 1).y - surc.Z(0, stg)) ^ 2)
                            tractionB = Math.Sqrt((walls(fewid).wallNodes(i).y - surc.Z(0, stg)) ^ 2)
                            lA = factor * (tractionA / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                            lB = factor * (tractionB / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))

                            ' Horizontal intensities use the same interpolation applied to qX.
                            Dim lAx As Double = factor * (tractionA / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                            Dim lBx As Double = factor * (tractionB / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                            ' Each record holds the element id, the horizontal start and end
                            ' values with sign flipped, then the vertical start and end values
                            ' unchanged.
                            outputFile.WriteLine("trapezoidload " & walls(fewid).Elements(i - 1).eleid & " " & (-lAx) & " " & (-lBx) & " " & lA & " " & lB)
                        End If
                    End If
                Next
            Else
                ' When the wall has wall elements, the base node list is loaded first against
                ' walls(fewid).Elements. Then each wall element's own node list is loaded against
                ' that element's Elements, using the same range test and interpolation.
                For i As Integer = 1 To (walls(fewid).BaseWallNodes.Count - 1)
                    If walls(fewid).BaseWallNodes(i - 1).y >= ymin And walls(fewid).BaseWallNodes(i - 1).y <= ymax Then
                        If walls(fewid).BaseWallNodes(i).y >= ymin And walls(fewid).BaseWallNodes(i).y <= ymax Then
                            traction = Math.Sqrt((surc.Z(1, stg) - surc.Z(0, stg)) ^ 2)
                            tractionA = Math.Sqrt((walls(fewid).BaseWallNodes(i - 1).y - surc.Z(0, stg)) ^ 2)
                            tractionB = Math.Sqrt((walls(fewid).BaseWallNodes(i).y - surc.Z(0, stg)) ^ 2)
                            lA = factor * (tractionA / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                            lB = factor * (tractionB / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))

                            Dim lAx As Double = factor * (tractionA / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                            Dim lBx As Double = factor * (tractionB / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                            outputFile.WriteLine("trapezoidload " & walls(fewid).Elements(i - 1).eleid & " " & (-lAx) & " " & (-lBx) & " " & lA & " " & lB)
                        End If
                    End If
                Next
                For j As Integer = 0 To walls(fewid).wallelements.count - 1
                    For i As Integer = 1 To (walls(fewid).wallelements(j).WallNodes.Count - 1)
                        If walls(fewid).wallelements(j).WallNodes(i - 1).y >= ymin And walls(fewid).wallelements(j).WallNodes(i - 1).y <= ymax Then
                            If walls(fewid).wallelements(j).WallNodes(i).y >= ymin And walls(fewid).wallelements(j).WallNodes(i).y <= ymax Then
                                traction = Math.Sqrt((surc.Z(1, stg) - surc.Z(0, stg)) ^ 2)
                                tractionA = Math.Sqrt((walls(fewid).wallelements(j).WallNodes(i - 1).y - surc.Z(0, stg)) ^ 2)
                                tractionB = Math.Sqrt((walls(fewid).wallelements(j).WallNodes(i).y - surc.Z(0, stg)) ^ 2)
                                lA = factor * (tractionA / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                                lB = factor * (tractionB / traction * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))

                                Dim lAx As Double = factor * (tractionA / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                Dim lBx As Double = factor * (tractionB / traction * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                outputFile.WriteLine("trapezoidload " & walls(fewid).wallelements(j).Elements(i - 1).eleid & " " & (-lAx) & " " & (-lBx) & " " & lA & " " & lB)
                            End If
                        End If
                    Next
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the edges of the three-node gravity wall elements that lie on the load line from
    ''' (X(0), Z(0, stg)) to (X(1), Z(1, stg)), and writes one Traction command for each such edge.
    ''' </summary>
    Public Sub activateLoadGravitywall(ByVal factor As Double, ByVal gravitywall As FEgravityWall, ByVal outputFile As System.IO.StreamWriter, ByVal stg As Integer)
        ' Maps each node to the other end of its edge, which gives the edges 0-2, 1-0 and 2-1.
        Dim pointB As Object = New Integer() {2, 0, 1}
        Dim xA As Double
        Dim xB As Double
        Dim yA As Double
        Dim yB As Double
        Dim a As Double
        Dim b As Double
        Dim tractionA As Double
        Dim tractionB As Double
        Dim traction As Double
        Dim lA As Double
        Dim lB As Double
        Dim lAx As Double
        Dim lBx As Double
        ' Full length of the load line, used as the denominator of the interpolation.
        traction = Math.Sqrt(((Me.surc.X(1) - Me.surc.X(0))) ^ 2 + ((Me.surc.Z(1, stg) - Me.surc.Z(0, stg))) ^ 2)
        Dim vertical As Boolean = False
        ' A vertical line has no slope. In that case asurf and bsurf are not used, and edges are
        ' matched by x instead.
        If Me.surc.X(1) = Me.surc.X(0) Then
            vertical = True
        End If
        Dim asurf = (Me.surc.Z(1, stg) - Me.surc.Z(0, stg)) / (Me.surc.X(1) - Me.surc.X(0))
        Dim bsurf = Me.surc.Z(0, stg) - ((Me.surc.Z(1, stg) - Me.surc.Z(0, stg)) / (Me.surc.X(1) - Me.surc.X(0))) * Me.surc.X(0)
        Dim list As New List(Of MeshSegment)
        For i = 0 To gravitywall.wallElements.Count - 1
            For ii = 0 To 2
                xA = gravitywall.wallElements(i).getNode(ii).X
                xB = gravitywall.wallElements(i).getNode(pointB(ii)).X
                yA = gravitywall.wallElements(i).getNode(ii).Y
                yB = gravitywall.wallElements(i).getNode(pointB(ii)).Y
                ' Here b is the edge slope and a is its intercept, compared with asurf and bsurf
                ' respectively.
                b = (yB - yA) / (xB - xA)
                a = yA - ((yB - yA) / (xB - xA)) * xA
                If vertical = True Then
                    ' Vertical case: both ends of the edge must sit on the line's x within 1e-5,
                    ' and the edge's y range must lie within the line's z range.
                    If Math.Abs(xA - Me.surc.X(0)) <= 0.00001 And Math.Abs(xB - Me.surc.X(0)) <= 0.00001 Then
                        If Math.Min(yA, yB) - Math.Min(Me.surc.Z(0, stg), Me.surc.Z(1, stg)) >= -0.00001 And Math.Max(yA, yB) - Math.Max(Me.surc.Z(0, stg), Me.surc.Z(1, stg)) <= 0.00001 Then
                            ' Rejects an edge that was already loaded through a neighbouring
                            ' element, so a shared edge is loaded only once.
                            If checkreoccurance(xA, yA, xB, yB, list) Then
                                ' These are true 2D distances from the first endpoint; otherwise
                                ' the interpolation matches activateLoad.
                                tractionA = Math.Sqrt((xA - Me.surc.X(0)) ^ 2 + (yA - Me.surc.Z(0, stg)) ^ 2)
                                tractionB = Math.Sqrt((xB - Me.surc.X(0)) ^ 2 + (yB - Me.surc.Z(0, stg)) ^ 2)
                                lA = factor * (tractionA / traction * (Me.surc.qZ(1, stg) - Me.surc.qZ(0, stg)) + Me.surc.qZ(0, stg))
                                lB = factor * (tractionB / traction * (Me.surc.qZ(1, stg) - Me.surc.qZ(0, stg)) + Me.surc.qZ(0, stg))
                                lAx = factor * (tractionA / traction * (Me.surc.qX(1, stg) - Me.surc.qX(0, stg)) + Me.surc.qX(0, stg))
                                lBx = factor * (tractionB / traction * (Me.surc.qX(1, stg) - Me.surc.qX(0, stg)) + Me.surc.qX(0, stg))

                                ' The record holds twelve numbers after the element id: six
                                ' horizontal then six vertical, two per edge slot. ii picks the
                                ' slot, and for ii = 1 and 2 it reverses the pair. Here the
                                ' vertical values are negated, unlike trapezoidload, where the
                                ' horizontal ones are.
                                If ii = 0 Then
                                    outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " 0 0 " & lAx & " " & lBx & " 0 0  0 0 " & -lA & " " & -lB & " 0 0 ")
                                ElseIf ii = 1 Then
                                    outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " " & lBx & " " & lAx & " 0 0 0 0 " & -lB & " " & -lA & " 0 0 0 0 ")
                                Else
                                    outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " 0 0 0 0 " & lBx & " " & lAx & " 0 0 0 0 " & -lB & " " & -lA)
                                End If
                                ' Storing the edge prevents a later element from loading it again.
                                list.Add(New MeshSegment(New MeshNode(0, xA, yA, 0), New MeshNode(0, xB, yB, 0)))
                                ' Leaves the edge loop, so at most one edge per element is loaded.
                                Exit For
                            End If
                        End If
                    End If
                Else
                    ' Non-vertical case: slope and intercept must match the line within 1e-5, and
                    ' the edge must lie inside the line's x and y extents.
                    If Math.Abs(b - asurf) <= 0.00001 And Math.Abs(a - bsurf) <= 0.00001 Then
                        If Math.Min(xA, xB) - Math.Min(Me.surc.X(0), Me.surc.X(1)) >= -0.00001 And Math.Max(xA, xB) - Math.Max(Me.surc.X(0), Me.surc.X(1)) <= 0.00001 Then
                            If Math.Min(yA, yB) - Math.Min(Me.surc.Z(0, stg), Me.surc.Z(1, stg)) >= -0.00001 And Math.Max(yA, yB) - Math.Max(Me.surc.Z(0, stg), Me.surc.Z(1, stg)) <= 0.00001 Then
                                If checkreoccurance(xA, yA, xB, yB, list) Then
                                    tractionA = Math.Sqrt((xA - Me.surc.X(0)) ^ 2 + (yA - Me.surc.Z(0, stg)) ^ 2)
                                    tractionB = Math.Sqrt((xB - Me.surc.X(0)) ^ 2 + (yB - Me.surc.Z(0, stg)) ^ 2)
                                    lA = factor * (tractionA / traction * (Me.surc.qZ(1, stg) - Me.surc.qZ(0, stg)) + Me.surc.qZ(0, stg))
                                    lB = factor * (tractionB / traction * (Me.surc.qZ(1, stg) - Me.surc.qZ(0, stg)) + Me.surc.qZ(0, stg))
                                    lAx = factor * (tractionA / traction * (Me.surc.qX(1, stg) - Me.surc.qX(0, stg)) + Me.surc.qX(0, stg))
                                    lBx = factor * (tractionB / traction * (Me.surc.qX(1, stg) - Me.surc.qX(0, stg)) + Me.surc.qX(0, stg))
                                    If ii = 0 Then
                                        outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " 0 0 " & lAx & " " & lBx & " 0 0  0 0 " & -lA & " " & -lB & " 0 0 ")
                                    ElseIf ii = 1 Then
                                        outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " " & lBx & " " & lAx & " 0 0 0 0 " & -lB & " " & -lA & " 0 0 0 0 ")
                                    Else
                                        outputFile.WriteLine("Traction " & gravitywall.wallElements(i).eleId & " 0 0 0 0 " & lBx & " " & lAx & " 0 0 0 0 " & -lB & " " & -lA)
                                    End If
                                    list.Add(New MeshSegment(New MeshNode(0, xA, yA, 0), New MeshNode(0, xB, yB, 0)))
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns True when no stored segment has the same x extent and the same y extent as the given
    ''' points, whatever their order. The comparison is exact, with no tolerance. An empty list
    ''' gives True.
    ''' </summary>
    Public Function checkreoccurance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef list As List(Of MeshSegment))

        Dim signal = True
        For i = 0 To list.Count - 1
            If Math.Min(x1, x2) = Math.Min(list(i).n1.x, list(i).n2.x) And Math.Max(x1, x2) = Math.Max(list(i).n1.x, list(i).n2.x) Then
                If Math.Min(y1, y2) = Math.Min(list(i).n1.y, list(i).n2.y) And Math.Max(y1, y2) = Math.Max(list(i).n1.y, list(i).n2.y) Then
                    signal = False
                    Exit For
                End If
            End If
        Next
        Return signal
    End Function
End Class
