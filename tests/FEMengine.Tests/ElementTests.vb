Imports System.Globalization

''' <summary>
''' The soil, wall, interface and spring elements run through FEMengine.exe on the models in
''' models/ (six-node triangles on 1 m cells, unit weight 20).
''' </summary>
Public Class ElementTests

    Private Shared Function Run(model As String, ParamArray args As String()) As String
        Dim report = FemEngineRunTests.NewReportDir()
        Dim all As New List(Of String) From {model, report}
        all.AddRange(args)
        FemEngineRunTests.AssertAllStagesConverged(FemEngineRunTests.RunExe(all.ToArray()))
        Return report
    End Function

    ''' <summary>
    ''' The fields of each line (output lines may hold words such as "deactivate").
    ''' </summary>
    Private Shared Function Fields(report As String, file As String) As String()()
        Return IO.File.ReadAllLines(Path.Combine(report, file)).Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).ToArray()
    End Function

    Private Shared Function Num(s As String) As Double
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Elevation of the three Gauss points of each soil element: 2/3 of its own corner, 1/6 of each
    ''' other one.
    ''' </summary>
    Private Shared Function GaussY(model As String) As List(Of Double())
        Dim nodes = FemEngineRunTests.ReadNumbers(Path.Combine(model, "nodes.txt"))
        Dim r As New List(Of Double())
        For Each l In IO.File.ReadAllLines(Path.Combine(model, "elements.txt"))
            Dim t = l.Split(" "c)
            If t(0) <> "TriangleQuad" Then Continue For
            Dim y = Enumerable.Range(1, 3).Select(Function(k) nodes(CInt(t(k)) - 1)(2)).ToArray()
            r.Add(Enumerable.Range(0, 3).Select(Function(g) y.Sum() / 6 + y(g) / 2).ToArray())
        Next
        Return r
    End Function

    ''' <summary>
    ''' Sum of the reactions of one direction over all nodes.
    ''' </summary>
    Private Shared Function ReactionSum(report As String, stage As Integer, dof As Integer) As Double
        Return FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTreactions" & stage & ".txt")).Sum(Function(r) r(1 + dof))
    End Function

    ''' <summary>
    ''' A 1 x 4 m column under BodyLoad: whatever the material, the vertical stress at every Gauss
    ''' point is the unit weight times the depth.
    ''' </summary>
    <Theory>
    <InlineData("MohrCoulombOpt 1 30000 0.3 50 30 5 drained")>
    <InlineData("VonMisesOpt 1 30000 0.3 100 drained")>
    <InlineData("DruckerPragerOpt 1 30000 0.3 50 30 5 drained")>
    <InlineData("HardeningOpt 1 20000 60000 0.5 100 0.2 10 30 5 drained")>
    <InlineData("HardeningSmallOpt 1 20000 60000 100000 0.0002 0.5 100 0.2 10 30 5 drained")>
    <InlineData("ExponentialOpt 1 20000 0.5 100 60000 0.3 10 30 5 drained")>
    <InlineData("HoekBrown 1 1000000 0.3 0.5 0.01 2 10000 5 drained")>
    Public Sub Greenfield_VerticalStressIsUnitWeightTimesDepth(material As String)
        Dim model = Path.Combine(FemEngineRunTests.NewReportDir(), "column")
        Directory.CreateDirectory(model)
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("column"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        IO.File.WriteAllText(Path.Combine(model, "materials.txt"), material & vbLf)
        Dim report = Run(model, "0")

        Dim ys = GaussY(model)
        Dim stress = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress0.txt"))
        Assert.Equal(ys.Count, stress.Count)
        For e = 0 To ys.Count - 1
            Assert.Equal(16, stress(e).Length)
            For g = 0 To 2
                Assert.InRange(stress(e)(2 + 3 * g) + 20 * (4 - ys(e)(g)), -1.0, 1.0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Greenfield, then a 2 m excavation left of a Beam2D wall (x = 5, tip at y = 3) with
    ''' ZeroThickInterface elements on both sides: the wall moves into the excavation and carries
    ''' bending; the excavated elements' interfaces are reported as deactivated.
    ''' </summary>
    <Fact>
    Public Sub Excavation_BesideWall_WritesWallMomentsAndDisplacements()
        Dim model = FemEngineRunTests.Model("excavation")
        Dim report = Run(model, "0")

        Dim ys = GaussY(model)
        Dim stress0 = Fields(report, "OUTstress0.txt")
        For e = 0 To ys.Count - 1
            Assert.Equal(-20 * (8 - ys(e)(0)), Num(stress0(e)(2)), 6)
        Next
        Assert.Equal("deactivate", stress0(160)(1))

        ' wall nodes 368 (tip) to 378 (top): x, y, rotation
        Dim disp = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTdisp1.txt"))
        For n = 367 To 377
            Assert.Equal(3, disp(n).Length)
            Assert.True(disp(n)(0) < 0, "wall node " & n + 1 & " moves into the excavation")
            Assert.True(disp(n)(1) > 0.001, "heave")
        Next
        ' beams 161-170: id N V M at node i, N V M at node j; moments agree at shared nodes
        Dim lines = Fields(report, "OUTstress1.txt")
        Dim maxM As Double = 0
        For b = 160 To 169
            Assert.Equal(7, lines(b).Length)
            maxM = Math.Max(maxM, Math.Abs(Num(lines(b)(3))))
            If b < 169 Then Assert.Equal(-Num(lines(b)(6)), Num(lines(b + 1)(3)), 6)
        Next
        Assert.True(maxM > 1, "wall moment " & maxM)
        Assert.Equal(0.0, Num(lines(169)(6)), 6)
        Assert.Equal("deactivate", lines(176)(1))
        Assert.Equal(7, lines(170).Length)
    End Sub

    ''' <summary>
    ''' Undrained 50 kPa surface traction on a 4 m column (Kw = 1e6, constrained modulus 13462):
    ''' excess pore pressure -50 Kw / (Kw + M) everywhere; 20 days of consolidation draining at the
    ''' top take most of it away and pass it to the effective stress; a Dynamic stage then adds
    ''' 10 kPa undrained.
    ''' </summary>
    <Fact>
    Public Sub Consolidation_ExcessPorePressureDissipates_ThenDynamicStage()
        Dim report = Run(FemEngineRunTests.Model("consolidation"), "0")
        Dim s1 = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress1.txt"))
        Dim s2 = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress2.txt"))
        Dim s3 = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress3.txt"))
        Dim undrained = -50 * 1000000.0 / (1000000.0 + 10000 * 0.7 / 1.3 / 0.4)
        For e = 0 To s1.Count - 1
            For k = 10 To 15
                Assert.Equal(undrained, s1(e)(k), 3)
                Assert.InRange(s2(e)(k), -3.0, 0.5)
            Next
            ' effective vertical stress takes over the dissipated pressure
            Assert.InRange(s2(e)(2) - s1(e)(2), -50.0, -45.0)
            Assert.InRange(s3(e)(10) - s2(e)(10), -10.0, -9.5)
        Next
        ' bottom element drains least
        Assert.True(s2(0)(10) < s2(s2.Count - 1)(10))
        Assert.Contains("Consolidation analysis", IO.File.ReadAllText(Path.Combine(report, "AnalysisReport.txt")))
        Assert.Contains("Dynamic analysis", IO.File.ReadAllText(Path.Combine(report, "AnalysisReport.txt")))
    End Sub

    ''' <summary>
    ''' The consolidation model with node 1 out of the pressure solution (NodeDeactivateCons) in the
    ''' consolidation stage: the free node 85 then lies past the first 84 pressure rows, and it
    ''' drains as before, so the top elements 31 and 32 keep next to no excess pressure.
    ''' </summary>
    <Fact>
    Public Sub Consolidation_DeactivatedPressureNode_LastFreeNodeStillDrains()
        Dim model = FemEngineRunTests.NewReportDir()
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("consolidation"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        Dim stages = Path.Combine(model, "stages.txt")
        IO.File.WriteAllText(stages, IO.File.ReadAllText(stages).Replace("ImposedPressure 84 0", "ImposedPressure 84 0" & vbLf & "NodeDeactivateCons 1"))
        Dim s2 = FemEngineRunTests.ReadNumbers(Path.Combine(Run(model, "0"), "OUTstress2.txt"))
        For e = 30 To 31
            For k = 10 To 15
                Assert.InRange(s2(e)(k), -3.0, 0.5)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reactions balance the loads in every stage of the consolidation model: the column weight
    ''' 160, then 160 + 2 m x 50 kPa of traction (also after consolidation), then 2 m x 60 kPa.
    ''' </summary>
    <Fact>
    Public Sub Reactions_BalanceBodyLoadsAndTractions()
        Dim report = Run(FemEngineRunTests.Model("consolidation"), "0")
        Dim expected() As Double = {160, 260, 260, 280}
        For s = 0 To 3
            Assert.Equal(expected(s), ReactionSum(report, s, 1), 3)
            Assert.Equal(0.0, ReactionSum(report, s, 0), 6)
        Next
    End Sub

    ''' <summary>
    ''' A 4 m vertical cut in c = 20, phi = 25 soil: the safety factor of the strength reduction lies
    ''' near the Culmann wedge estimate of about 1.4.
    ''' </summary>
    <Fact>
    Public Sub StrengthReduction_WritesSafetyFactor()
        Dim report = Run(FemEngineRunTests.Model("strengthreduction"), "0")
        Dim fs = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTfs1.txt"))(0)(0)
        Assert.InRange(fs, 1.4, 1.55)
    End Sub

    ''' <summary>
    ''' Krylov (algorithm 2) with combine 1: where Krylov fails near collapse the Newton fallback
    ''' assembles the tangent and converges, and the safety factor is the same.
    ''' </summary>
    <Fact>
    Public Sub KrylovFallback_ToNewtonConverges()
        Dim report = Run(FemEngineRunTests.Model("strengthreduction"), "2", "1")
        Dim log = IO.File.ReadAllLines(Path.Combine(report, "AnalysisReport.txt"))
        Dim fallback = Enumerable.Range(0, log.Length - 1).Where(Function(k) log(k).Contains("Try newton with linesearch algorithm."))
        Assert.NotEmpty(fallback)
        Assert.Contains(fallback, Function(k) log(k + 1).Contains("Converged"))
        Dim fs = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTfs1.txt"))(0)(0)
        Assert.InRange(fs, 1.4, 1.55)
    End Sub

    ''' <summary>
    ''' Heads 4 and 3 on the sides of a 10 m block (k = 0.01): the head falls linearly and the
    ''' discharge at every Gauss point is k * 0.1 along x.
    ''' </summary>
    <Fact>
    Public Sub SteadyStateFlow_LinearHeadAndUniformDischarge()
        Dim model = FemEngineRunTests.Model("steadyflow")
        Dim report = Run(model, "0")
        Dim nodes = FemEngineRunTests.ReadNumbers(Path.Combine(model, "nodes.txt"))
        Dim heads = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUThead0.txt"))
        For n = 0 To nodes.Count - 1
            Assert.Equal(4 - 0.1 * nodes(n)(1), heads(n)(0), 9)
        Next
        Dim q = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTdischarge0.txt"))
        Assert.Equal(80, q.Count)
        For Each row In q
            Assert.Equal(7, row.Length)
            For g = 0 To 2
                Assert.Equal(0.001, row(1 + 2 * g), 9)
                Assert.Equal(0.0, row(2 + 2 * g), 9)
            Next
        Next
        Assert.Equal(800.0, ReactionSum(report, 0, 1), 6)
    End Sub

    ''' <summary>
    ''' Unconfined flow from head 4 at x = 0 to a seepage face at x = 10 under an initial water
    ''' table 4 to 2: seepage nodes below the table take its level, the water table is written,
    ''' and the relative permeability drops above the phreatic surface.
    ''' </summary>
    <Fact>
    Public Sub SteadyStateFlowAuto_WritesWaterTable()
        Dim model = FemEngineRunTests.Model("unconfinedflow")
        Dim report = Run(model, "0")
        Dim wt = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTwatertable0.txt"))
        Assert.Equal({0.0, 4.0}, wt(0))
        Assert.Equal({10.0, 2.0}, wt(1))
        Dim nodes = FemEngineRunTests.ReadNumbers(Path.Combine(model, "nodes.txt"))
        Dim heads = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUThead0.txt"))
        Dim suction = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTpressureSuction0.txt"))
        For n = 0 To nodes.Count - 1
            If nodes(n)(1) = 10 And nodes(n)(2) <= 2 Then Assert.Equal(2.0, heads(n)(0), 9)
            If nodes(n)(1) = 0 Then Assert.Equal(4.0, heads(n)(0), 9)
            ' heads are raised to the elevation where the pressure would be suction
            Assert.True(heads(n)(0) >= nodes(n)(2) - 0.000000001)
        Next
        Assert.True(suction.Min(Function(r) r(0)) < -1)
        Dim krel = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTKrel0.txt"))
        Assert.Equal(1.0, krel(0)(1))
        Assert.Equal(0.0001, krel.Min(Function(r) r.Skip(1).Min()), 9)
        Assert.Equal(80, FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTdischarge0.txt")).Count)
    End Sub

    ''' <summary>
    ''' The mid-side nodes may come in either numbering (4 on edge 1-2, or 4 opposite corner 1): both
    ''' give the same stresses.
    ''' </summary>
    <Fact>
    Public Sub MidsideNodesInEitherOrder_SameStresses()
        Dim model = Path.Combine(FemEngineRunTests.NewReportDir(), "column")
        Directory.CreateDirectory(model)
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("column"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        Dim rotated = IO.File.ReadAllLines(Path.Combine(model, "elements.txt")).Select(Function(l)
                                                                                            Dim t = l.Split(" "c)
                                                                                            Return String.Join(" ", {t(0), t(1), t(2), t(3), t(5), t(6), t(4)}.Concat(t.Skip(7)))
                                                                                        End Function).ToArray()
        IO.File.WriteAllLines(Path.Combine(model, "elements.txt"), rotated)
        Dim a = FemEngineRunTests.ReadNumbers(Path.Combine(Run(FemEngineRunTests.Model("column"), "0"), "OUTstress0.txt"))
        Dim b = FemEngineRunTests.ReadNumbers(Path.Combine(Run(model, "0"), "OUTstress0.txt"))
        For e = 0 To a.Count - 1
            For k = 1 To 9
                Assert.Equal(a(e)(k), b(e)(k), 9)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A 4 m Beam2D cantilever (EI = 2e4) under a trapezoid load of 10 along x: tip deflection
    ''' qL^4/8EI = 0.016, base moment 80. Beside it a chain ground - two ElastoplasticSprings (1000
    ''' each, one capped at 20) - NodeToNodeSpring (2000) - InterfaceSpring2D (500) pulled by 50 along
    ''' x and 10 along y: the capped spring holds 20 and the other 30.
    ''' </summary>
    <Fact>
    Public Sub CantileverAndSpringChain_MatchHandCalculation()
        Dim report = Run(FemEngineRunTests.Model("structural"), "0")
        Dim disp = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(0.016, disp(2)(0), 9)
        Assert.Equal(-10 * 4 ^ 3 / (6 * 20000.0), disp(2)(2), 9)
        Dim r = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTreactions0.txt"))
        Assert.Equal(-40.0, r(0)(1), 6)
        Assert.Equal(80.0, r(0)(3), 6)
        Dim f = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress0.txt"))
        Assert.Equal(80.0, f(0)(3), 6)
        Assert.Equal(20.0, f(2)(1), 9)
        Assert.Equal(30.0, f(3)(1), 2)
        Assert.Equal(0.03, disp(3)(0), 3)
        Assert.Equal(0.005, disp(3)(1), 9)
        Assert.Equal(0.03, disp(5)(1), 9)
        Assert.Equal(disp(3)(0) + 0.125, disp(5)(0), 9)
    End Sub

End Class
