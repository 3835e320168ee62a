Public Class DxfTests

    ' Job: DXF export of the section drawing. What the program's exporter writes for the rendered
    ' side view of the wizard section (soldier-pile wall 0.5 wide at x 0 to 0.5, ground at 100, dug
    ' to 88, toe at 82, tiebacks at 97 and 93) is read as DXF text, not through the stand-in's reader:
    ' the soil outline follows the wall's faces down to its toe, the ground surfaces stand at 100
    ' behind the wall and 88 in front, the wall's ground hatch (its decoration block) lies in the soil
    ' beside its faces and round the toe, a band 1.9 text heights (0.475) wide, and the supports are
    ' inserted on the wall's face at their elevations.
    <Fact>
    Public Sub SectionExportWritesWallSoilAndSupportsAtTheSectionsCoordinates()
        Dim P3 = TestProjects.WizardProject()
        Dim pr As New CalnotoCad.classProject("dxfViewSide")
        Dim ui As New CalnotoCad.classDrawingUI(pr, ModMain.ParentDirectory)
        pr.importDeepXproject(New CalnotoCad.globalArrayReferenceClass(ui, P3.DesignSections, P3.Tiebacks, P3.Struts, P3.Slabs, Nothing,
                P3.WaleSections, P3.WallSections, P3.TimberLaggingSections, P3.ConcreteLaggingSections, P3.Borings, P3.Soils,
                P3.HydraulicStruts, Nothing, ModMain.ParentDirectory, P3.TimberStrutSections))
        pr.setCurrentSection(0)
        pr.setCurrentSectionStage(P3.DesignSections(0).GetNumberOfStages())
        pr.render(CalnotoCad.classProject.VIEW_TYPE_SIDE, False, P3)
        Dim fname = Path.Combine(Path.GetTempPath(), "valrano_section_" & Guid.NewGuid().ToString("N") & ".dxf")
        Try
            Call New CalnotoCad.netDXF_IO().export(pr, fname, pr.settings.baseTxtHt)
            ' Each entity of the file as (where: ENTITIES or the block it belongs to, type, layer,
            ' block name, points), read off the group codes.
            Dim L = File.ReadAllLines(fname).Select(Function(s) s.Trim).ToArray()
            Dim Ents As New List(Of DxfEntity)
            Dim Where As String = "", Sect As String = ""
            For i As Integer = 0 To L.Length - 2 Step 2
                Dim Code = L(i), V = L(i + 1)
                If Code = "0" Then
                    If Ents.Count > 0 AndAlso Ents.Last.Kind = "SECTION" Then Ents.RemoveAt(Ents.Count - 1)
                    Ents.Add(New DxfEntity With {.Kind = V, .Where = Where})
                ElseIf Ents.Count > 0 Then
                    Dim E = Ents.Last
                    If Code = "2" And E.Kind = "SECTION" Then Sect = V : Where = V
                    If Code = "2" And E.Kind = "BLOCK" Then Where = V
                    If Code = "2" Then E.Name = V
                    If Code = "8" Then E.Layer = V
                    If Code = "10" Then E.X.Add(Double.Parse(V, Globalization.CultureInfo.InvariantCulture))
                    If Code = "20" Then E.Y.Add(Double.Parse(V, Globalization.CultureInfo.InvariantCulture))
                End If
                If Code = "0" And V = "ENDBLK" Then Where = Sect
            Next
            Dim Model = Ents.Where(Function(e) e.Where = "ENTITIES").ToList()

            Dim Soil = Model.Single(Function(e) e.Kind = "LWPOLYLINE" And e.Layer = "SOIL")
            For Each P In {({0.0, 100.0}), ({0.0, 82.0}), ({0.5, 82.0}), ({0.5, 88.0})}
                Assert.Contains(Enumerable.Range(0, Soil.X.Count), Function(k) Math.Abs(Soil.X(k) - P(0)) < 0.001 And Math.Abs(Soil.Y(k) - P(1)) < 0.001)
            Next
            Dim Ground = Model.Where(Function(e) e.Kind = "LWPOLYLINE" And e.Layer = "SURFACES").ToList()
            Assert.Contains(Ground, Function(e) e.Y.All(Function(y) Math.Abs(y - 100) < 0.001) And e.X.Max() <= 0.001)
            Assert.Contains(Ground, Function(e) e.Y.All(Function(y) Math.Abs(y - 88) < 0.001) And e.X.Min() >= 0.499)

            Dim WallBlock = Model.Single(Function(e) e.Kind = "INSERT" And e.Name.StartsWith("walldecor")).Name
            Dim Hatch = Ents.Where(Function(e) e.Where = WallBlock And e.Kind = "LINE").SelectMany(Function(e) e.X.Zip(e.Y, Function(x, y) (x, y))).ToList()
            Assert.All(Hatch, Sub(p) Assert.True(p.x <= 0.001 Or p.x >= 0.499 Or p.y <= 82.001))
            Assert.Equal(82 - 0.475, Hatch.Min(Function(p) p.y), 3)

            Dim Supports = Model.Where(Function(e) e.Kind = "INSERT" And e.Name.StartsWith("Support_")).Select(Function(e) (e.X(0), e.Y(0))).ToList()
            Assert.Equal({(0.5, 97.0), (0.5, 93.0)}, Supports.OrderByDescending(Function(p) p.Item2))
        Finally
            File.Delete(fname)
        End Try
    End Sub

    ' Job: DXF import and export of the drawing. An arc of a DXF file (centre 5, 5, radius 2, from
    ' 30 to 90 degrees) is imported into a drawing and exported again as the same arc.
    <Fact>
    Public Sub ImportedArcIsExportedAsTheSameArc()
        Dim Src As New netDxf.DxfDocument
        Src.AddEntity(New netDxf.Entities.Arc(New netDxf.Vector3(5, 5, 0), 2, 30, 90))
        Dim fin = Path.Combine(Path.GetTempPath(), "valrano_arc_" & Guid.NewGuid().ToString("N") & ".dxf"), fout = fin & ".out.dxf"
        Src.Save(fin, False)
        Dim pr As New CalnotoCad.classProject("arc")
        Dim IO As New CalnotoCad.netDXF_IO
        IO.import(pr, fin, "")
        IO.export(pr, fout, pr.settings.baseTxtHt)
        Dim A = netDxf.DxfDocument.Load(fout).Arcs.Single()
        File.Delete(fin) : File.Delete(fout)
        Assert.Equal(30.0, (A.StartAngle Mod 360 + 360) Mod 360, 6)
        Assert.Equal(90.0, (A.EndAngle Mod 360 + 360) Mod 360, 6)
    End Sub

    ' Fault: the surveyed points of a drawing are exported as inserts of one shared block whose
    ' height and code are set point by point; a point at height 0 without a code that follows one at
    ' 12.5 with code "A" must not carry that point's height and code.
    <Fact>
    Public Sub SurveyedPointWithoutHeightAndCodeDoesNotTakeThoseOfThePointBefore()
        Dim pr As New CalnotoCad.classProject("topo")
        pr.entities.addPoint(New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(1, 1, 12.5)) With {.name = "P1", .pcode = "A"})
        pr.entities.addPoint(New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(5, 1, 0)) With {.name = "P2"})
        Dim fname = Path.Combine(Path.GetTempPath(), "valrano_topo_" & Guid.NewGuid().ToString("N") & ".dxf")
        Call New CalnotoCad.netDXF_IO().export(pr, fname, pr.settings.baseTxtHt)
        Dim P2 = netDxf.DxfDocument.Load(fname).Inserts.Single(Function(i) i.Position.X = 5)
        File.Delete(fname)
        Assert.Equal("", If(P2.Attributes.Single(Function(a) a.Tag = "ht").Value, ""))
        Assert.Equal("", If(P2.Attributes.Single(Function(a) a.Tag = "pcode").Value, ""))
    End Sub

    Private Class DxfEntity
        Public Kind As String, Where As String, Layer As String = "", Name As String = ""
        Public X As New List(Of Double), Y As New List(Of Double)
    End Class

End Class
