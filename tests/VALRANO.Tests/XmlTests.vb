Imports System.Xml
Imports VALRANO

Public Class XmlTests

    ' Job: saving and reopening a project (File > Save, File > Open: ModMain.SaveProjectFile,
    ' OpenProjectFile). A section built by the wizard (sand, a tieback at 98, dig to 96, water at
    ' 94, inside the demo limits) with a 10 kPa strip surcharge behind the wall is saved, opened
    ' again and analysed: moments, deflections and support forces in every stage are those of the
    ' project before saving.
    <Fact>
    Public Sub SavedAndReopenedProjectGivesTheSameAnalysis()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim One As Integer = 1
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewSurfaceSurcharge(P3.DesignSections(0).Surcharges, -20.0, 100.0, -2.0, 100.0, 10.0, 0.0, P3.DesignSections(0), One)
        Dim F As String = IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_XmlTests.xml")
        ModMain.SaveProjectFile(P3, F)
        Dim P2 = ModMain.OpenProjectFile(F)
        IO.File.Delete(F)

        Dim Log As New TextBox With {.Multiline = True}
        Dim R(1) As MOD_WallTemplate.WallResults, SP(1) As MOD_Supports.Support
        For k As Integer = 0 To 1
            Dim P = If(k = 0, P3, P2)
            MOD_3D_Project.Project3D = P
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P, Nothing, P.DesignSections(0), Log, Log, 0, Nothing, 0, Nothing, True, False)
            R(k) = P.DesignSections(0).Staging(0).Wres
            SP(k) = P.DesignSections(0).Supports(0)
        Next
        Dim NS As Integer = P3.DesignSections(0).GetNumberOfStages()
        Assert.True(NS >= 3)
        Assert.Equal(NS, P2.DesignSections(0).GetNumberOfStages())
        Assert.Equal(P3.DesignSections(0).Surcharges.Count, P2.DesignSections(0).Surcharges.Count)
        Assert.Equal(R(0).Nd, R(1).Nd)
        For n As Integer = 1 To NS
            Assert.Equal(SP(0).IsActive(n), SP(1).IsActive(n))
            Assert.Equal(CDbl(SP(0).Fx(n)), CDbl(SP(1).Fx(n)), 9)
            For i As Integer = 0 To R(0).Nd
                Assert.Equal(R(0).M(i, n), R(1).M(i, n), 9)
                Assert.Equal(R(0).dx(i, n), R(1).dx(i, n), 9)
            Next
        Next
        Assert.True(Math.Abs(CDbl(SP(0).Fx(NS))) > 1.0)
    End Sub

    ' Job: File > Merge design sections from project (Project3D_Deep.MergeOtherProject2D). A
    ' saved wizard project is opened, a clay added, and the same file with its sand at phi 28
    ' merged in: the wall section (the same) is shared, the clay stays, the other sand is added as
    ' a new soil, and the merged section, analysed in the merged project, gives the support forces
    ' and moments it gives in its own project.
    <Fact>
    Public Sub MergedSectionKeepsItsSoilAndAnalysis()
        Dim P0 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        MOD_Wales.SetDefaultWales(P0.WaleSections, P0)
        Dim F As String = IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_XmlTests_merge.xml")
        ModMain.SaveProjectFile(P0, F)
        Dim P3 = ModMain.OpenProjectFile(F)
        Dim P2 = ModMain.OpenProjectFile(F)
        P2.Soils(1).FR = 28
        ModMain.SaveProjectFile(P2, F)
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Clay", .FR = 0, .C = 40}
        MOD_3D_Project.Project3D = P3
        P3.MergeOtherProject2D(ModMain.OpenProjectFile(F))
        IO.File.Delete(F)

        Assert.Equal(2, P3.DesignSections.Length)
        Assert.Single(P3.WallSections)
        Assert.Equal({"Sand", "Clay", "Sand"}, {P3.Soils(1).Name, P3.Soils(2).Name, P3.Soils(3).Name})
        Assert.Equal(28.0, P3.Soils(3).FR)
        Dim Log As New TextBox With {.Multiline = True}
        Dim R(1) As MOD_WallTemplate.WallResults, SP(1) As MOD_Supports.Support
        For k As Integer = 0 To 1
            Dim P = If(k = 0, P2, P3)
            MOD_3D_Project.Project3D = P
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P, Nothing, P.DesignSections(k), Log, Log, k, Nothing, 0, Nothing, True, False)
            R(k) = P.DesignSections(k).Staging(0).Wres
            SP(k) = P.DesignSections(k).Supports(0)
        Next
        For n As Integer = 1 To P2.DesignSections(0).GetNumberOfStages()
            Assert.Equal(CDbl(SP(0).Fx(n)), CDbl(SP(1).Fx(n)), 9)
            For i As Integer = 0 To R(0).Nd
                Assert.Equal(R(0).M(i, n), R(1).M(i, n), 9)
            Next
        Next
    End Sub

    ' An array that was never set is saved empty and reads back as no array, as before saving.
    <Fact>
    Public Sub UnsetArraysReadBackAsNothing()
        Dim P As New MOD_Perimeters3D.Perimeter3D With {.Name = "Empty"}
        Dim sb As New Text.StringBuilder
        Using w = XmlWriter.Create(sb)
            MOD_Perimeters3D.Perimeter3D.WritePerimeter3Dtoxml(w, "Perimeter3d", "0", P)
        End Using
        Dim doc As New XmlDocument
        doc.LoadXml(sb.ToString)
        Dim P2 As New MOD_Perimeters3D.Perimeter3D With {.N1 = {9}, .OFF = {9.0}, .IsVAR = {True}}
        MOD_Perimeters3D.Perimeter3D.ReadPerimeter3Dxml(doc.DocumentElement.ChildNodes, P2)
        Assert.Null(P2.N1) : Assert.Null(P2.OFF) : Assert.Null(P2.IsVAR)
        Assert.Equal("Empty", P2.Name)
    End Sub

    ' Job: saving the soil codes (a code case in the project file and the code library). A case that
    ' asks a toe safety factor of 1.5 for a cantilever (FS_toe_Cantilever) and 1.4 on its length
    ' (FS_toe_Cantilever_L) reads back with both.
    <Fact>
    Public Sub SoilCodeCaseKeepsBothCantileverToeRequirements()
        Dim S As New MOD_SoilCodes.SoilCodeCase
        S.FSrecommend.FS_toe_Cantilever = New MOD_SoilCodes.FS_option With {.IsAvailable = True, .FSval = 1.5}
        S.FSrecommend.FS_toe_Cantilever_L = New MOD_SoilCodes.FS_option With {.IsAvailable = True, .FSval = 1.4}
        Dim sb As New Text.StringBuilder
        Using w = XmlWriter.Create(sb)
            MOD_SoilCodes.WriteSoilCodeCaseToXML(w, S, "0")
        End Using
        Dim doc As New XmlDocument
        doc.LoadXml(sb.ToString)
        Dim S2 As New MOD_SoilCodes.SoilCodeCase
        MOD_SoilCodes.ReadSoilCodeCaseXML(doc.DocumentElement, S2)
        Assert.Equal(1.5, S2.FSrecommend.FS_toe_Cantilever.FSval)
        Assert.Equal(1.4, S2.FSrecommend.FS_toe_Cantilever_L.FSval)
    End Sub

    ' Job: File > Save and File > Open of a section whose stage uses several soil codes: the codes
    ' chosen for the stage and those included in its results come back as they were saved.
    <Fact>
    Public Sub ReopenedStageKeepsItsCodesAndIncludedCodes()
        Dim P3 = TestProjects.SandProject()
        Dim ST = P3.DesignSections(0).Staging(0).S(0)
        ST.UseMultipleCodes = True
        ST.Mult_Codes = {True, True, False}
        ST.Mult_CodesIsIncluded = {False, True, True}
        Dim F As String = IO.Path.Combine(IO.Path.GetTempPath(), "VALRANO_XmlTests_codes.xml")
        ModMain.SaveProjectFile(P3, F)
        Dim P2 = ModMain.OpenProjectFile(F)
        IO.File.Delete(F)
        Dim S2 = P2.DesignSections(0).Staging(0).S(0)
        Assert.Equal({True, True, False}, S2.Mult_Codes)
        Assert.Equal({False, True, True}, S2.Mult_CodesIsIncluded)
    End Sub

    ' Job: File > Merge design sections from project, where the wall section that is the same as
    ' the merged project's is this project's second one: the merged section uses it and no copy of
    ' it is added.
    <Fact>
    Public Sub MergedSectionSharesTheSameWallSectionAtALaterIndex()
        Dim P = TestProjects.SandProject()
        MOD_Wales.SetDefaultWales(P.WaleSections, P)
        Dim P3 = TestProjects.SandProject()
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        P3.WallSections = {New MOD_Walls.Wall With {.Name = "Other wall"}, P3.WallSections(0)}
        P3.MergeOtherProject2D(P)
        Assert.Equal(2, P3.WallSections.Length)
        Assert.Equal(1, P3.DesignSections(1).Staging(0).MyWall.MyWallIndex)
    End Sub

    ' Job: a strip surcharge written to the project file under a culture with decimal commas
    ' (de-DE) and read back under one with decimal points: its ends (-20.5 to -2.5) and its
    ' pressure (10.5) come back as they were.
    <Fact>
    Public Sub StripSurchargeSavedUnderADecimalCommaCultureReadsBack()
        Dim P3 = TestProjects.SandProject()
        Dim One As Integer = 1
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewSurfaceSurcharge(P3.DesignSections(0).Surcharges, -20.5, 100.0, -2.5, 100.0, 10.5, 0.0, P3.DesignSections(0), One)
        Dim sb As New Text.StringBuilder
        Dim C = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Using w = XmlWriter.Create(sb)
                MOD_StripSurcharges.Surcharge.WriteXMLlist(w, "Surcharges", P3.DesignSections(0).Surcharges)
            End Using
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim doc As New XmlDocument
            doc.LoadXml(sb.ToString)
            Dim L As New List(Of MOD_StripSurcharges.Surcharge)
            MOD_StripSurcharges.Surcharge.ReadXMLlist(doc.DocumentElement.ChildNodes, L)
            Assert.Equal({-20.5, -2.5}, L(0).X)
            Assert.Equal(10.5, L(0).qZ(0, 0))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = C
        End Try
    End Sub

End Class
