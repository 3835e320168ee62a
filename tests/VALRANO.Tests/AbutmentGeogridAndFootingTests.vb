Imports VALRANO.MOD_DesignSectionClass

' Abutment piles under a gravity wall, the geogrid catalogue, the MSE wall drawing and footing loads.
Public Class AbutmentGeogridAndFootingTests

    Private Shared Sub Command(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Text As String)
        ModMain.RunInSilentMode = True
        Try
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult(Text), P3.DesignSections, 0, 0, False)
        Finally
            ModMain.RunInSilentMode = False
        End Try
    End Sub

    ' Job: piles under a gravity wall (abutment), added by text command, then Analyze (the demo copy
    ' refuses a gravity wall with piles: CheckABT). Under the block of TestProjects (weight 192 on a
    ' base 2 wide, net moment about the base centre 192 x 0.271 = 52 from the thrust less the passive)
    ' two piles 0.5 and 1.5 from the wall take 96 each from the weight and -+ 52 from the moment, 44
    ' and 148, and the window lists them.
    <Fact>
    Public Sub AbutmentPilesAddedByCommandCarryTheWallsLoad()
        Dim P3 = TestProjects.GravityBlockProject()
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        Command(P3, "add abutment pile 0.5 12")
        Command(P3, "add abutment pile 1.5 12")
        Assert.Equal(1.5, P3.DesignSections(0).Staging(0).RT_Wal.Piles(1).Pile.X, 6)
        Dim Log As String = GravityWallTests.Analyze(P3)
        Assert.Contains(vbNewLine & "P1" & vbTab & "0.5" & vbTab & "0" & vbTab & "96" & vbTab & "90" & vbTab & "12" & vbTab & "P1" & vbTab & "44" & vbTab, Log)
        Assert.Contains(vbNewLine & "P2" & vbTab & "1.5" & vbTab & "0" & vbTab & "96" & vbTab & "90" & vbTab & "12" & vbTab & "P2" & vbTab & "148" & vbTab, Log)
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

    ' Job: the abutment piles of AbutmentPilesAddedByCommandCarryTheWallsLoad, the second battered at
    ' 60 degrees ("add abutment pile 1.5 12 60"). The piles still carry the block's weight 192 between
    ' them: the vertical parts of their axial loads, P1 + P2 sin 60, add up to 192.
    <Fact>
    Public Sub BatteredAbutmentPilesCarryTheWallsWeight()
        Dim P3 = TestProjects.GravityBlockProject()
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        Command(P3, "add abutment pile 0.5 12")
        Command(P3, "add abutment pile 1.5 12 60")
        Dim Log As String = GravityWallTests.Analyze(P3)
        Dim Axial = Function(Name As String) CDbl(Log.Split({vbNewLine}, StringSplitOptions.None).First(Function(L) L.StartsWith(Name & vbTab)).Split(vbTab)(7))
        Assert.Equal(192, Axial("P1") + Axial("P2") * Math.Sin(Math.PI / 3), 0)
    End Sub

End Class
