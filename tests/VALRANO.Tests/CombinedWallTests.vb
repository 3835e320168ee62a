Imports VALRANO.MOD_DesignSectionClass

Public Class CombinedWallTests

    ' Job: a combined wall. In the wall editor a combined wall of single H piles
    ' (WallTypeClassIndex 26) lists SingleHpileCombinedSheetData.txt; W14X48/PZ 22 picked and OK
    ' fill the wall from it (US table into this SI project): system width 52.03 in = 1.322 m,
    ' combined Ixx 194.7507 in4/ft = 26,595 cm4/m. Dug to 4 m in two stages and analysed, the
    ' wall's EI is that inertia times E and the system width, its moment capacity exceeds the
    ' largest moment and its shear capacity is not nil; its plan view draws the king pile centred
    ' on the wall axis and the pair of sheets between it and the next.
    <Fact>
    Public Sub CombinedWallPickedFromTheTableIsAnalysedAndDrawn()
        Dim P3 = TestProjects.SandProject()
        Dim W As MOD_Walls.Wall = P3.WallSections(0)
        W.WallType = 8
        W.WallTypeClassIndex = 26
        Dim Listed As New List(Of String), Changed As Boolean = False
        FormTests.OnDialog(Of FRM_Wall)(Sub(F)
                                            Listed.AddRange(F.CBX_Combined.Items.Cast(Of String))
                                            F.CBX_Combined.SelectedItem = "W14X48/PZ 22"
                                            F.BTN_OK.PerformClick()
                                        End Sub, Sub()
                                                     Dim Frm As New FRM_Wall(False, 0, Changed)
                                                     Frm.Dispose()
                                                 End Sub)
        Assert.True(Changed)
        Assert.Equal({"W14X48/PZ 22", "W18X50/PZ 22", "W18X50/PZ 27", "HP14X73/PZ 27"}, Listed)
        Assert.Equal("W14X48", W.Beam.Name)
        Assert.Equal("PZ 22", W.Sheet.Designation)
        Assert.Equal(52.03 * 0.0254, W.S, 3)
        Assert.Equal(194.7507 * 2.54 ^ 4 / 0.3048, W.CombinedSheet.Ixx, 0)

        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        DS.AddStage(P3)
        For n As Integer = 1 To 2
            Dim Cmd As New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & (2 * n))
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, Cmd, P3.DesignSections, 0, n, False)
        Next
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        ' EI in force x UnitD^2 (kN cm2): I (m4/m) x E (kPa) x system width (m) x 1e4
        Dim EI As Double = 194.7507 * 2.54 ^ 4 / 0.3048 * 0.00000001 * 200000000.0 * W.S * 10000.0
        For i As Integer = 0 To R.Nd
            Assert.Equal(EI, CDbl(R.EI(i, 2)), EI * 0.0002)
        Next
        Dim iMax As Integer = Enumerable.Range(0, R.Nd + 1).OrderByDescending(Function(i) Math.Abs(R.M(i, 2))).First
        Assert.True(Math.Abs(R.M(iMax, 2)) > 1.0 And R.MultL(iMax, 2) > Math.Abs(R.M(iMax, 2)) And R.VultL(iMax, 2) > 0)

        Dim pr As New CalnotoCad.classProject("dxfViewTop")
        Dim ui As New CalnotoCad.classDrawingUI(pr, ModMain.ParentDirectory)
        pr.importDeepXproject(New CalnotoCad.globalArrayReferenceClass(ui, P3.DesignSections, P3.Tiebacks, P3.Struts, P3.Slabs, Nothing,
                P3.WaleSections, P3.WallSections, P3.TimberLaggingSections, P3.ConcreteLaggingSections, P3.Borings, P3.Soils,
                P3.HydraulicStruts, Nothing, ModMain.ParentDirectory, P3.TimberStrutSections))
        pr.setCurrentSection(0)
        pr.render(CalnotoCad.classProject.VIEW_TYPE_TOP, False, P3)
        ' the king pile at y 0 is centred on the wall axis, flanges at +-D/2 (W14X48: 13.8 in, bf 8.03 in)
        Dim D As Double = 13.8 * 0.0254, bf As Double = 8.03 * 0.0254
        Dim Beams = pr.entities.lines.Where(Function(l) l.layer = "BEAMS" And l.vertex.All(Function(v) Math.Abs(v.y) <= bf / 2 + 0.001)).ToList
        For Each Fx In {-D / 2, D / 2}
            Assert.Contains(Beams, Function(l) l.vertex.All(Function(v) Math.Abs(v.x - Fx) < 0.001))
        Next
        ' the sheets lie within the king piles' depth, and the first two between the piles at 0 and S
        Dim Sheets = pr.entities.polylines.Where(Function(p) p.layer = "WALL").ToList
        Assert.All(Sheets.SelectMany(Function(p) p.vertex), Sub(v) Assert.InRange(v.x, -D / 2 - 0.03, D / 2))
        Dim Bay = Sheets.Where(Function(p) p.vertex.All(Function(v) v.y < W.S)).ToList
        Assert.Equal(2, Bay.Count)
        Assert.All(Bay.SelectMany(Function(p) p.vertex), Sub(v) Assert.InRange(v.y, bf / 2 - 0.03, W.S - bf / 2 + 0.03))
    End Sub

End Class
