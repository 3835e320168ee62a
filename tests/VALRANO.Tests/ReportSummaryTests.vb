Imports VALRANO.MOD_DesignSectionClass

Public Class ReportSummaryTests

    ' Job: Report... → Print Report. The quick summary of each stage gives the analysis's own largest
    ' wall shear (the window's "shear max / min", over both ends of each wall element): below the
    ' tieback the shear jumps by the support force, so the element starts alone miss it.
    <Fact>
    Public Sub ReportSummaryGivesTheAnalysisLargestShear()
        Dim P3 As MOD_3D_Project.Project3D_Deep = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

        Dim Text As String = FRM_XMLcalcReview.WriteHtml(MOD_Reports.BuildReport(ModMain.MyReports(0), 0, P3),
                                                         IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_reportsummary"), MOD_Reports.ReportFileName(DS))
        Dim Lines() As String = Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim R = DS.Staging(0).Wres, n As Integer = DS.GetNumberOfStages()
        Dim V As Double = If(-R.VminST(n) > R.VmaxST(n), R.VminST(n), R.VmaxST(n))
        Assert.Contains(Lines, Function(L) L.StartsWith(DS.Staging(0).S(n).Name & " | ") AndAlso L.Split("|"c).Length = 5 AndAlso
                                           L.Split("|"c)(2).Trim() = CStr(Math.Round(V, P3.GeneralInfo.RoundF)))
    End Sub

End Class
