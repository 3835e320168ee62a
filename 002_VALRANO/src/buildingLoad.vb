''' <summary>
''' Applies a building's footing loads to a 2D soil finite-element model. The constructor fixes an
''' inclusive band ymin to ymax on each footing's y coordinate, and only footings inside that band
''' are used. AddinMesh adds a segment across each footing base at each stage depth, so that
''' triangle edges can lie exactly on the loaded line. Later, recordStage, when the load and the
''' building are both active in that stage, goes through activateLoad to activateLoadFooting, which
''' finds triangle edges on each footing base and writes Traction lines to the output file.
''' </summary>
Class buildingLoad
    Public PointLoad As Boolean = False
    Public Onwall As Boolean = False
    Public ymin, ymax As Double
    ''' <summary>
    ''' Must be set True by the caller; recordStage writes nothing while it is False.
    ''' </summary>
    Public active As Boolean = False
    Public meshDensitySoil As Double


    Public build As MOD_Buildings.Building
    Public Sub New(ByRef building, ByRef ymin, ByRef ymax)
        With Me
            .build = building
            .ymin = ymin
            .ymax = ymax
        End With
    End Sub
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        ' With a base slab, no footing segments are added.
        If build.UseBaseSlab = True Then

        Else

            Dim i As Integer
            For i = 0 To build.Foot.GetUpperBound(0)
                Dim j As Integer
                For j = 0 To build.Foot.GetUpperBound(1)
                    If (build.Foot(i, j).y <= ymax And build.Foot(i, j).y >= ymin) Then
                        Dim k As Integer
                        Dim pk As Double
                        ' One segment is added per entry of z, so each stage depth gets its own
                        ' line across the footing width Bx.
                        For k = 0 To build.Foot(i, j).z.GetUpperBound(0)
                            pk = build.Foot(i, j).P(k) / build.Foot(i, j).Bx / (ymax - ymin)
                            Dim xi = build.Foot(i, j).x - build.Foot(i, j).Bx / 2
                            Dim xf = build.Foot(i, j).x + build.Foot(i, j).Bx / 2
                            Dim y = build.Foot(i, j).z(k)
                            Dim p1 As Integer = mesh.CheckIfExistingElseNewPoint(xi, build.Foot(i, j).z(k), meshdensitysOIL, True)
                            Dim p2 As Integer = mesh.CheckIfExistingElseNewPoint(xf, build.Foot(i, j).z(k), meshdensitysOIL, True)
                            mesh.addsegment(New MeshSegment(mesh.points(p1), mesh.points(p2)))



                        Next
                    End If
                Next
            Next
        End If

    End Sub
    Public Sub addMeshField(ByRef mesh As meshGMSH, lsoil As Double)
        Exit Sub

    End Sub
    Public Sub recordStage(factor, ByRef trianglelist, outputFile, stg)
        ' Stages beyond the building's IsActive array are skipped without output.
        If stg > build.IsActive.GetUpperBound(0) Then Exit Sub
        If active = True And build.IsActive(stg) = True Then activateLoad(factor, trianglelist, outputFile, stg)

    End Sub
    Public Sub activateLoad(factor, ByRef trianglelist, outputFile, stg)

        Dim i As Integer
        For i = 0 To build.Foot.GetUpperBound(0)
            Dim j As Integer
            For j = 0 To build.Foot.GetUpperBound(1)

                Dim xi = build.Foot(i, j).x - build.Foot(i, j).Bx / 2
                Dim xf = build.Foot(i, j).x + build.Foot(i, j).Bx / 2
                ' The same depth is passed as both yi and yf, so the loaded line is horizontal.
                Dim y = build.Foot(i, j).z(stg)
                ' This gives pressure per unit area: for P(stg)=200, Bx=2 and By=2, qz = 1/2/2 =
                ' 0.25, and the passed pressure is 200*0.25 = 50.
                Dim qz As Double = 1 / build.Foot(i, j).Bx / build.Foot(i, j).By

                If (build.Foot(i, j).y <= ymax And build.Foot(i, j).y >= ymin) Then
                    activateLoadFooting(factor, trianglelist, outputFile, stg, xi, xf, y, y, build.Foot(i, j).P(stg) * qz)
                End If

            Next j
        Next i


    End Sub
    Public Sub activateLoadFooting(factor, ByRef trianglelist, outputFile, stg, xi, xf, yi, yf, qz)

        ' Pairs node j with node AxisOrder(j), giving the edges 0-2, 1-0 and 2-1.
        Dim AxisOrder As Object = New Integer() {2, 0, 1}
        Dim x1, x2, y1, y2, m, q As Double
        Dim length As Double = Math.Sqrt((xf - xi) ^ 2 + (yf - yi) ^ 2)
        Dim mb, qb As Double 'retta di contorno originale
        ' For the horizontal lines from activateLoad, mb is 0 and qb equals the depth.
        mb = (yf - yi) / (xf - xi)
        qb = yi - (yf - yi) / (xf - xi) * xi
        Dim FX, FY As Double

        For i As Integer = 0 To trianglelist.Count - 1
            Dim j As Integer = 0
            While j <= 2
                x1 = trianglelist(i).getNode(j).X
                x2 = trianglelist(i).getNode(AxisOrder(j)).X
                y1 = trianglelist(i).getNode(j).Y
                y2 = trianglelist(i).getNode(AxisOrder(j)).Y
                m = (y2 - y1) / (x2 - x1)
                q = y1 - (y2 - y1) / (x2 - x1) * x1

                ' Slope and intercept must match exactly, so only edges whose nodes sit exactly on
                ' the load line match. This relies on AddinMesh having placed segments at that
                ' depth. A vertical edge gets an infinite or NaN slope and never matches a
                ' horizontal line.
                If m = mb And q = qb Then
                    ' The edge must also lie inside the load segment's bounding box, so edges
                    ' beyond the footing's ends get no load.
                    If Math.Min(x1, x2) >= Math.Min(xi, xf) And Math.Max(x1, x2) <= Math.Max(xi, xf) Then
                        If Math.Min(y1, y2) >= Math.Min(yi, yf) And Math.Max(y1, y2) <= Math.Max(yi, yf) Then
                            FY = Math.Sqrt((x1 - xi) ^ 2 + (y1 - yi) ^ 2)
                            FX = Math.Sqrt((x2 - xi) ^ 2 + (y2 - yi) ^ 2)
                            ' Both edge ends get the same scaled pressure, a uniform load, and the
                            ' tangential values by1 and by2 stay zero.
                            Dim F1 As Double = factor * qz
                            Dim F2 As Double = factor * qz
                            Dim by1 As Double = factor * 0
                            Dim by2 As Double = factor * 0
                            ' The triangle number is written 1-based. Which column pair holds the
                            ' negated pressure depends on which edge matched.
                            If j = 0 Then
                                outputFile.WriteLine("Traction " & i + 1 & " " & 0 & " " & 0 & " " & by1 & " " & by2 & " " & 0 & " " & 0 & "  " & 0 & " " & 0 & " " & -F1 & " " & -F2 & " " & 0 & " " & 0 & " ")
                            ElseIf j = 1 Then
                                outputFile.WriteLine("Traction " & i + 1 & " " & by2 & " " & by1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & -F2 & " " & -F1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " ")
                            Else
                                outputFile.WriteLine("Traction " & i + 1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & by2 & " " & by1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & -F2 & " " & -F1)
                            End If
                            ' At most one loaded edge is written per triangle.
                            Exit While
                        End If
                    End If
                End If
                j = j + 1
            End While
        Next


    End Sub

End Class
