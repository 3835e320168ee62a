Imports VALRANO.calnotoCad
Imports VALRANO.MOD_DesignSectionClass

Public Class CadTests

    ' A design section made by the wizard without its dialog (as in DesignSectionTests): ground at
    ' 100, excavation to 88, water at 95, tiebacks at 97 and 93, 6 of embedment.
    Private Shared Function NewSection() As MOD_3D_Project.Project3D_Deep
        Return TestProjects.WizardProject()
    End Function

    ' The side view of the last stage, as the section window shows it: the project takes the
    ' program's arrays, renders, and a drawing UI on a PictureBox zooms to the drawing.
    Private Shared Function SideView(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef pr As CalnotoCad.classProject, ByVal pb As PictureBox) As CalnotoCad.classDrawingUI
        P3 = NewSection()
        pr = New CalnotoCad.classProject("dxfViewSide")
        Dim ui As New CalnotoCad.classDrawingUI(pr, ModMain.ParentDirectory)
        Dim refs As New CalnotoCad.globalArrayReferenceClass(ui, P3.DesignSections, P3.Tiebacks, P3.Struts, P3.Slabs, Nothing,
                P3.WaleSections, P3.WallSections, P3.TimberLaggingSections, P3.ConcreteLaggingSections, P3.Borings, P3.Soils,
                P3.HydraulicStruts, Nothing, ModMain.ParentDirectory, P3.TimberStrutSections)
        pr.importDeepXproject(refs)
        pr.setCurrentSection(0)
        pr.setCurrentSectionStage(P3.DesignSections(0).GetNumberOfStages())
        pr.render(CalnotoCad.classProject.VIEW_TYPE_SIDE, False, P3)
        ui.init(pb)
        ui.zoomToDrawingExtends(10.0)
        Return ui
    End Function

    Private Shared Function Paint(ByVal ui As CalnotoCad.classDrawingUI, ByVal pb As PictureBox) As Bitmap
        Dim bm As New Bitmap(pb.Width, pb.Height)
        Using g = Graphics.FromImage(bm)
            g.Clear(Color.White)
            ui.drawing_Paint(pb, New PaintEventArgs(g, New Rectangle(0, 0, pb.Width, pb.Height)))
        End Using
        Return bm
    End Function

    ' Job: the section drawing. The rendered side view holds the wall, the ground surfaces and one
    ' support block per tieback; zooming to the drawing puts all of it inside the PictureBox, and
    ' painting draws on the sheet.
    <Fact>
    Public Sub SideViewOfADesignSectionDrawsWallSurfacesAndSupports()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing, pr As CalnotoCad.classProject = Nothing
        Using pb As New PictureBox With {.Width = 800, .Height = 600}
            Dim ui = SideView(P3, pr, pb)
            Dim ents = pr.entities
            Dim drawn = ents.hatches.Cast(Of sEntityGeneric).Concat(ents.polylines).Concat(ents.lines).
                Concat(ents.simpleBlocks.SelectMany(Function(b) b.entities)).ToList()
            Assert.Contains(drawn, Function(e) e.layer = "WALL")
            Assert.True(ents.polylines.Where(Function(p) p.layer = "SURFACES").Count() >= 2)
            Assert.Equal(2, ents.blockRefs.Where(Function(r) r.blockName.StartsWith("Support_")).Count())
            Assert.All(ents.blockRefs, Sub(r) Assert.True(pr.blockDefinitions.ContainsKey(r.blockName)))

            Dim box = pr.getDrawingBoundBox()
            Dim ul = ui.translateScreenCoord(0, 0), lr = ui.translateScreenCoord(pb.Width, pb.Height)
            Assert.True(ul.X <= box.Left And lr.X >= box.Right And lr.Y <= box.Top And ul.Y >= box.Bottom)

            Using bm = Paint(ui, pb)
                Dim inked As Integer = 0
                For x = 0 To bm.Width - 1 Step 4
                    For y = 0 To bm.Height - 1 Step 4
                        If bm.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then inked += 1
                    Next
                Next
                Assert.True(inked > 500)
            End Using
        End Using
    End Sub

    ' Job: the drawing commands. "Set export viewport" (command 1000) takes two clicks and sets
    ' the export viewport to the rectangle between them, then ends; the wheel zooms about the
    ' pointer, keeping the point under it in place.
    <Fact>
    Public Sub ExportViewportCommandTakesTwoClicksAndWheelZoomKeepsThePointer()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing, pr As CalnotoCad.classProject = Nothing
        Using pb As New PictureBox With {.Width = 800, .Height = 600}
            Dim ui = SideView(P3, pr, pb)
            Dim a = ui.translateScreenCoord(100, 500), b = ui.translateScreenCoord(600, 100)
            ui.initCommand(1000)
            Assert.True(ui.CLI.inCommand)
            For Each pt In {New Point(100, 500), New Point(600, 100)}
                Dim e As New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)
                ui.drawing_MouseMove(pb, e)
                ui.drawing_MouseDown(pb, e)
                ui.last_button_time = Date.MinValue
                ui.drawing_MouseUp(pb, e)
            Next
            Assert.False(ui.CLI.inCommand)
            Dim vp = pr.exportViewport()
            Assert.Equal(a.X, vp.origin.x, 3)
            Assert.Equal(a.Y, vp.origin.y, 3)
            Assert.Equal(b.X - a.X, vp.width, 3)
            Assert.Equal(b.Y - a.Y, vp.height, 3)

            Dim before = ui.translateScreenCoord(300, 200)
            Dim scale = ui.draw_transform.scale
            ui.drawing_MouseWheel(pb, New MouseEventArgs(MouseButtons.None, 0, 300, 200, 120))
            Dim after = ui.translateScreenCoord(300, 200)
            Assert.Equal(scale * 1.2, ui.draw_transform.scale, 9)
            Assert.Equal(before.X, after.X, 3)
            Assert.Equal(before.Y, after.Y, 3)
        End Using
    End Sub

    ' A tieback at 15 degrees from the left wall runs into the retained soil (left) and down, as
    ' the side view draws it from the support angle (azimuth 270 - angle).
    <Fact>
    Public Sub TiebackDirectionFromSupportAngleGoesLeftAndDown()
        Dim head As New sVertexType(0, 97)
        Dim tip = head.themA_deg(270 - 15, 10)
        Assert.Equal(-10 * Math.Cos(15 * Math.PI / 180), tip.x, 9)
        Assert.Equal(97 - 10 * Math.Sin(15 * Math.PI / 180), tip.y, 9)
        Assert.Equal(255, head.ThemBproper(tip).getAngleDeg, 9)
    End Sub

    ' The cut-off of the view splits a surface by a vertical line: the open polyline gives its two
    ' pieces in order, meeting at the cut.
    <Fact>
    Public Sub SplittingASurfaceAtTheCutOffGivesTheTwoPiecesInOrder()
        Dim surf As New sPolylineType("SURFACES", "ByLayer")
        surf.addVertex(-30, 100) : surf.addVertex(-5, 100) : surf.addVertex(0, 99)
        Dim pieces = surf.splitByLine(New slineType(-10, -100, -10, 100, "0", "ByLayer"))
        Assert.Equal(2, pieces.Count)
        Assert.Equal(New Double() {-30, -10}, pieces(0).vertex.Select(Function(v) v.x).ToArray())
        Assert.Equal(New Double() {-10, -5, 0}, pieces(1).vertex.Select(Function(v) v.x).ToArray())
    End Sub

    ' The soil of the side view is cut at each layer top: the closed ground outline split by a
    ' line drawn left to right gives the part below first (still to be cut by deeper layers) and
    ' the part above after it.
    <Fact>
    Public Sub SplittingTheGroundAtALayerTopGivesThePartBelowFirst()
        Dim ground As New sHatchType("SOIL", "ByLayer")
        For Each p In {New Double() {-30, 80}, New Double() {-30, 100}, New Double() {0, 100}, New Double() {0, 82}, New Double() {1, 82}, New Double() {1, 88}, New Double() {30, 88}, New Double() {30, 80}}
            ground.addVertex(p(0), p(1))
        Next
        ground.closed = True
        Dim pieces = ground.splitByLine(New slineType(-100, 95, 100, 95, "0", "ByLayer"))
        Assert.Equal(2, pieces.Count)
        Assert.All(pieces(0).vertex, Sub(v) Assert.True(v.y <= 95))
        Assert.All(pieces(1).vertex, Sub(v) Assert.True(v.y >= 95))
        Assert.Equal(New Double() {-30, 0}, {pieces(1).vertex.Min(Function(v) v.x), pieces(1).vertex.Max(Function(v) v.x)})
    End Sub

End Class
