Imports System.Drawing
Imports System.Xml
Imports VALRANO.MOD_DesignSectionClass

Public Class ReportTests

    ' Job: the calculation report of a design section. The active-pressure routine of a soil
    ' spring writes its equation rows while it calculates, the soil code's factor table is added
    ' by the program's Generate*Table routine, and the report is saved and read back. The rows
    ' hold the calculation's own numbers: Ka = 0.33, sigma'v = 100, c = 10 give
    ' sigma_a = 0.33 * 100 - 2 * 10 * sqrt(0.33) = 21.511.
    <Fact>
    Public Sub CalculationReportHoldsTheCalculatedNumbers()
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 2)
        Dim SPR As New ModMain.SoilSpring
        SPR.IsActive = {True} : SPR.SoilType = {0} : SPR.InitialUndrained = {False}
        SPR.c = {10.0} : SPR.Sa = {0.0} : SPR.Sp = {0.0} : SPR.So = {0.0} : SPR.Sv = {0.0} : SPR.R = {0.0}
        Dim ST As New MOD_StageClass.Stage
        Dim Report As New MOD_XmlResults.MyXML_Result
        MOD_DeepCalculator.SoilSpringPressuresKa(0, SPR, 100.0, ST, 0.0, True, Report, 0.33, True, 100.0, MyI)

        Dim Expected As Double = 0.33 * 100 - 2 * 10 * Math.Sqrt(0.33)
        Assert.Equal(Expected, SPR.Sa(0), 9)
        Assert.Contains(Report.MyRow, Function(r) r.Contains(CStr(Math.Round(Expected, 3))))
        Assert.Contains(Report.MyRow, Function(r) r.Contains("0.33"))

        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.SoilCodes)
        Dim Code = MOD_SoilCodes.SoilCodes(0)
        Dim Table(,) As String = Nothing
        MOD_SoilCodes.GenerateSoilCodeCaseTableVertical(Table, Code.S(0), True, Code.Name, True, True, True, True, False)
        Dim nRows As Integer = Report.MyRow.Count
        MOD_SoilCodes.GenerateSoilCode_toXML(Code, 0, Report)
        ' a caption, then one report row for each table row, label and value side by side
        Assert.Equal(nRows + 1 + Table.GetLength(1), Report.MyRow.Count)
        Dim nNumbers As Integer = 0
        For r As Integer = 0 To Table.GetUpperBound(1)
            If Not IsNumeric(Table(1, r)) Then Continue For
            Assert.Contains(" | " & Table(1, r), Report.MyRow(nRows + 1 + r))
            nNumbers += 1
        Next
        Assert.True(nNumbers > 3)

        Dim sb As New System.Text.StringBuilder
        Using w = XmlWriter.Create(sb)
            w.WriteStartElement("Stage")
            MOD_XmlResults.MyXML_Result.WriteXMLArray(w, {Report}, "Array", "MyXML")
            w.WriteEndElement()
        End Using
        Dim Doc As New XmlDocument
        Doc.LoadXml(sb.ToString)
        Dim Back() As MOD_XmlResults.MyXML_Result = Nothing
        MOD_XmlResults.MyXML_Result.ReadXMLArray(Doc.DocumentElement.FirstChild.ChildNodes, Back)
        Assert.Single(Back)
        Assert.Equal(Report.MyRow.Count, Back(0).MyRow.Count)
        Assert.Contains(Back(0).MyRow, Function(r) r.Contains(CStr(Math.Round(Expected, 3))))
    End Sub

    ' Job: a result graph. The pile moment diagram is drawn by the program's routine with the
    ' moment series' settings onto a bitmap: a vertical pile at x = 0 from z = 0 to -10 with
    ' M = 50 sin(pi z / -10), 20 pixels a unit, 1 pixel a kN-m. The diagram fills the side the
    ' moments are drawn on and leaves the other side blank.
    <Fact>
    Public Sub PileMomentDiagramIsDrawnToABitmap()
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 2)
        Dim W As New StressPoint
        Dim n As Integer = 20
        ReDim W.X(n), W.Z(n), W.PYpileRES(n)
        For i As Integer = 0 To n
            W.X(i) = 0
            W.Z(i) = -10.0 * i / n
            W.PYpileRES(i).MTOP = 50 * Math.Sin(Math.PI * i / n)
            W.PYpileRES(i).MBOT = W.PYpileRES(i).MTOP
        Next
        Dim G As New MODgraphs.GraphSetting With {.Xmin = -5, .Xmax = 5, .Ymin = -11, .Ymax = 1, .ScaleX = 20, .ScaleY = 20}
        Using Bmp As New Bitmap(200, 260), gr As Graphics = Graphics.FromImage(Bmp)
            gr.Clear(Color.White)
            Dim Brush As SolidBrush = MOD_DrawDeepEX2D.DrawResultsSettings(8).MyFillBrush
            MOD_DrawHelicalPileResults.DrawHelicalPileResults.Draw_Pile_Moments(gr, 0, W, G, 1.0, 0, 0, Brush, 0.0, MyI)
            Bmp.Save(IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_pile_moments.png"), Imaging.ImageFormat.Png)

            ' z = -3 lies at y = (1 + 3) 20 = 80, the pile axis at x = 100, M(-3) = 40.5. The diagram
            ' lies across the pile at FindAnglefromX(tip, head) + 90 degrees: the angle of the tip seen
            ' from the head (270) turned to 360, so the negated moments go to +x (the test first
            ' asserted -x, from an angle of the head seen from the tip that the callers don't use).
            Dim Inside As Color = Bmp.GetPixel(120, 80), Outside As Color = Bmp.GetPixel(80, 80)
            Dim White As Integer = Color.White.ToArgb
            Assert.NotEqual(White, Inside.ToArgb)
            Assert.True(Inside.R > Inside.G + 20)      ' the moment series is red
            Assert.Equal(White, Outside.ToArgb)
            Assert.Equal(White, Bmp.GetPixel(160, 80).ToArgb)   ' beyond the diagram
            Assert.NotEqual(White, Bmp.GetPixel(100, 160).ToArgb)   ' the diagram's edge on the pile axis
        End Using
    End Sub

    ' Job: text commands. Commands typed as text are read into voice-command results and applied
    ' through HandleVoiceCommandResult: a tieback is added at elevation 90 and the left ground of
    ' the stage is lowered by 2.5.
    <Fact>
    Public Sub TextCommandsEditTheDesignSection()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS As DesignSection = WizardSection(P3)
        Dim MyN As Integer = DS.GetNumberOfStages()
        Dim nSup As Integer = DS.Supports.Count
        Dim Before As Double() = DS.Staging(0).S(MyN).SurfaceL.Select(Function(p) p.Y).ToArray

        Dim Commands As New List(Of MOD_DeepSpeech.MyVoiceCommandActionResult) From {
            New MOD_DeepSpeech.MyVoiceCommandActionResult("add tieback at elevation 90"),
            New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate left 2.5")}
        Dim DSindex As Integer = 0
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, Commands, P3.DesignSections, DSindex, MyN, False)

        Assert.Equal(nSup + 1, DS.Supports.Count)
        Assert.Contains(DS.Supports, Function(s) Math.Abs(s.Z - 90.0) < 0.000001)
        Dim After As Double() = DS.Staging(0).S(MyN).SurfaceL.Select(Function(p) p.Y).ToArray
        Assert.Equal(Before.Length, After.Length)
        For i As Integer = 0 To Before.Length - 1
            Assert.Equal(Before(i) - 2.5, After(i), 6)
        Next
    End Sub

    ' One sand, boring 1 of it from elevation 100, named tieback and strut sections (the wizard
    ' lists them by name), and a section built by the wizard without its dialog: ground at 100,
    ' dig to 88, water at 95, tiebacks at 97 and 93, 6 of embedment.
    Private Shared Function WizardSection(ByRef P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
        P3 = TestProjects.WizardProject()
        Return P3.DesignSections(0)
    End Function

    ' Job: Report... with the default options. Down and Add with nothing selected do nothing; the
    ' first section moved down and the graph's printing turned off, then Cancel, leave the
    ' project's options as they were.
    <Fact>
    Public Sub ReportOptionsCancelLeavesTheProjectsOptions()
        Dim P3 = TestProjects.SandProject()
        Dim R As MODgraphs.PrintReport = ModMain.MyReports(0)
        Dim Sections = R.Sections.ToArray
        Try
            FormTests.OnDialog(Of ReportForm)(Sub(F)
                                                  F.BTN_Down.PerformClick()
                                                  F.BTN_ADD.PerformClick()
                                                  F.LST_PrintSections.SelectedIndex = 0
                                                  F.BTN_Down.PerformClick()
                                                  F.CHK_PrintGraph.Checked = False
                                                  F.BTNcancel.PerformClick()
                                              End Sub, Sub()
                                                           Dim F As New ReportForm(0)
                                                       End Sub)
            Assert.Equal(Sections, ModMain.MyReports(0).Sections)
            Assert.True(ModMain.MyReports(0).printGraph(0))
        Finally
            ModMain.MyReports(0).Sections = Sections
            ModMain.MyReports(0).printGraph(0) = True
        End Try
    End Sub

End Class
