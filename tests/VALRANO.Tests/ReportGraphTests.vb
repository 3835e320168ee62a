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
        Assert.Contains("<img src=""" & Net.WebUtility.HtmlEncode(F) & """>", Html)
        Using S As IO.Stream = IO.File.OpenRead(IO.Path.Combine(XMLcalcDirectory(), F)), B As New Bitmap(S)
            Dim Drawn As Integer = 0
            For x As Integer = 0 To B.Width - 1 Step 4
                For y As Integer = 0 To B.Height - 1 Step 4
                    If B.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then Drawn += 1
                Next
            Next
            Assert.True(Drawn > 100, "the stage graph is blank")
        End Using
    End Sub

End Class
