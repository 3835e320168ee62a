Imports VALRANO.calnotoCad

Public Class DxfTests

    ' Job: export a drawing to DXF and import it again. The program's netDXF_IO writes the project's
    ' lines, polylines, circles and labels to a file, and its import reads back the same entities
    ' on the same layers.
    <Fact>
    Public Sub ExportThenImportGivesTheSameEntities()
        Dim pr As New classProject("export")
        pr.entities.addLine(New slineType(0, 0, 10, 5, "WALLS", "ByLayer"))
        Dim pl As New sPolylineType("SURFACES", "ByLayer")
        pl.addVertex(New sPolylineVertexType(0, 0, 0))
        pl.addVertex(New sPolylineVertexType(4, 0, 0))
        pl.addVertex(New sPolylineVertexType(4, 3, 0))
        pl.closed = True
        pr.entities.addPolyline(pl)
        pr.entities.addCircle(New sCircleType(New sVertexType(3, 4, 0), 1.5) With {.layer = "WALLS"})
        pr.entities.addLabel(New sTextType("Wall A", 2, 3, 0.25, 0, "TEXT", "ByLayer"))

        Dim fname = Path.Combine(Path.GetTempPath(), "valrano_dxf_" & Guid.NewGuid().ToString("N") & ".dxf")
        Try
            Dim io As New netDXF_IO
            io.export(pr, fname, 0.25)
            Dim back As New classProject("import")
            io.import(back, fname, "")

            Assert.Equal(1, back.entities.lines.Count)
            Dim ln = back.entities.lines(0)
            Assert.Equal(New Double() {0, 0, 10, 5}, New Double() {ln.vertex(0).x, ln.vertex(0).y, ln.vertex(1).x, ln.vertex(1).y})
            Assert.Equal("WALLS", ln.layer)

            Assert.Equal(1, back.entities.polylines.Count)
            Dim bp = back.entities.polylines(0)
            Assert.True(bp.closed)
            Assert.Equal(New Double() {0, 0, 4, 0, 4, 3}, bp.vertex.SelectMany(Function(v) New Double() {v.x, v.y}).ToArray())
            Assert.Equal("SURFACES", bp.layer)

            Assert.Equal(1, back.entities.circles.Count)
            Dim c = back.entities.circles(0)
            Assert.Equal(New Double() {3, 4, 1.5}, New Double() {c.center.x, c.center.y, c.radius})

            Assert.Equal(1, back.entities.labels.Count)
            Assert.Equal("Wall A", back.entities.labels(0).text)
            Assert.Equal(0.25, back.entities.labels(0).ht, 9)
            Assert.Equal("TEXT", back.entities.labels(0).layer)
        Finally
            File.Delete(fname)
        End Try
    End Sub

End Class
