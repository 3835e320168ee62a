Imports VALRANO.MOD_DesignSectionClass

Public Class ReportGraphTests

    ' Job: Report... → Print Report with a graph to print. The wizard's tieback section is analysed;
    ' the report's "Stage graphs" section draws each stage with the graph's moment diagram (the
    ' section drawing of the main window) to a PNG beside the report, and the report shows it.
    <Fact>
    Public Sub StageGraphIsDrawnBesideTheReport()
        Dim P3 As MOD_3D_Project.Project3D_Deep = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

        Dim REP As New PrintReport With {.Sections = {12}, .printGraph = {True}, .nSTEP = 2}
        REP.graph = {New PrintReport.ReportGraph With {.Line1 = "Moments", .Line2 = "", .IncludedGR = {4}}}
        Dim Report As MOD_XmlResults.MyXML_Result = MOD_Reports.BuildReport(REP, 0, P3)
        FRM_XMLcalcReview.WriteHtml(Report, XMLcalcDirectory(), MOD_Reports.ReportFileName(DS))
        Dim Html As String = IO.File.ReadAllText(IO.Path.Combine(XMLcalcDirectory(), MOD_Reports.ReportFileName(DS)))

        Dim F As String = IO.Path.GetFileNameWithoutExtension(MOD_Reports.ReportFileName(DS)) & " stage " & DS.GetNumberOfStages() & " graph 1.png"
        Assert.True(ShownAndDrawn(Html, F, 4) > 100, "the stage graph is blank")
    End Sub

    ' Job: Monte Carlo analysis, then Report... → Print Report with "Statistical Results All Stages"
    ' (behind the demo gate: the licensed copy here). The sand's friction angle varies; the wizard's
    ' tieback section analysed with five sampled passes gets its statistical summary, all stages and
    ' then each stage, drawn to PNG files beside the report, and the report shows them.
    <Fact>
    Public Sub MonteCarloSummaryIsDrawnBesideTheReport()
        Dim Was As Boolean = ModMain.VersionDemo
        ModMain.VersionDemo = False
        Try
            Dim Sand As New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19, .UseInVariation = True, .VAR_FR = True, .STD_Fr = 2, .LIMmD_Fr = 2, .LIMmU_Fr = 2}
            Dim P3 As MOD_3D_Project.Project3D_Deep = TestProjects.SandProject(Sand:=Sand)
            Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
            Dim DS As DesignSection = P3.DesignSections(0)
            DS.STAT_Use = True
            DS.STAT_nITER = 5
            Dim Log As New TextBox With {.Multiline = True}
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

            Dim Report As MOD_XmlResults.MyXML_Result = MOD_Reports.BuildReport(New PrintReport With {.Sections = {32}}, 0, P3)
            FRM_XMLcalcReview.WriteHtml(Report, XMLcalcDirectory(), MOD_Reports.ReportFileName(DS))
            Dim Html As String = IO.File.ReadAllText(IO.Path.Combine(XMLcalcDirectory(), MOD_Reports.ReportFileName(DS)))
            For Each Name As String In {" statistics left wall.png", " statistics left wall stage " & DS.GetNumberOfStages() & ".png"}
                Dim F As String = IO.Path.GetFileNameWithoutExtension(MOD_Reports.ReportFileName(DS)) & Name
                Assert.True(ShownAndDrawn(Html, F, 2) > 500, F & " is blank")
            Next
        Finally
            ModMain.VersionDemo = Was
        End Try
    End Sub

    ' The report page shows image F (beside it in the calculation folder): its pixels that are not white, one in Step x Step.
    Private Shared Function ShownAndDrawn(ByVal Html As String, ByVal F As String, ByVal [Step] As Integer) As Integer
        Assert.Contains("<img src=""" & Net.WebUtility.HtmlEncode(F) & """>", Html)
        Dim Drawn As Integer = 0
        Using S As IO.Stream = IO.File.OpenRead(IO.Path.Combine(XMLcalcDirectory(), F)), B As New Bitmap(S)
            For x As Integer = 0 To B.Width - 1 Step [Step]
                For y As Integer = 0 To B.Height - 1 Step [Step]
                    If B.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then Drawn += 1
                Next
            Next
        End Using
        Return Drawn
    End Function

End Class
