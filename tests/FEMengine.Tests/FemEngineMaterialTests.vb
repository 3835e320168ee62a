Imports System.Drawing
Imports System.Windows.Forms
Imports FEMengine

''' <summary>
''' Material models: every materials.txt tag in an analysis, the SoilTest mode, the soil
''' tests button and the Diagnostic window.
''' </summary>
Public Class FemEngineMaterialTests

    ''' <summary>
    ''' A 1 x 1 plane strain column of two six-node triangles, sides held in x, base fixed,
    ''' loaded by 100 on top (oedometer). Elastic: uy = -100 / M, M = E(1-v)/((1+v)(1-2v)) =
    ''' 26923; undrained (Kw = 1e6) the water takes most: pex = -100 Kw / (M + Kw).
    ''' </summary>
    <Theory>
    <InlineData("VonMisesOpt 1 20000 0.3 1000 drained", True)>
    <InlineData("VonMisesOpt 1 20000 0.3 1000 undrained 1e6", True)>
    <InlineData("MohrCoulombOpt 1 20000 0.3 10 30 0 drained", True)>
    <InlineData("MohrCoulombOpt 1 20000 0.3 10 30 0 undrained 1e6", True)>
    <InlineData("DruckerPragerOpt 1 20000 0.3 10 30 0 drained", True)>
    <InlineData("DruckerPragerOpt 1 20000 0.3 10 30 0 undrained 1e6 False", True)>
    <InlineData("HardeningOpt 1 20000 60000 0.5 100 0.2 5 30 0 drained", False)>
    <InlineData("HardeningOpt 1 20000 60000 0.5 100 0.2 5 30 0 undrained 1e6", False)>
    <InlineData("HardeningSmallOpt 1 20000 60000 75000 0.0002 0.5 100 0.2 5 30 0 drained", False)>
    <InlineData("HardeningSmallOpt 1 20000 60000 75000 0.0002 0.5 100 0.2 5 30 0 undrained 1e6", False)>
    <InlineData("ExponentialOpt 1 20000 0.5 100 60000 0.2 5 30 0 drained", False)>
    <InlineData("ExponentialOpt 1 20000 0.5 100 60000 0.2 5 30 0 undrained 1e6", False)>
    <InlineData("HoekBrown 1 20000 0.3 0.5 0.1 4.7 25 10 drained", True)>
    <InlineData("HoekBrown 1 20000 0.3 0.5 0.1 4.7 25 10 undrained 1e6", True)>
    Public Sub MaterialTag_RunsInOedometer(materialLine As String, linearElastic As Boolean)
        Dim model = FemEngineRunTests.NewReportDir()
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("soil"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        IO.File.WriteAllText(Path.Combine(model, "materials.txt"), materialLine & vbLf)
        Dim undrained = materialLine.Contains("undrained")
        If undrained Then IO.File.AppendAllText(Path.Combine(model, "stages.txt"), "undrained 1" & vbLf)
        Dim report = FemEngineRunTests.NewReportDir()

        FemEngineRunTests.AssertAllStagesConverged(FemEngineRunTests.RunExe(model, report, "0"))

        Dim M As Double = 20000 * 0.7 / (1.3 * 0.4)
        Dim uyTop = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))(2)(1)
        ' id, (Sxx Syy Sxy) at three points, six nodal excess pore pressures
        Dim line = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress0.txt"))(0)
        Dim pex = line(10)
        Dim totalSyy = line(2) + pex
        Assert.InRange(totalSyy, -103.0, -97.0)
        ' the base (nodes 1, 2, 5) carries the load
        Dim reactions = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTreactions0.txt"))
        Assert.InRange(reactions(0)(2) + reactions(1)(2) + reactions(4)(2), 99.0, 101.0)
        If undrained Then
            Assert.InRange(pex, -100.0, -90.0)
            If linearElastic Then Assert.Equal(-100 / (M + 1000000.0), uyTop, 8)
        Else
            Assert.Equal(0.0, pex)
            If linearElastic Then Assert.Equal(-100 / M, uyTop, 6)
        End If
    End Sub

    ''' <summary>
    ''' Drained triaxial test at a cell pressure of 100 in steps of 0.0005 axial strain: below
    ''' yield q = -E ea; at failure Mohr-Coulomb gives s1 = 3 s3 + 2c cos(phi)/(1 - sin(phi)) for
    ''' phi = 30, so q = -(200 + 34.64), and von Mises sqrt(J2) = c gives q = -sqrt(3) c.
    ''' </summary>
    <Theory>
    <InlineData("MohrCoulombOpt 1 20000 0.3 10 30 0 drained", -234.641)>
    <InlineData("VonMisesOpt 1 20000 0.3 50 drained", -86.6025)>
    Public Sub SoilTestMode_WritesTriaxialCurve(materialLine As String, qFailure As Double)
        Dim folder = FemEngineRunTests.NewReportDir()
        IO.File.WriteAllText(Path.Combine(folder, "soiltest.txt"), materialLine & vbLf & "triaxial x 100 x 0.0005 x 60" & vbLf)

        Assert.Equal(0, FemEngineRunTests.RunExe("SoilTest", "x", folder))

        Dim rows = FemEngineRunTests.ReadNumbers(Path.Combine(folder, "OUTtriaxial.txt"))
        Assert.Equal(60, rows.Count)
        Assert.Equal(0.0005, rows(0)(0), 10)
        Assert.Equal(-20000 * 0.0005, rows(0)(1), 1)
        ' ev = (1 - 2v) ea below yield
        Assert.Equal(-0.4 * 0.0005, rows(0)(2), 5)
        Assert.Equal(qFailure, rows(59)(1), 1)
    End Sub

    <Fact>
    Public Sub DiagnosticWindow_DrawsTheMesh()
        Dim folder = FemEngineRunTests.Model("soil")
        Dim solver As New FemSolver(Nothing)
        solver.input2DNodesAndConstraints(folder & "/nodes.txt", folder & "/constraints.txt")
        solver.inputMaterials(folder & "/materials.txt")
        solver.input2DElements(folder & "/elements.txt")
        solver.input2DLoads(folder & "/loads.txt")
        solver.inputStages(folder & "/stages.txt")
        solver.inputWaterStages(folder & "/flowstages.txt")

        Using window As New Diagnostic(solver)
            window.Show()
            Application.DoEvents()
            Dim picture = window.Controls.Find("Picture", True).Single()
            Using bmp As New Bitmap(picture.Width, picture.Height)
                picture.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
                ' the elements are filled light blue, around the centre of the view
                Dim centre = bmp.GetPixel(bmp.Width \ 2 + 5, bmp.Height \ 2 + 5)
                Assert.Equal(Color.LightBlue.ToArgb(), centre.ToArgb())
            End Using
            window.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The copy of an ExponentialCohOpt (the copy each Gauss point gets) follows the same law as
    ''' the original; a Drucker-Prager copy leaves the tension cut-off path.
    ''' </summary>
    <Fact>
    Public Sub ExponentialCohOpt_CopyFollowsTheSameLaw()
        ConstantValues.parametrizeConstants()
        Dim original As Object = New ExponentialCohOpt(1, 20000, 0.3, 10, Math.PI / 6, 0, 0, True)
        Dim copy As Object = original.CopyMat()
        For k = 1 To 4
            Dim de() As Double = {0.0003, -0.0005, 0.0002, 0}
            Dim s1(3), s2(3) As Double
            original.CalculationSnPlaneStrain(de, s1)
            original.update()
            copy.CalculationSnPlaneStrain(de.Clone(), s2)
            copy.update()
            For i = 0 To 3
                Assert.Equal(s1(i), s2(i), 9)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The oedometer column loaded in a Mohr-Coulomb stage, then its elements change to a
    ''' Drucker-Prager material under the same load: the new law takes over the stress unchanged
    ''' (Sxx = -100 v/(1 - v) = -42.857).
    ''' </summary>
    <Fact>
    Public Sub ChangeElementMaterial_KeepsTheStress()
        Dim model = FemEngineRunTests.NewReportDir()
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("soil"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        IO.File.WriteAllText(Path.Combine(model, "materials.txt"), "MohrCoulombOpt 1 20000 0.3 10 30 0 drained" & vbLf & "DruckerPragerOpt 2 20000 0.3 10 30 0 drained" & vbLf)
        Dim loads = IO.File.ReadAllLines(Path.Combine(model, "stages.txt")).Where(Function(l) l.StartsWith("pointload"))
        IO.File.AppendAllText(Path.Combine(model, "stages.txt"), "stage 1" & vbLf & "Plastic" & vbLf & String.Join(vbLf, loads) & vbLf & "changeElementMaterial 1 2" & vbLf & "changeElementMaterial 2 2" & vbLf)
        Dim report = FemEngineRunTests.NewReportDir()

        FemEngineRunTests.AssertAllStagesConverged(FemEngineRunTests.RunExe(model, report, "0"))

        Dim line = FemEngineRunTests.ReadNumbers(Path.Combine(report, "OUTstress1.txt"))(0)
        Assert.Equal(-300 / 7.0, line(1), 6)
        Assert.Equal(-100.0, line(2), 6)
    End Sub

    ''' <summary>
    ''' Plane strain compression with equal normal strains (c = 0, phi = 30, v = 0.1) yields with
    ''' the two in-plane principal stresses equal: they stay equal, with no shear, on
    ''' Szz - Sxx + (Szz + Sxx) sin(phi) = 0.
    ''' </summary>
    <Fact>
    Public Sub MohrCoulombOpt_EqualNormalStressesStayOnTheirAxes()
        ConstantValues.parametrizeConstants()
        Dim mc As New MohrCoulombOpt(1, 20000, 0.1, 0, Math.PI / 6, 0, 0)
        Dim s(3) As Double
        mc.CalculationSnPlaneStrain(New Double() {-0.001, -0.001, 0}, s)
        Assert.Equal(s(0), s(1), 9)
        Assert.Equal(0.0, s(2), 9)
        Assert.Equal(0.0, s(3) - s(0) + (s(3) + s(0)) * 0.5, 9)
    End Sub

    ''' <summary>
    ''' Hoek-Brown (a = 0.5, s = 0.1, mb = 4.7, sci = 25) compressed along z with the two lateral
    ''' stresses nearly equal: the return to the edge where they meet ends on the criterion
    ''' s1 - s3 = sci sqrt(-mb s1 / sci + s).
    ''' </summary>
    <Fact>
    Public Sub HoekBrown_EdgeReturnEndsOnTheCriterion()
        Dim hb As New HoekBrown(1, 20000, 0.3, 0.5, 0.1, 4.7, 25, Math.PI / 18, 0)
        Dim p(2) As Double
        hb.CalculationSnPrinc(New Double() {0.0001, 0, -0.006}, p)
        Assert.Equal(p(0), p(1), 9)
        Assert.Equal(0.0, p(0) - p(2) - 25 * Math.Sqrt(-4.7 * p(0) / 25 + 0.1), 6)
    End Sub

End Class
