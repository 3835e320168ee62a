Imports VALRANO.calnotoCad

Public Class DtmTests

    ' Job: the ground elevation under a point of the plan. Topo points of the plane z = 12 + 0.05x - 0.02y
    ' become the surface's terrain model (Surface3D), and the program's elevation lookup reads the
    ' plane exactly anywhere inside it.
    <Fact>
    Public Sub TerrainModelInterpolatesAPlaneExactly()
        Dim S As New MOD_Surfaces3D.Surface3D
        S.TopoPoints = New TopoPointCollection
        Dim rnd As New Random(7)
        For i = 0 To 199
            Dim x = 500000.0 + rnd.NextDouble() * 200, y = 4200000.0 + rnd.NextDouble() * 150
            S.TopoPoints.Points.Add(New sVector3(x, y, Plane(x, y)))
        Next
        S.SetSurfaceDTMwithoutGrid()
        Dim dtm = S.GetDtm()

        For Each p In {New Double() {500100.0, 4200075.0}, New Double() {500037.25, 4200012.5}, New Double() {500160.5, 4200110.75}}
            Dim inside As Boolean
            Dim z = MOD_Wales3D.SurfaceElevationHelper.GetElevationFromDtmAtPoint(p(0), p(1), dtm, inside)
            Assert.True(inside)
            Assert.Equal(Plane(p(0), p(1)), z, 9)
        Next
    End Sub

    ' Outside the surveyed area no triangle holds the point: the lookup says so and gives -99999.
    <Fact>
    Public Sub PointOutsideTheTerrainIsReported()
        Dim S As New MOD_Surfaces3D.Surface3D
        S.TopoPoints = New TopoPointCollection
        For Each c In {New Double() {0, 0}, New Double() {10, 0}, New Double() {10, 10}, New Double() {0, 10}, New Double() {5, 5}}
            S.TopoPoints.Points.Add(New sVector3(c(0), c(1), Plane(c(0), c(1))))
        Next
        S.SetSurfaceDTMwithoutGrid()
        Dim inside As Boolean = True
        Dim z = MOD_Wales3D.SurfaceElevationHelper.GetElevationFromDtmAtPoint(20, 5, S.GetDtm(), inside)
        Assert.False(inside)
        Assert.Equal(-99999.0, z)
    End Sub

    Private Shared Function Plane(x As Double, y As Double) As Double
        Return 12 + 0.05 * (x - 500000) - 0.02 * (y - 4200000)
    End Function

End Class
