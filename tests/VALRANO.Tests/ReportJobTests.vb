Imports VALRANO.MOD_DesignSectionClass

Public Class ReportJobTests

    ' Job: Report... → Print Report. The wizard's tieback section (ground at 100, tieback at 98,
    ' dig to 96) is analysed, and the report that the default options select is built from it and
    ' written as an HTML page: it holds the section's input (soil and tieback tables), each dug
    ' stage's wall results with the analysis's own largest moment, the tieback force of the last
    ' stage, and no message number without its text.
    <Fact>
    Public Sub DefaultReportOfAnAnalysedSectionHoldsItsInputAndResults()
        Dim P3 As MOD_3D_Project.Project3D_Deep = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

        Dim Report As MOD_XmlResults.MyXML_Result = MOD_Reports.BuildReport(ModMain.MyReports(0), 0, P3)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_report_test")
        Dim Text As String = FRM_XMLcalcReview.WriteHtml(Report, Folder, MOD_Reports.ReportFileName(DS))
        Dim Html As String = IO.File.ReadAllText(IO.Path.Combine(Folder, MOD_Reports.ReportFileName(DS)))

        Dim Lines() As String = Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim MyI = P3.GeneralInfo, R = DS.Staging(0).Wres, SP As MOD_Supports.Support = DS.Supports(0)
        Assert.Contains("Sand | 20 | 19 | 32 | 0 | 0", Lines)
        Assert.Contains("0 | " & P3.Tiebacks(SP.Index).Name & " | 0.5 | 98 | 20 | 3", Lines)
        For n As Integer = 1 To DS.GetNumberOfStages()
            Dim iMax As Integer = 0
            For i As Integer = 0 To R.Nd
                If Math.Abs(R.M(i, n)) > Math.Abs(R.M(iMax, n)) Then iMax = i
            Next
            Assert.Contains("Maximum moment " & Math.Round(-R.M(iMax, n), MyI.RoundM) & " ", Text)
        Next
        Dim Last As Integer = DS.GetNumberOfStages()
        Assert.Contains(Lines, Function(L) L.StartsWith("0: ") AndAlso L.EndsWith(" | " & Math.Round(SP.Fx(Last), MyI.RoundF)))
        Assert.DoesNotContain("Message ", Text)
        Assert.Contains("<p>", Html)
    End Sub

End Class
