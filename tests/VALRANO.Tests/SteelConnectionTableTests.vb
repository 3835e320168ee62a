Public Class SteelConnectionTableTests

    ' Job: the steel connections in the report (Report... with "Support stress checks"). A
    ' connection with two strut welds, 10.123 and 8.5 in long, gets its weld table: a header row and
    ' one row per weld, numbered from 1 in the order of the welds, lengths rounded to RoundDX (2
    ' decimals in US units).
    <Fact>
    Public Sub ReportHasTheWeldTableOfEachConnection()
        Dim P3 = TestProjects.SandProject(1)
        Dim CI As New MOD_SteelConnectionInstance.SteelConnectionInstance With {.NAME = "C1"}
        CI.StrutWelds.Add(New MOD_SteelConnectionData.Weld With {.L = 10.123, .SideIndex = MOD_SteelConnectionInstance.enum_Connector_Pos.TfTop})
        CI.StrutWelds.Add(New MOD_SteelConnectionData.Weld With {.L = 8.5, .SideIndex = MOD_SteelConnectionInstance.enum_Connector_Pos.TfBottom})
        P3.SteelConnections.Add(CI)

        Dim REP As PrintReport = ModMain.MyReports(0)
        REP.Sections = {14}
        Dim Report = MOD_Reports.BuildReport(REP, 0, P3)
        Dim Text As String = FRM_XMLcalcReview.WriteHtml(Report, IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_report_test"), "welds.html")
        Dim Lines() As String = Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim At As Integer = Array.IndexOf(Lines, "Table: Strut welds of connection C1")
        Assert.True(At >= 0)
        Assert.Equal("Weld Number | Length (in) | Location", Lines(At + 1))
        Assert.StartsWith("1 | 10.12 | ", Lines(At + 2))
        Assert.StartsWith("2 | 8.5 | ", Lines(At + 3))
    End Sub

End Class
