Imports System.Globalization

''' <summary>
''' Runs FEMengine.exe as a user does (mono on Linux, under xvfb-run) on the model folders in
''' models/ and checks the numbers it writes.
''' </summary>
Public Class FemEngineRunTests

    Friend Shared ReadOnly BaseDir As String = AppDomain.CurrentDomain.BaseDirectory
    Friend Shared ReadOnly ExePath As String = Path.Combine(BaseDir, "FEMengine.exe")

    Friend Shared Function StartExe(ParamArray args As String()) As Process
        Dim quoted = String.Join(" ", args.Select(Function(a) """" & a & """"))
        Dim info As New ProcessStartInfo()
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            info.FileName = "mono"
            info.Arguments = """" & ExePath & """ " & quoted
        Else
            info.FileName = ExePath
            info.Arguments = quoted
        End If
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("LANG") = "C.UTF-8"
        info.WorkingDirectory = BaseDir
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Runs the exe and returns its exit code; -1 on Windows shows as 255 on Linux.
    ''' </summary>
    Friend Shared Function RunExe(ParamArray args As String()) As Integer
        Using p = StartExe(args)
            If Not p.WaitForExit(180000) Then
                p.Kill()
                Throw New TimeoutException("FEMengine did not finish: " & String.Join(" ", args))
            End If
            Return p.ExitCode
        End Using
    End Function

    Friend Shared Function Model(name As String) As String
        Return Path.Combine(BaseDir, "models", name)
    End Function

    Friend Shared Function NewReportDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "femtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' The numbers of each line of an output file.
    ''' </summary>
    Friend Shared Function ReadNumbers(file As String) As List(Of Double())
        Dim rows As New List(Of Double())
        For Each line In IO.File.ReadAllLines(file)
            Dim parts = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 0 Then Continue For
            rows.Add(parts.Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray())
        Next
        Return rows
    End Function

    Friend Shared Sub AssertAllStagesConverged(code As Integer)
        Assert.True(code = 255 OrElse code = -1, "exit code " & code)
    End Sub

    <Fact>
    Public Sub ThreeBarTruss_MatchesHandCalculation()
        Dim report = NewReportDir()
        Dim code = RunExe(Model("truss"), report, "0")
        AssertAllStagesConverged(code)

        Dim disp = ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(-0.0001914, disp(2)(1), 7)
        Assert.Equal(0.0001, disp(1)(0), 8)
        ' Local end forces of each bar; entry 3 is the axial force at node j (tension positive).
        Dim stress = ReadNumbers(Path.Combine(report, "OUTstress0.txt"))
        Assert.Equal(50.0, stress(0)(3), 6)
        Assert.Equal(-70.7107, stress(1)(3), 3)
        Assert.Equal(-70.7107, stress(2)(3), 3)
        Assert.True(IO.File.Exists(Path.Combine(report, "OUTreactions0.txt")))
        Assert.Contains("Converged", IO.File.ReadAllText(Path.Combine(report, "AnalysisReport.txt")))
    End Sub

    ''' <summary>
    ''' The three-bar truss with a first substep of 0.3, which does not divide the stage: the last
    ''' substep is cut to 0.1, so the full load is applied and the displacement is the hand value.
    ''' </summary>
    <Fact>
    Public Sub ThreeBarTruss_SubstepNotDividingTheStage_AppliesFullLoad()
        Dim folder = NewReportDir()
        For Each f In Directory.GetFiles(Model("truss"))
            IO.File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        IO.File.WriteAllText(Path.Combine(folder, "stages.txt"),
            "stage 0 tol 0.01 substeptol 0.01 substepdist 0.3" & vbLf & "Plastic" & vbLf & "pointload 3 0 -100" & vbLf)
        Dim report = NewReportDir()
        AssertAllStagesConverged(RunExe(folder, report, "0"))

        Dim disp = ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(-0.0001914, disp(2)(1), 7)
    End Sub

    ''' <summary>
    ''' The three-bar truss with an empty line at the end of every model file, as editors leave
    ''' them: the empty lines are skipped and the result is the hand value.
    ''' </summary>
    <Fact>
    Public Sub ThreeBarTruss_EmptyLastLines_AreSkipped()
        Dim folder = NewReportDir()
        For Each f In Directory.GetFiles(Model("truss"))
            IO.File.WriteAllText(Path.Combine(folder, Path.GetFileName(f)), IO.File.ReadAllText(f).TrimEnd() & vbLf & vbLf)
        Next
        Dim report = NewReportDir()
        AssertAllStagesConverged(RunExe(folder, report, "0"))

        Dim disp = ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(-0.0001914, disp(2)(1), 7)
    End Sub

    ''' <summary>
    ''' Truss and cable in parallel (EA/L = 5e4 each) hang from node 2, held by a node-to-node
    ''' spring (1000 each way), a one-way hinge (500 on rotation) and a multilinear spring (1000 up
    ''' to 0.1): Fx = 50 at node 3 and M = 15 at node 2 give u2 = 0.025, u3 = 0.0255, rotation 0.01.
    ''' </summary>
    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    <InlineData("2")>
    <InlineData("2", "1")>
    Public Sub SpringsCableTruss_EachAlgorithm(ParamArray algorithm As String())
        Dim report = NewReportDir()
        Dim args As New List(Of String) From {Model("springs"), report}
        args.AddRange(algorithm)
        AssertAllStagesConverged(RunExe(args.ToArray()))

        Dim disp = ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(0.025, disp(1)(0), 9)
        Assert.Equal(0.01, disp(1)(2), 9)
        Assert.Equal(0.0255, disp(2)(0), 9)
        Dim forces = ReadNumbers(Path.Combine(report, "OUTstress0.txt"))
        Assert.Equal(25.0, forces(2)(1), 6)
        Assert.Equal(-5.0, forces(1)(3), 6)
    End Sub

    ''' <summary>
    ''' The same chain pushed by 45 the other way, with the multilinear spring given for negative
    ''' displacements (0, -20, -40 at 0, -0.02, -0.1): 1000 u - 20 + 250 (u + 0.02) = -45 gives
    ''' u2 = -0.024, on the second segment.
    ''' </summary>
    <Fact>
    Public Sub MultilinearSpring_NegativeCurve()
        Dim model = NewReportDir()
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("springs"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        Dim elements = Path.Combine(model, "elements.txt")
        IO.File.WriteAllText(elements, IO.File.ReadAllText(elements).Replace("multilinearspring2D 2 0 0 100 150 0 0.1 0.3", "multilinearspring2D 2 0 0 -20 -40 0 -0.02 -0.1"))
        Dim stages = Path.Combine(model, "stages.txt")
        IO.File.WriteAllText(stages, IO.File.ReadAllText(stages).Replace("pointload 3 50 0", "pointload 3 -45 0"))
        Dim report = NewReportDir()
        AssertAllStagesConverged(RunExe(model, report, "0"))

        Assert.Equal(-0.024, ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))(1)(0), 9)
    End Sub

    ''' <summary>
    ''' One permeability interface with heads 10, 0, 10 at three nodes: the free node takes the
    ''' weighted mean (2e-6 * 10 + 1.25e-7 * 0) / 2.125e-6 = 9.41176.
    ''' </summary>
    <Fact>
    Public Sub FlowOnly_WritesHeads()
        Dim report = NewReportDir()
        AssertAllStagesConverged(RunExe(Model("flow"), report, "0", "0", "runOnlyFlow"))

        Dim heads = ReadNumbers(Path.Combine(report, "OUThead0.txt"))
        Assert.Equal(10.0, heads(0)(0), 9)
        Assert.Equal(0.0, heads(1)(0), 9)
        Assert.Equal(9.4117647, heads(3)(0), 6)
    End Sub

    ''' <summary>
    ''' Unconfined flow with a level water table at y = 0.3: the seepage node (2, 0) below it takes
    ''' the table's level as head; the seepage node (2, 0.5) above it stays free:
    ''' (2e-6 * 10 + 1.25e-7 * 0.3) / 2.125e-6 = 9.42941.
    ''' </summary>
    <Fact>
    Public Sub FlowOnlyUnconfined_SeepageBelowWaterTableTakesItsLevel()
        Dim model = NewReportDir()
        For Each f In Directory.GetFiles(FemEngineRunTests.Model("flow"))
            IO.File.Copy(f, Path.Combine(model, Path.GetFileName(f)))
        Next
        IO.File.WriteAllText(Path.Combine(model, "flowstages.txt"),
            "stage 0" & vbLf & "SteadyStateFlowAuto" & vbLf & "waterRo*g 10" & vbLf & "ImposedHead 1 10" & vbLf & "ImposedHead 3 10" & vbLf &
            "InitialWatertable 0 0.3 2 0.3" & vbLf & "Seepage 2" & vbLf & "Seepage 4" & vbLf)
        Dim report = NewReportDir()
        AssertAllStagesConverged(RunExe(model, report, "0", "0", "runOnlyFlow"))

        Dim heads = ReadNumbers(Path.Combine(report, "OUThead0.txt"))
        Assert.Equal(0.3, heads(1)(0), 9)
        Assert.Equal(9.4294118, heads(3)(0), 6)
    End Sub

    ''' <summary>
    ''' An unconfined von Mises column (c = 10): stage 0 takes 10 (plane strain elastic, uy = -10
    ''' (1 - v^2) / E), stage 1 adds 100, beyond the strength 2c. The Krylov run falls back to the
    ''' other algorithms, fails, and the exit code is the failing stage.
    ''' </summary>
    <Fact>
    Public Sub FailingStage_ExitCodeIsItsIndex()
        Dim report = NewReportDir()
        Dim code = RunExe(Model("failing"), report, "2", "1")

        Assert.Equal(1, code)
        Assert.True(IO.File.Exists(Path.Combine(report, "FailToConverge.txt")))
        Dim text = IO.File.ReadAllText(Path.Combine(report, "AnalysisReport.txt"))
        Assert.Contains("Try newton with linesearch algorithm.", text)
        Assert.Contains("Try modified newton algorithm.", text)
        Dim disp = ReadNumbers(Path.Combine(report, "OUTdisp0.txt"))
        Assert.Equal(-10 * 0.91 / 20000, disp(2)(1), 9)
        Assert.Equal(0.3 * 1.3 * 10 / 20000, disp(2)(0), 9)
    End Sub

    ''' <summary>
    ''' A model folder without its files: the analysis stops, and the report names the missing file.
    ''' </summary>
    <Fact>
    Public Sub MissingModelFiles_ReportNamesTheError()
        Dim folder = NewReportDir()
        Dim report = NewReportDir()
        Dim code = RunExe(folder, report, "0")

        Assert.False(code = 255 OrElse code = -1, "exit code " & code)
        Assert.Contains("nodes.txt", IO.File.ReadAllText(Path.Combine(report, "AnalysisReport.txt")))
    End Sub

    <Fact>
    Public Sub TooFewArguments_WritesMessageBesideExe()
        Dim reportFile = Path.Combine(BaseDir, "AnalysisReport.txt")
        If IO.File.Exists(reportFile) Then IO.File.Delete(reportFile)
        Using p = StartExe("onlyOne")
            Try
                Dim deadline = DateTime.Now.AddSeconds(60)
                Do Until IO.File.Exists(reportFile) AndAlso IO.File.ReadAllText(reportFile).Contains("Wrong number of Arguments.")
                    If DateTime.Now > deadline Then Exit Do
                    Threading.Thread.Sleep(200)
                Loop
                ' The window stays open after writing the report.
                Assert.False(p.HasExited)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        Assert.StartsWith("Wrong number of Arguments.", IO.File.ReadAllText(reportFile))
    End Sub

End Class
