''' <summary>
''' Windows form that runs the finite element engine in batch from command-line arguments and keeps
''' its log in the text box. When the form is shown, it either runs a soil test batch and exits, or
''' starts a background worker. The worker builds a FemSolver from the text files in a model folder
''' and runs a multistage analysis. Progress messages go to the text box, and when the worker
''' completes the box is written to AnalysisReport.txt and the process exits with the analysis
''' result as its exit code. The fields args, correctArguments and AnalysisResults carry state from
''' Main_Shown through DoWork to the completion handler. The remaining methods are manual test
''' routines for the material models.
''' </summary>
Public Class Main
    Public appPath As String
    ''' <summary>
    ''' Holds the latest progress percentage or worker result and becomes the process exit code in
    ''' backgroundprocessworker_Finished.
    ''' </summary>
    Dim AnalysisResults As Integer
    Dim args() As String
    ''' <summary>
    ''' Starts True and is cleared in Main_Shown when fewer than three user arguments are given. It
    ''' then selects the model folder under appPath in DoWork and the report folder in the
    ''' completion handler.
    ''' </summary>
    Dim correctArguments As Boolean = True

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' RunWorkerAsync throws InvalidOperationException while the worker is busy, so a second
        ' click during an analysis is ignored.
        If Not BackgroundWorker1.IsBusy Then BackgroundWorker1.RunWorkerAsync()
    End Sub
    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load fires before Shown, so the constants are set before Main_Shown can start an
        ' analysis.
        ConstantValues.parametrizeConstants()
    End Sub
    Private Sub Main_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = Me.Text + "(" + My.Application.Info.Version.ToString + ")"

        appPath = Application.StartupPath
        ' Index 0 holds the executable path, so args(1) is the first user argument. An upper bound
        ' of 3 means three user arguments: model folder, output folder and solver algorithm, as in
        ' "app.exe C:\m C:\out 2".
        args = Environment.GetCommandLineArgs
        ' Must be set before RunWorkerAsync, because ReportProgress throws
        ' InvalidOperationException otherwise.
        BackgroundWorker1.WorkerReportsProgress = True
        If args.GetUpperBound(0) >= 1 Then
            ' In soil test mode args(3) is handed to AutoSoiltest, and Exit(0) ends the process so
            ' the analysis below never starts.
            If args(1) = "SoilTest" AndAlso args.GetUpperBound(0) >= 3 Then
                RunSoilTest(args)
                Environment.Exit(0)
            End If
        End If
        If args.GetUpperBound(0) >= 3 Then
            BackgroundWorker1.RunWorkerAsync()
        Else
            ' No analysis starts automatically here; the report is written at once. A later
            ' Button1 run uses the fallback model under appPath.
            correctArguments = False
            Me.RichTextBox1.Text = RichTextBox1.Text + vbNewLine + "Wrong number of Arguments."
            ' Splitting on CR and LF separately with RemoveEmptyEntries stops each CRLF pair from
            ' yielding a blank line, and it also drops lines that really are blank.
            Dim reader2 As String() = RichTextBox1.Text.Split(vbNewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim filename As String = appPath + "/AnalysisReport.txt"
            FileOpen(1, filename, OpenMode.Output)

            ' Writes the lines in reverse order, newest first, unlike the completion handler.
            For k = 0 To reader2.GetUpperBound(0)
                PrintLine(1, reader2(reader2.GetUpperBound(0) - k))
            Next
            FileClose(1)
        End If
    End Sub
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles Close.Click
        ' CancelAsync only raises CancellationPending, which DoWork reads once, before building
        ' the model.
        Me.BackgroundWorker1.CancelAsync()
    End Sub
    Private Sub backgroundProcessWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim StartDateAndTime As Date = Now
        If (BackgroundWorker1.CancellationPending = True) Then
            e.Cancel = True
        Else
            Dim filename As String
            If correctArguments = True Then
                filename = args(1)
                Dim modelBuilder As FemSolver = New FemSolver(BackgroundWorker1)
                ' The bound check keeps the optional sixth argument from throwing
                ' IndexOutOfRangeException when it is absent.
                If args.GetUpperBound(0) >= 5 Then

                    If args(5) = "runOnlyFlow" Then modelBuilder.runonlyflow = True
                End If
                ' args(2) is the output folder, which the completion handler also uses for the
                ' report path.
                modelBuilder.addAnalysisUrl(appPath, args(2))

                modelBuilder.SolverAlgorithm = args(3)
                ' args(4) is compared with numbers through late binding, so "0" and "1" select the
                ' flag, other numeric values leave it unchanged, and non-numeric text throws
                ' InvalidCastException.
                If args.GetUpperBound(0) > 3 Then
                    If args(4) = 0 Then
                        modelBuilder.combineAlgorithms = False
                    ElseIf args(4) = 1 Then
                        modelBuilder.combineAlgorithms = True
                    End If
                End If
                ' Every place in this class that builds a model reads the files in this order:
                ' nodes with constraints, materials, elements, loads, stages, then flow stages.
                ' All files are taken from the model folder args(1).
                modelBuilder.input2DNodesAndConstraints(filename + "/nodes.txt", filename + "/constraints.txt")
                modelBuilder.inputMaterials(filename + "/materials.txt")
                modelBuilder.input2DElements(filename + "/elements.txt")
                modelBuilder.input2DLoads(filename + "/loads.txt")
                modelBuilder.inputStages(filename + "/stages.txt")
                modelBuilder.inputWaterStages(filename + "/flowstages.txt")
                ' The returned value becomes e.Result, which the completion handler prefers as the
                ' exit code.
                AnalysisResults = modelBuilder.RunMultistageAnalysis()
                e.Result = AnalysisResults
                Dim timespend As Double = Date.Now.Subtract(StartDateAndTime).TotalSeconds
                ' The result is passed as the progress percentage, so the progress handler also
                ' copies it into AnalysisResults.
                BackgroundWorker1.ReportProgress(AnalysisResults, "Elapsed seconds: " + Math.Round(timespend, 3).ToString + "sec .")
            Else
                ' Fallback model: the "model" folder under the startup path, solver algorithm 2
                ' with combined algorithms, and output into appPath.
                filename = appPath + "\model"
                Dim modelBuilder As FemSolver = New FemSolver(BackgroundWorker1)

                modelBuilder.SolverAlgorithm = 2
                modelBuilder.combineAlgorithms = True


                modelBuilder.addAnalysisUrl(appPath, appPath)
                modelBuilder.input2DNodesAndConstraints(filename + "/nodes.txt", filename + "/constraints.txt")
                modelBuilder.inputMaterials(filename + "/materials.txt")
                modelBuilder.input2DElements(filename + "/elements.txt")
                modelBuilder.input2DLoads(filename + "/loads.txt")
                modelBuilder.inputStages(filename + "/stages.txt")
                modelBuilder.inputWaterStages(filename + "/flowstages.txt")
                Dim timespend As Double = Date.Now.Subtract(StartDateAndTime).TotalSeconds
                ' This branch leaves e.Result unset, so the exit code is whatever AnalysisResults
                ' holds after the last progress report, such as the one two lines below.
                AnalysisResults = modelBuilder.RunMultistageAnalysis()
                ' The elapsed time covers reading the input as well as the analysis.
                Dim timespend2 As Double = Date.Now.Subtract(StartDateAndTime).TotalSeconds
                BackgroundWorker1.ReportProgress(AnalysisResults, "Elapsed seconds: " + Math.Round(timespend2, 3).ToString + "sec .")
            End If


        End If
    End Sub
    Private Sub backgroundProcessWorker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Every progress report overwrites AnalysisResults (the worker's own result replaces it at the
        ' end), including reports made by FemSolver
        ' through the worker.
        AnalysisResults = e.ProgressPercentage
        ' Every ReportProgress call must pass a non-null UserState, or ToString throws
        ' NullReferenceException here.
        Me.RichTextBox1.AppendText(vbNewLine + e.UserState.ToString)

        ' Moving the caret to the end before ScrollToCaret keeps the newest message in view.
        RichTextBox1.SelectionStart = RichTextBox1.Text.Length

        'scroll it automatically
        RichTextBox1.ScrollToCaret()
    End Sub
    Private Sub backgroundprocessworker_Finished(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The error text is appended so that it reaches the report file below.
        If e.Error IsNot Nothing Then
            Me.RichTextBox1.Text = RichTextBox1.Text + vbNewLine + e.Error.Message
        End If
        Dim reader As String() = RichTextBox1.Text.Split(vbNewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim filename As String
        If correctArguments = True Then
            ' With valid arguments the report goes into the output folder args(2).
            filename = args(2) + "/AnalysisReport.txt"
        Else
            filename = appPath + "/AnalysisReport.txt"
        End If
        FileOpen(1, filename, OpenMode.Output)

        For k = 0 To reader.GetUpperBound(0)
            PrintLine(1, reader(k))
        Next
        FileClose(1)
        ' The process ends here with the analysis result as its exit code, so nothing after the
        ' worker finishes runs.
        ' Progress messages may be handled after the worker has finished, so the analysis result
        ' itself is the exit code.
        If e.Error Is Nothing AndAlso Not e.Cancelled AndAlso e.Result IsNot Nothing Then AnalysisResults = e.Result
        Environment.Exit(AnalysisResults)
    End Sub
    ''' <summary>
    ''' Converts a whitespace-separated dense matrix file into 1-based "row column value" triplets
    ''' of its nonzero entries. For example, "0 5 0" as the first line gives "1 2 5". Each entry is
    ''' compared with 0 through implicit string-to-number conversion.
    ''' </summary>
    Public Sub read()
        Dim i As Integer = 1
        Dim row As New List(Of Integer)
        Dim column As New List(Of Integer)
        Dim value As New List(Of Double)
        Dim Filename As String = "C:\Users\jdoe\Dropbox\post doc era\PD-3 - application of LPs in trains\(1) Model creator\A.txt"
        Dim objReader As New System.IO.StreamReader(Filename)

        Do While objReader.EndOfStream = False
            ' Spaces and tabs are both separators, and empty entries are removed so that runs of
            ' separators count as one.
            Dim reader As String() = objReader.ReadLine().Split(New [String]() {" ", Chr(9)}, StringSplitOptions.RemoveEmptyEntries)
            Dim j As Integer

            For j = 0 To reader.Count - 1
                If reader(j) <> 0 Then
                    row.Add(i)
                    column.Add(j + 1)
                    value.Add(reader(j))
                End If
            Next j
            i = i + 1
        Loop
        objReader.Dispose()
        FileOpen(1, "C:\Users\jdoe\Dropbox\post doc era\PD-3 - application of LPs in trains\(1) Model creator\Atriplet.txt", OpenMode.Output)
        ' i is reused here as a list index after serving as the row counter.
        For i = 0 To value.Count - 1
            PrintLine(1, row(i) & " " & column(i) & " " & value(i))
        Next
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Runs the fallback model synchronously on the UI thread, with Nothing passed in place of the
    ''' worker. SolverAlgorithm and combineAlgorithms keep the values FemSolver gives them.
    ''' </summary>
    Private Sub Button3_Click_1(sender As Object, e As EventArgs)
        Dim filename As String = appPath + "\model"
        Dim StartDateAndTime As Date = Now
        Dim modelBuilder As FemSolver = New FemSolver(Nothing)

        modelBuilder.addAnalysisUrl(appPath, appPath)
        modelBuilder.input2DNodesAndConstraints(filename + "/nodes.txt", filename + "/constraints.txt")
        modelBuilder.inputMaterials(filename + "/materials.txt")
        modelBuilder.input2DElements(filename + "/elements.txt")
        modelBuilder.input2DLoads(filename + "/loads.txt")
        modelBuilder.inputStages(filename + "/stages.txt")
        modelBuilder.inputWaterStages(filename + "/flowstages.txt")
        AnalysisResults = modelBuilder.RunMultistageAnalysis()
        Dim timespend As Double = Date.Now.Subtract(StartDateAndTime).TotalSeconds
        RichTextBox1.Text = RichTextBox1.Text + vbNewLine + "Elapsed seconds: " + Math.Round(timespend, 3).ToString + "sec ."
    End Sub


    Private Sub Button4_Click_1(sender As Object, e As EventArgs) Handles Button4.Click
        literatureSoilTests()
    End Sub
    ''' <summary>
    ''' Feeds the same three-component strain to two models twice, each time calling
    ''' CalculationSnPlaneStrain, then CalculationDnPlaneStrain, then update. Both models share the
    ''' stress and Spd arrays, so each call overwrites the previous output.
    ''' </summary>
    Public Sub CapModelTest()
        Dim model As New CapModel(0, 40000, 0.35, 10, 30 * Math.PI / 180, 10 * Math.PI / 180, 0)
        Dim modelopt2 As New DruckerPragerOpt(0, 40000, 0.35, 10, 30 * Math.PI / 180, 10 * Math.PI / 180, 0, False, False)
        Dim strain As Double() = {0.0061601434, -0.0035696018, -0.011119482}
        Dim stress(3) As Double
        Dim Spd(2, 2) As Double
        model.CalculationSnPlaneStrain(strain, stress)
        model.CalculationDnPlaneStrain(Spd)
        model.update()
        modelopt2.CalculationSnPlaneStrain(strain, stress)
        modelopt2.CalculationDnPlaneStrain(Spd)
        modelopt2.update()
        model.CalculationSnPlaneStrain(strain, stress)
        model.CalculationDnPlaneStrain(Spd)
        model.update()
        modelopt2.CalculationSnPlaneStrain(strain, stress)
        modelopt2.CalculationDnPlaneStrain(Spd)
        modelopt2.update()
    End Sub
    ''' <summary>
    ''' Times 100000 calls of spec2D on the same 100, 100, 0 input; eigenval holds two values and
    ''' eigenvectors is 4 by 2.
    ''' </summary>
    Public Sub eigenTest()
        Dim model As New MohrCoulombOpt(0, 40000, 0.35, 200000, 30 * Math.PI / 180, 30 * Math.PI / 180, 0)
        Dim eigenval(1) As Double
        Dim eigenvectors(3, 1) As Double
        Dim problemtwo As Boolean
        Dim StartDateAndTime As Date = Now
        For i = 1 To 100000
            model.spec2D(100, 100, 0, eigenval, eigenvectors, problemtwo)
        Next
        Dim timespend As Double = Date.Now.Subtract(StartDateAndTime).TotalSeconds
    End Sub
    ''' <summary>
    ''' Only args(3) is used; the soil test batch reads and runs from it.
    ''' </summary>
    Public Sub RunSoilTest(args() As String)
        Dim SoiltestBatch As New AutoSoiltest
        SoiltestBatch.readAndRun(args(3))
    End Sub
    ''' <summary>
    ''' Runs pushover tests on several models, then a strain-path test on a freshly built
    ''' hardeningSTEPBYSTEP model.
    ''' </summary>
    Public Sub literatureSoilTests()
        Dim TrialOneSoil As New MohrCoulombOpt(0, 20000, 0.35, 10, 30 * Math.PI / 180, 10 * Math.PI / 180, 0)
        Dim TestOne As New SoilTest(TrialOneSoil, -100)
        TestOne.RunPushover(0.001, 60, -0.0001, 0)
        Dim TrialOneSoilTranHard As New hardeningOpt(0, 20000, 60000, 0.65, 100, 0.2, 0.0, 34 * Math.PI / 180, 0.0, 0)
        Dim TranOne As New SoilTest(TrialOneSoilTranHard, -300)
        TranOne.RunPushover(0.0015, 100, -0.0001, 0)
        Dim Super As New hardeningSTEPBYSTEP(0, 30000, 90000, 0.55, 100, 0.25, 0.0, 42 * Math.PI / 180, 16 * Math.PI / 180, 0)
        Dim trialOneSuper As New SoilTest(Super, -100)
        trialOneSuper.RunPushover(0.0001, 1000, -0.0001, 0)


        Dim Supersmall As New hardeningSmallStrain(0, 30000, 90000, 108000, 0.0002, 0.55, 100, 0.25, 0.0, 42 * Math.PI / 180, 16 * Math.PI / 180, 0)
        Dim trialOnesmall As New SoilTest(Supersmall, -100)
        trialOnesmall.RunPushover(0.0001, 1000, -0.0001, 0)
        Dim TrialonesuperSTEP As New SoilTest(New hardeningSTEPBYSTEP(0, 30000, 90000, 0.55, 100, 0.25, 0.0, 42 * Math.PI / 180, 16 * Math.PI / 180, 0), -100)
        Dim StrainList As New List(Of Double)
        ' The strain path is continuous: 30 steps up to 0.004750517, then 10 steps down by
        ' 0.001125806 to 0.003624711. It then takes 30 steps up by 0.003485289 to 0.00711 and 10
        ' steps down by 0.00202846 to 0.00508154, which gives 80 values.
        For i = 1 To 30
            StrainList.Add(i / 30 * 0.004750517)
        Next
        For i = 1 To 10
            StrainList.Add(0.004750517 - i / 10 * 0.001125806)
        Next
        For i = 1 To 30
            StrainList.Add(0.003624711 + i / 30 * 0.003485289)
        Next
        For i = 1 To 10
            StrainList.Add(0.00711 - i / 10 * 0.00202846)
        Next
        ' Negates every value of the path before the test runs.
        For i = 0 To StrainList.Count - 1
            StrainList(i) = -StrainList(i)
        Next
        TrialonesuperSTEP.RunOedometryTest(StrainList)
        Dim Testrock As New HoekBrown(0, 26711.2, 0.3, 0.5, 0.1, 4.715, 25, 10 * Math.PI / 180, 0)
        Dim testrocks As New SoilTest(Testrock, -2)
        testrocks.RunPushover(0.00002, 100, -0.0001, 0)
    End Sub


    ''' <summary>
    ''' Builds the same fallback model as DoWork, but opens the Diagnostic dialog on it instead of
    ''' running the analysis.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim filename As String = appPath + "\model"
        Dim modelBuilder As FemSolver = New FemSolver(BackgroundWorker1)

        modelBuilder.SolverAlgorithm = 2
        modelBuilder.combineAlgorithms = True


        modelBuilder.addAnalysisUrl(appPath, appPath)
        modelBuilder.input2DNodesAndConstraints(filename + "/nodes.txt", filename + "/constraints.txt")
        modelBuilder.inputMaterials(filename + "/materials.txt")
        modelBuilder.input2DElements(filename + "/elements.txt")
        modelBuilder.input2DLoads(filename + "/loads.txt")
        modelBuilder.inputStages(filename + "/stages.txt")
        modelBuilder.inputWaterStages(filename + "/flowstages.txt")

        Dim modelDiagnostic As Diagnostic = New Diagnostic(modelBuilder)
        modelDiagnostic.ShowDialog()

    End Sub
End Class
