''' <summary>
''' Turns one strip surcharge into mesh geometry and then into per-stage traction loads for the
''' triangles that lie under it. For a surface-following surcharge, the constructor makes one
''' polyline slot per stage. AddinMesh must run before any stage is recorded: it fills those slots
''' from the stage surfaces and adds the load's segments to the mesh, while addMeshField adds
''' refinement fields only for straight-line surcharges. recordStage then finds, for each active
''' stage, the triangle edges lying on the load line. For each such edge it writes one Traction line
''' with linearly interpolated, factored loads.
''' </summary>
Class DistributedLoadSoil
    Public PointLoad As Boolean = False
    Public Onwall As Boolean = False
    Public active As Boolean = False
    Public meshDensitySoil As Double

    Public surc As MOD_StripSurcharges.Surcharge
    ''' <summary>
    ''' One polyline per stage, indexed like the second dimension of surc.Z; these stay Nothing for
    ''' straight-line surcharges.
    ''' </summary>
    Public xsurf() As List(Of Double)
    Public zsurf() As List(Of Double)

    Sub New(ByRef surc As MOD_StripSurcharges.Surcharge)
        Me.surc = surc

        If surc.IsSurface Then

            ' The upper bound of Z's second dimension is the last stage index, so each stage gets
            ' one slot.
            ReDim xsurf(surc.Z.GetUpperBound(1))
            ReDim zsurf(surc.Z.GetUpperBound(1))

        End If

    End Sub

    ''' <summary>
    ''' Surface surcharges trace each stage's surface between X(0) and X(1), but only active stages
    ''' add segments. Straight surcharges add one segment per stage, from (X(0), Z(0,i)) to (X(1),
    ''' Z(1,i)), whether the stage is active or not.
    ''' </summary>
    Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        If surc.IsSurface Then
            For i As Integer = 0 To surc.Z.GetUpperBound(1)
                Dim xnew, znew As New List(Of Double)


                ' stagesurfaces needs an entry for every stage index; the traced points are read
                ' from xnew and znew after this call.
                stagesurfaces(i).getSurfaceSegment(surc.X(0), surc.X(1), xnew, znew)

                If surc.IsActive(i) Then
                    For j As Integer = 0 To xnew.Count - 2
                        ' The returned index selects the node in mesh.points, so neighbouring
                        ' segments share a node whenever the same index comes back.
                        Dim n0 As Integer = mesh.CheckIfExistingElseNewPoint(xnew(j), znew(j), meshdensitysOIL, True)
                        Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(xnew(j + 1), znew(j + 1), meshdensitysOIL, True)
                        mesh.addsegment(New MeshSegment(mesh.points(n0), mesh.points(n1)))
                    Next
                End If
                ' Stored even for inactive stages, so activateLoadSurface can later read the
                ' polyline by stage index.
                xsurf(i) = xnew
                zsurf(i) = znew
            Next

        Else
            For i As Integer = 0 To surc.Z.GetUpperBound(1)
                Dim n0 As Integer = mesh.CheckIfExistingElseNewPoint(surc.X(0), surc.Z(0, i), meshdensitysOIL, True)
                Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(surc.X(1), surc.Z(1, i), meshdensitysOIL, True)
                mesh.addsegment(New MeshSegment(mesh.points(n0), mesh.points(n1)))
            Next
        End If


    End Sub

    ''' <summary>
    ''' For each stage, every active mesh segment whose two end nodes both lie on the straight load
    ''' line is collected into one edge field. Field ids start at 1 because they are numbered from
    ''' the current count.
    ''' </summary>
    Sub addMeshField(ByRef mesh As meshGMSH, lsoil As Double)
        If Not surc.IsSurface Then
            For j As Integer = 0 To surc.Z.GetUpperBound(1)
                Dim listedge As New List(Of Integer)
                Dim x0, x1, z0, z1 As Double
                x0 = surc.X(0)
                x1 = surc.X(1)
                z0 = surc.Z(0, j)
                z1 = surc.Z(1, j)
                ' Load-line length; from (0,0) to (3,4) it is 5, and the field's fifth argument
                ' becomes 2.5.
                Dim l1 As Double = Math.Sqrt((x1 - x0) ^ 2 + (z1 - z0) ^ 2)
                For i As Integer = 0 To mesh.segments.Count - 1
                    If mesh.segments(i).Active Then
                        If mesh.NodeInSegment(mesh.segments(i).n1.x, mesh.segments(i).n1.y, x0, z0, x1, z1) Then
                            If mesh.NodeInSegment(mesh.segments(i).n2.x, mesh.segments(i).n2.y, x0, z0, x1, z1) Then
                                listedge.Add(mesh.segments(i).id)
                            End If
                        End If
                    End If

                Next
                mesh.meshEdgeFields.Add(New MeshFieldedge(mesh.meshEdgeFields.Count + 1, listedge, l1, lsoil, 0.5 * l1, lsoil))
            Next
        End If


    End Sub


    ''' <summary>
    ''' Both the object-wide active flag and the stage's own IsActive must hold before anything is
    ''' written; the untyped parameters are late-bound.
    ''' </summary>
    Sub recordStage(ByVal factor, ByRef trianglelist, ByVal outputFile, ByVal stg)
        If active And surc.IsActive(stg) Then
            Me.activateLoad(factor, trianglelist, outputFile, stg)


        End If

    End Sub

    ''' <summary>
    ''' A surface load is processed as consecutive polyline pieces, each matched independently by
    ''' activateLoadSurface.
    ''' </summary>
    Sub activateLoad(ByVal factor, ByRef trianglelist, ByVal outputFile, ByVal stg)
        If surc.IsSurface Then

            For j As Integer = 0 To zsurf(stg).Count - 2
                activateLoadSurface(j, j + 1, factor, trianglelist, outputFile, stg)

            Next

        Else
            Const factor2 As Integer = 3
            ' Maps each edge start j to its end node: 0→2, 1→0, 2→1, so the three edges are (0,2),
            ' (1,0) and (2,1).
            Dim re As Object = New Integer() {factor2 - 1, 0, 1}

            Dim x1, x2, z1, z2 As Double
            Dim m1, s1, m2, s2 As Double
            ' Full load-line length, used as the denominator when interpolating load along the
            ' line.
            Dim cycle1 As Double = Math.Sqrt((surc.X(1) - surc.X(0)) ^ 2 + (surc.Z(1, stg) - surc.Z(0, stg)) ^ 2)
            Dim q1, q2, f1, f2 As Double
            ' The load line is written as z = m0*x + s0. A triangle edge matches when its slope
            ' and intercept agree within 1e-5 and its extent lies inside the load's box. A
            ' vertical load line instead matches edges whose two nodes lie on its X within 1e-5.
            Dim m0 As Double = (surc.Z(1, stg) - surc.Z(0, stg)) / (surc.X(1) - surc.X(0))
            ' For a vertical load the Double division yields infinity or NaN, so the slope test
            ' cannot pass and the explicit X-equality branch must do the matching.
            Dim s0 As Double = surc.Z(0, stg) - (surc.Z(1, stg) - surc.Z(0, stg)) / (surc.X(1) - surc.X(0)) * surc.X(0)


            ' Edges already written are kept here, so an edge shared by two triangles gets its
            ' traction only from the first triangle found.
            Dim listedge As New List(Of MeshSegment)

            For i As Integer = 0 To trianglelist.Count - 1
                For j As Integer = 0 To 2
                    x1 = trianglelist(i).getNode(j).X
                    x2 = trianglelist(i).getNode(re(j)).X

                    z1 = trianglelist(i).getNode(j).Y
                    z2 = trianglelist(i).getNode(re(j)).Y

                    m1 = (z2 - z1) / (x2 - x1)
                    s1 = z1 - (z2 - z1) / (x2 - x1) * x1
                    If (Math.Abs(m1 - m0) <= 0.00001 And Math.Abs(s1 - s0) <= 0.00001) Or (surc.X(1) = surc.X(0) And Math.Abs(x1 - surc.X(0)) <= 0.00001 And Math.Abs(x2 - surc.X(0)) <= 0.00001) Then
                        If Math.Min(x1, x2) - Math.Min(surc.X(0), surc.X(1)) >= -0.00001 And Math.Max(x1, x2) - Math.Max(surc.X(0), surc.X(1)) <= 0.00001 Then
                            If Math.Min(z1, z2) - Math.Min(surc.Z(0, stg), surc.Z(1, stg)) >= -0.00001 And Math.Max(z1, z2) - Math.Max(surc.Z(0, stg), surc.Z(1, stg)) <= 0.00001 Then
                                If checkreoccurance(x1, z1, x2, z2, listedge) Then


                                    ' Distances of both edge nodes from the load's start point.
                                    ' For example, with cycle1 = 10 and qZ going from 2 to 6, a
                                    ' node 5 away gets 0.5*4+2 = 4, times factor.
                                    f1 = Math.Sqrt((x1 - surc.X(0)) ^ 2 + (z1 - surc.Z(0, stg)) ^ 2)
                                    f2 = Math.Sqrt((x2 - surc.X(0)) ^ 2 + (z2 - surc.Z(0, stg)) ^ 2)
                                    q1 = factor * (((f1) / cycle1) * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                                    q2 = factor * (((f2) / cycle1) * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                                    ' f1 and f2 are overwritten with the horizontal components
                                    ' only after q1 and q2 have used them as distances, so this
                                    ' order must stay.
                                    f1 = factor * (((f1) / cycle1) * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                    f2 = factor * (((f2) / cycle1) * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                    ' The line holds the 1-based triangle number, six horizontal
                                    ' values, then six negated vertical values, two per edge. The
                                    ' f/q order is swapped for j=1 and j=2 so each pair lists
                                    ' values in ascending node order.
                                    If j = 0 Then
                                        outputFile.WriteLine("Traction " & i + 1 & " 0 0 " & f1 & " " & f2 & " 0 0  0 0 " & -q1 & " " & -q2 & " 0 0 ")
                                    ElseIf j = 1 Then
                                        outputFile.WriteLine("Traction " & i + 1 & " " & f2 & " " & f1 & " 0 0 0 0 " & -q2 & " " & -q1 & " 0 0 0 0 ")
                                    Else
                                        outputFile.WriteLine("Traction " & i + 1 & " 0 0 0 0 " & f2 & " " & f1 & " 0 0 0 0 " & -q2 & " " & -q1)

                                    End If
                                    ' Node ids are irrelevant here, because checkreoccurance
                                    ' compares only coordinates.
                                    listedge.Add(New MeshSegment(New MeshNode(0, x1, z1, 0), New MeshNode(0, x2, z2, 0)))
                                    ' At most one edge per triangle is written; the remaining
                                    ' edges of that triangle are skipped.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        End If
    End Sub

    ''' <summary>
    ''' Applies the straight-line matching to the piece between polyline points n0 and n1, with no
    ''' vertical-line branch. x1..z2 start as the piece's ends but are overwritten per edge, so the
    ''' piece bounds are re-read from xsurf and zsurf. The ramp from q(0) to q(1) spans this piece's
    ''' length, not the whole surcharge.
    ''' </summary>
    Sub activateLoadSurface(ByVal n0, ByVal n1, ByVal factor, ByRef trianglelist, ByVal outputFile, ByVal stg)
        Const factor2 As Integer = 3
        Dim re As Object = New Integer() {factor2 - 1, 0, 1}

        Dim x1 As Double = xsurf(stg)(n0)
        Dim x2 As Double = xsurf(stg)(n1)

        Dim z1 As Double = zsurf(stg)(n0)
        Dim z2 As Double = zsurf(stg)(n1)


        Dim cycle0 As Double = Math.Sqrt((x2 - x1) ^ 2 + (z2 - z1) ^ 2)
        Dim q1, q2, f1, f2 As Double
        Dim m1, s1, m2, s2 As Double
        Dim m0 As Double = (z2 - z1) / (x2 - x1)
        Dim s0 As Double = z1 - (z2 - z1) / (x2 - x1) * x1
        Dim listedge As New List(Of MeshSegment)
        For i As Integer = 0 To trianglelist.Count - 1
            For j As Integer = 0 To 2
                x1 = trianglelist(i).getNode(j).X
                x2 = trianglelist(i).getNode(re(j)).X

                z1 = trianglelist(i).getNode(j).Y
                z2 = trianglelist(i).getNode(re(j)).Y

                m1 = (z2 - z1) / (x2 - x1)
                s1 = z1 - (z2 - z1) / (x2 - x1) * x1
                If Math.Abs(m1 - m0) <= 0.00001 And Math.Abs(s1 - s0) <= 0.00001 Then
                    If Math.Min(x1, x2) - Math.Min(xsurf(stg)(n0), xsurf(stg)(n1)) >= -0.00001 And Math.Max(x1, x2) - Math.Max(xsurf(stg)(n0), xsurf(stg)(n1)) <= 0.00001 Then
                        If Math.Min(z1, z2) - Math.Min(zsurf(stg)(n0), zsurf(stg)(n1)) >= -0.00001 And Math.Max(z1, z2) - Math.Max(zsurf(stg)(n0), zsurf(stg)(n1)) <= 0.00001 Then
                            If checkreoccurance(x1, z1, x2, z2, listedge) Then


                                ' Distances are measured from the piece's own start point, so
                                ' every piece begins at the surcharge's start values qZ(0) and
                                ' qX(0).
                                f1 = Math.Sqrt((x1 - xsurf(stg)(n0)) ^ 2 + (z1 - zsurf(stg)(n0)) ^ 2)
                                f2 = Math.Sqrt((x2 - xsurf(stg)(n0)) ^ 2 + (z2 - zsurf(stg)(n0)) ^ 2)
                                q1 = factor * (((f1) / cycle0) * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                                q2 = factor * (((f2) / cycle0) * (surc.qZ(1, stg) - surc.qZ(0, stg)) + surc.qZ(0, stg))
                                f1 = factor * (((f1) / cycle0) * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                f2 = factor * (((f2) / cycle0) * (surc.qX(1, stg) - surc.qX(0, stg)) + surc.qX(0, stg))
                                If j = 0 Then
                                    outputFile.WriteLine("Traction " & i + 1 & " 0 0 " & f1 & " " & f2 & " 0 0  0 0 " & -q1 & " " & -q2 & " 0 0 ")
                                ElseIf j = 1 Then
                                    outputFile.WriteLine("Traction " & i + 1 & " " & f2 & " " & f1 & " 0 0 0 0 " & -q2 & " " & -q1 & " 0 0 0 0 ")
                                Else
                                    outputFile.WriteLine("Traction " & i + 1 & " 0 0 0 0 " & f2 & " " & f1 & " 0 0 0 0 " & -q2 & " " & -q1)

                                End If
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' Returns True when no stored segment has exactly the same min and max x and y; a match uses
    ''' exact equality, with no tolerance.
    ''' </summary>
    Function checkreoccurance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef list As List(Of MeshSegment))
        Dim reoccur As Boolean = True

        For i As Integer = 0 To list.Count - 1
            If Math.Min(x1, x2) = Math.Min(list(i).n1.x, list(i).n2.x) And Math.Max(x1, x2) = Math.Max(list(i).n1.x, list(i).n2.x) Then
                If Math.Min(y1, y2) = Math.Min(list(i).n1.y, list(i).n2.y) And Math.Max(y1, y2) = Math.Max(list(i).n1.y, list(i).n2.y) Then
                    reoccur = False
                    Exit For
                End If
            End If

        Next
        Return reoccur
    End Function


End Class
