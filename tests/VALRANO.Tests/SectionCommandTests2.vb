Imports VALRANO.MOD_DesignSectionClass

' Issue 29, the rest: abutment piles under a gravity wall and the geogrid catalogue.
Public Class SectionCommandTests2

    Private Shared Sub Command(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Text As String)
        ModMain.RunInSilentMode = True
        Try
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(Text), P3.DesignSections, 0, 0, False)
        Finally
            ModMain.RunInSilentMode = False
        End Try
    End Sub

    ' Job: piles under a gravity wall (abutment), added by text command; the section's analysis
    ' runs the push-over of the piles before the stages and their group analysis after them (the
    ' demo copy refuses a gravity wall with piles before it gets there: CheckABT).
    <Fact>
    Public Sub AbutmentPilesAddedByCommandGetTheirCapacity()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 97.0, 94.0, New List(Of Double), 2.5, 1.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        Dim W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        W.UseRT_Wall = True
        W.BaseDeltaPercent = 66
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal
        R.H = 4.0 : R.B = 2.0 : R.Th = 4.0 : R.Ts = 2.0 : R.Tt = 4.0
        R.UseKey = False : R.UseBackSlope = False : R.UseFrontSlope = False
        MOD_RT_WALL.Set_RT_WallPath(R, W, DS.ProjectInfo, P3)
        MOD_RT_WALL.Redim_RT_Wall_Param(R, DS.GetNumberOfStages, True)
        Command(P3, "add abutment pile 0.5 12")
        Command(P3, "add abutment pile 1.5 12")
        Assert.Equal(2, R.Piles.Count)
        Assert.Equal(W.X + 1.5, R.Piles(1).Pile.X, 6)
        ' as the section's analysis runs them, before and after its stages (the wall's soil first)
        Dim Code As MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Reset_SoilCode(Code)
        DS.Return_TempUserCode(0, DS.Return_CurrentUserSoilCode(), Code)
        Dim n As Integer = DS.GetNumberOfStages
        For j As Integer = 0 To n
            MOD_RT_WALL.Place_RT_Wal_SoilP(j, P3.Borings(DS.BoringIndex), DS.Staging(0).S(j), W, R, P3.Soils, Code, DS.ProjectInfo.UnitSystem, DS, False, P3)
            MOD_RT_WALL.Calculate_RT_WallStress(R, W, j, DS.Staging(0).S(j), -1, P3.Borings(DS.BoringIndex), DS.Water(0, j), DS.ProjectInfo.UnitSystem, P3.Soils, DS, 0, Code, 0, False, 1.0,
                                                MOD_Concrete.ConcreteCodes(0), False, 0, -1, DS.Staging(0).Wres, Nothing, P3)
        Next
        MOD_DeepCalculator.DeepCalculator.PreanalyzeAbutmentPiles(DS, 0, P3.Soils, P3)
        Assert.NotNull(R.MyResults.PYresp)
        MOD_DeepCalculator.DeepCalculator.AnalysisAbutmentPiles(DS, 0, P3.Soils, 0, P3)
        Assert.True(R.MyResults.PileRES(0).PultGEO(n) > 0)
        Assert.Contains(vbNewLine & "P2" & vbTab, FormMainNew.AbutmentPileTable(DS))
    End Sub

    ' Job: Geogrids > Import from database. The catalogue shipped in TXTdata lists generic geogrids;
    ' the one picked comes back to the geogrid screen, in the project's units (kN/m in SI, kip/ft in US).
    <Fact>
    Public Sub GeogridCatalogueGivesThePickedProduct()
        Dim P3 = TestProjects.SandProject()
        Dim G As New MOD_Geogrids.GeoGrid
        Dim F As FRM_GeogridData = Nothing
        FormTests.OnDialog(Of FRM_GeogridData)(Sub(Fm)
                                                  Fm.CBX_Catalogue.SelectedItem = "Generic uniaxial HDPE 60"
                                                  Fm.BTN_OK.PerformClick()
                                              End Sub, Sub() F = New FRM_GeogridData)
        Assert.True(F.PassValues)
        F.PassToGeotextile(G)
        Assert.Equal("Generic uniaxial HDPE 60", G.Name)
        Assert.True(G.Is_Unixial)
        Assert.Equal(If(P3.GeneralInfo.UnitSystem = 2, 60.0, 4.11), G.ULS, 2)
        Assert.Equal(4.11, FRM_GeogridData.ReadCatalogue(ModMain.ParentDirectory & "TXTdata\GeogridCatalogue.csv", 1)(1).ULS, 2)
    End Sub

    ' Job: an MSE wall in the section view. The drawing engine draws none; the window's Paint
    ' handler draws its blocks (DrawMSEWalls) at the wall's face, X -15 from EL 96 to 100.
    <Fact>
    Public Sub MseWallIsDrawnInTheSectionView()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        Command(P3, "add mse wall 100 96 -15")
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Main.ShowSection()
            Dim Shot = Function() As Bitmap
                           Dim B As New Bitmap(Main.PIC_Section.Width, Main.PIC_Section.Height)
                           Main.PIC_Section.DrawToBitmap(B, New Rectangle(0, 0, B.Width, B.Height))
                           Return B
                       End Function
            Dim Shown As Bitmap = Shot()
            Dim M = DS.MSEwalls
            DS.MSEwalls = Nothing
            Dim Without As Bitmap = Shot()
            DS.MSEwalls = M
            Dim T = Main.SectionUI.draw_transform, Xw As Double = -15 * T.scale + T.dx
            Dim Near As Integer = 0, Far As Integer = 0
            For x As Integer = 0 To Shown.Width - 1
                For y As Integer = 0 To Shown.Height - 1
                    If Shown.GetPixel(x, y) = Without.GetPixel(x, y) Then Continue For
                    If Math.Abs(x - Xw) < 40 Then Near += 1 Else Far += 1
                Next
            Next
            Assert.True(Near > 20, Near & " near, " & Far & " far")
            Assert.Equal(0, Far)
        End Sub)
    End Sub

    ' Job: a footing's load on the wall by the WMATA methods (the section's surcharge option 6, as
    ' line loads and strips take it): the part of the footing in the wall's influence zone goes on
    ' the wall as the WMATA point-load pressure, not as the elastic one.
    <Fact>
    Public Sub FootingLoadOnTheWallByTheWmataMethods()
        Dim P3 = TestProjects.SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Dim F As New MOD_Footings.Footing
        F.SetDefault(-2, 99.5, 0, 0, Nothing, 2, Nothing, DS.GetNumberOfStages, P3)
        F.P = Enumerable.Repeat(400.0, DS.GetNumberOfStages + 1).ToArray
        Dim n As Integer = DS.GetNumberOfStages, W = DS.Staging(0).Wres
        Dim Code As MOD_SoilCodes.General_SoilCode
        MOD_SoilCodes.Reset_SoilCode(Code)
        Dim Total = Function(Opt As Integer) As Double
                        DS.OptUseDistributionSurchargeApproachLEM = Opt
                        For i As Integer = 0 To W.Nd : W.QpresI(i, n) = 0 : Next
                        MOD_Footings.Calculate_FootingStressesOnWall(New List(Of MOD_Footings.Footing) From {F}, W, DS.Staging(0).S(n), n, DS, Code, 0, "", -1, False, 1.0, 0, P3.Soils, DS.Staging(0).MyWall, True, Nothing, P3)
                        Return Enumerable.Range(0, W.Nd + 1).Sum(Function(i) W.QpresI(i, n))
                    End Function
        Dim Elastic As Double = Total(0), Wmata As Double = Total(6)
        Assert.True(Wmata > 0, Elastic & " " & Wmata)
        Assert.NotEqual(Elastic, Wmata, 3)
    End Sub

End Class
